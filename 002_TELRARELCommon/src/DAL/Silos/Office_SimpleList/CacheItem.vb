' Cached office list data keyed by an optional service-line ID. The ID is passed to the stored
' procedure as a single Int parameter. ApplyLinq builds a new entry from this one's MasterData: it
' copies the cache settings and keeps only the rows for the requested service line, or every row
' when that ID is Nothing.
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.Office_SimpleList
    Public Class CacheItem : Inherits TELRAREL.Common.DAL.Framework.CacheItem
        Public Property ServiceLineID As Integer?

        Public ReadOnly Property [SQLParameters] As List(Of SqlParameter)
            Get
                Return New List(Of SqlParameter) From {
                    Helpers.ParameterHelper.CreateParameter("ServiceLineID", SqlDbType.Int, ParameterDirection.Input, Me.ServiceLineID)
                }
            End Get
        End Property

        ''' <summary>
        ''' Copies SQLParameters, so it holds exactly one entry and the check before filtering is
        ''' always met.
        ''' </summary>
        Public ReadOnly Property [LinqParameters] As List(Of SqlParameter)
            Get
                Dim result As New List(Of SqlParameter)
                result.AddRange(Me.SQLParameters)
                Return result
            End Get
        End Property

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal ServiceLineID As Integer?)
            MyBase.New()
            Me.ServiceLineID = ServiceLineID
        End Sub

        Public Function ApplyLinq(ByVal ServiceLineID As Integer?) As CacheItem
            ' The constructor sets this item's ID, but that ID is overwritten just below, so the
            ' new item is keyed by the argument.
            Dim newItem As New CacheItem(Me.ServiceLineID)

            ' Populate Params
            newItem.ServiceLineID = ServiceLineID

            ' Copy in the Silo standards
            newItem.CacheItemID = Me.CacheItemID
            newItem.CacheExpiryMins = Me.CacheExpiryMins
            newItem.ExpiryDateTime = Me.ExpiryDateTime
            newItem.ProcName = Me.ProcName
            newItem.RootName = Me.RootName
            newItem.RootDisplayName = Me.RootDisplayName
            newItem.IsMaxRows = Me.IsMaxRows

            ' Should be safe now to reference the Standard LINQ Params
            If Not Me.LinqParameters Is Nothing AndAlso Me.LinqParameters.Count > 0 Then
                Dim q As IEnumerable(Of DataRow)
                Try
                    ' A row is kept only when its SERVICELINEID equals the requested ID, for
                    ' example 3.
                    q = From row In Me.MasterData
                        Where (newItem.ServiceLineID Is Nothing OrElse (newItem.ServiceLineID.HasValue AndAlso
                        row.Field(Of Integer?)(Fields.SERVICELINEID) = newItem.ServiceLineID))
                        Select row
                Catch linqEx As Exception
                    Throw New Exception("Linq filtering exception for Office_SimpleList", linqEx)
                End Try
                If Not q Is Nothing AndAlso q.Count > 0 Then
                    ' CopyToDataTable throws on an empty sequence, which is why the count check
                    ' comes first.
                    newItem.MasterData = q.CopyToDataTable
                Else
                    ' No data returned, so set an empty DataTable.
                    newItem.MasterData = Me.MasterData.Clone
                End If
            Else
                ' No filters provided, so copy the whole table
                newItem.MasterData = Me.MasterData.Copy
            End If

            ' Every branch gives the new item its own table, so this item's MasterData is left
            ' unchanged.
            Return newItem
        End Function
    End Class
End Namespace
