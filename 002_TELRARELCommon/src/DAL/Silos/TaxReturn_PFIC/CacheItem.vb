' Holds one cached PFIC tax-return result set, keyed by TaxReturnID, and builds per-user views of
' it. SQLParameters turns the key into the stored-procedure parameter. ApplyLinq copies the cache
' metadata into a new item. When a WebUID is given, that item keeps only the rows whose CLIENTID
' appears in the row-security data for that user. ApplyLinq leaves the cached MasterData
' unchanged, so one table can serve many callers.
Imports TELRAREL.Common.DAL.Framework
Namespace DAL.Silos.TaxReturn_PFIC
Public Class CacheItem
    Inherits TELRAREL.Common.DAL.Framework.CacheItem

#Region "Properties"
    Public Property TaxReturnID As Integer?
    ''' <summary>
    ''' A new list and a new parameter are built on every read, so the result can be added to a
    ''' fresh command without reusing parameter objects.
    ''' </summary>
    Public ReadOnly Property SQLParameters() As List(Of SqlClient.SqlParameter)
        Get
            Dim Output As New List(Of SqlClient.SqlParameter) From
            {
                Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)
            }
            Return Output
        End Get
    End Property

    Public ReadOnly Property LinqParameters() As List(Of SqlClient.SqlParameter)
        Get
            Dim Output As New List(Of SqlClient.SqlParameter)
            Output.AddRange(Me.SQLParameters)
            Return Output
        End Get
    End Property
#End Region

#Region "Constructors"
    Public Sub New()
        ' For serialization
    End Sub

    Public Sub New(TaxReturnID As Integer?)
        Me.TaxReturnID = TaxReturnID
    End Sub
#End Region

#Region "Methods"
    Public Function ApplyLinq(WebUID As Integer?) As CacheItem
        Dim Output As New CacheItem(Me.TaxReturnID) With {.CacheItemID = Me.CacheItemID, .CacheExpiryMins = Me.CacheExpiryMins, .ExpiryDateTime = Me.ExpiryDateTime,
                                                          .ProcName = Me.ProcName, .RootName = Me.RootName, .RootDisplayName = Me.RootDisplayName, .IsMaxRows = Me.IsMaxRows}

        Dim TaxReturnUIDList As New List(Of Integer?)
        If WebUID.HasValue Then
            TaxReturnUIDList = Helpers.GeneralHelpers.DistinctValues(Of Integer?)(Helpers.RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, RowSecurity.Fields.CLIENTID)

        End If


        If WebUID.HasValue Then
            Dim Data As IEnumerable(Of DataRow)
            Try
                ' Rows with a null CLIENTID are always kept, and any other row passes only if its
                ' CLIENTID is in the list. An empty list therefore leaves only the null-CLIENTID
                ' rows.
                Data = (From row In MasterData
                        Where If(WebUID.HasValue, If(row.Field(Of Integer?)(Fields.CLIENTID).HasValue, TaxReturnUIDList.Contains(row.Field(Of Integer?)(Fields.CLIENTID)), True), True)
                                       Select row)
            Catch Ex As Exception
                Throw New Exception("Linq filtering exception for TaxReturn_PFIC", Ex)
            End Try
            If Data IsNot Nothing AndAlso Data.Count > 0 Then
                Output.MasterData = Data.CopyToDataTable
            Else
                ' CopyToDataTable throws on an empty sequence, so when no row matches, the result
                ' is a schema-only clone.
                Output.MasterData = MasterData.Clone
            End If
            Return Output
        Else
            Output.MasterData = MasterData.Copy()
            Return Output
        End If

    End Function
#End Region

End Class
End Namespace
