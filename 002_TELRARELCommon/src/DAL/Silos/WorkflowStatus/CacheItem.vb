' Holds the two filter values for a workflow status cache item and turns them into SQL parameters
' and in-memory row filtering. SQLParameters builds the WorkflowStatusID and IsActive parameters,
' LinqParameters copies that list, and ApplyLinq treats a non-empty list as the signal to filter.
' ApplyLinq returns a new item that carries this item's cache settings plus a subset of
' MasterData, and leaves this item's rows untouched.
Namespace DAL.Silos.WorkflowStatus

    Public Class CacheItem
        Inherits DAL.Framework.CacheItem

#Region " Declarations "

        ''' <summary>
        ''' In ApplyLinq, Nothing means rows with any status ID are kept.
        ''' </summary>
        Private _WorkflowStatusID As Integer?
        ''' <summary>
        ''' In ApplyLinq, True keeps only active rows, while False applies no filter, so inactive
        ''' rows are kept too.
        ''' </summary>
        Private _IsActive As Boolean

#End Region

#Region " Properties "

        Public Property WorkflowStatusID() As Integer?
            Get
                Return _WorkflowStatusID
            End Get
            Set(ByVal value As Integer?)
                _WorkflowStatusID = value
            End Set
        End Property

        Public Property IsActive() As Boolean
            Get
                Return _IsActive
            End Get
            Set(ByVal value As Boolean)
                _IsActive = value
            End Set
        End Property

        ''' <summary>
        ''' A new list is built on each read, so callers can change it without affecting this item.
        ''' </summary>
        Public Overrides ReadOnly Property SQLParameters() As System.Collections.Generic.List(Of Microsoft.Data.SqlClient.SqlParameter)
            Get
                Return New List(Of Microsoft.Data.SqlClient.SqlParameter)(New Microsoft.Data.SqlClient.SqlParameter() {
                    DAL.Helpers.ParameterHelper.CreateParameter("WorkflowStatusID", SqlDbType.Int, ParameterDirection.Input, WorkflowStatusID),
                    DAL.Helpers.ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive)})
            End Get
        End Property

        Public Overrides ReadOnly Property LinqParameters() As System.Collections.Generic.List(Of Microsoft.Data.SqlClient.SqlParameter)
            Get
                Dim s As New List(Of Microsoft.Data.SqlClient.SqlParameter)
                s.AddRange(SQLParameters)
                Return s
            End Get
        End Property

#End Region

#Region " Construction "

        Public Sub New()
        End Sub

        Public Sub New(WorkflowStatusID As Integer?, IsActive As Boolean)
            Me.WorkflowStatusID = WorkflowStatusID
            Me.IsActive = IsActive
        End Sub

#End Region

#Region " ApplyLinq "

        ''' <summary>
        ''' The filter values come from the arguments, not from this item. For example, (3, True)
        ''' keeps rows whose WORKFLOWSTATUSID is 3 and ISACTIVE is true, while (Nothing, False)
        ''' keeps every row.
        ''' </summary>
        Public Overloads Function ApplyLinq(WorkflowStatusID As Integer?, IsActive As Boolean) As CacheItem

            Dim s As New CacheItem(Me.WorkflowStatusID, Me.IsActive)

            s.WorkflowStatusID = WorkflowStatusID
            s.IsActive = IsActive

            ' These are copied so the result keeps this item's cache and procedure settings.
            s.CacheItemID = CacheItemID
            s.CacheExpiryMins = CacheExpiryMins
            s.ExpiryDateTime = ExpiryDateTime
            s.ProcName = ProcName
            s.RootName = RootName
            s.RootDisplayName = RootDisplayName

            s.IsMaxRows = IsMaxRows

            If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
                Dim t As IEnumerable(Of DataRow)
                Try
                    ' ToList reads the rows inside this Try. A null ISACTIVE throws when IsActive is True.
                    t = From row In MasterData
                        Where
                        (If((s.WorkflowStatusID Is Nothing), True, (If(s.WorkflowStatusID Is Nothing, False, (row.Field(Of Integer?)(Fields.WORKFLOWSTATUSID) = s.WorkflowStatusID))))) AndAlso
                        (If(s.IsActive = True, If(Not s.IsActive = True, False, (row.Field(Of Boolean)(Fields.ISACTIVE))), True))
                        Select row
                    t = t.ToList()

                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for WorkflowStatus", ex)
                End Try
                ' CopyToDataTable throws on an empty sequence, so when nothing matches the code
                ' falls back to Clone, which keeps the columns but no rows.
                If t IsNot Nothing AndAlso t.Count > 0 Then
                    s.MasterData = t.CopyToDataTable
                Else
                    s.MasterData = MasterData.Clone
                End If
            Else
                ' Without parameters, the whole table is copied unfiltered.
                s.MasterData = MasterData.Copy
            End If

            Return s

        End Function

#End Region

    End Class

End Namespace
