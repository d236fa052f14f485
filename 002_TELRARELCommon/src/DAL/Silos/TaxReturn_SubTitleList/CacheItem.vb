' Holds a cached TaxReturn_SubTitleList result built around a TaxReturnID and ClientID pair.
' API.Get uses that pair both as its cache key and as the two stored procedure parameters.
' ApplyLinq returns a new CacheItem with copied metadata and MasterData filtered by the user's
' row-security client list, or copied whole when no WebUID is given.
Imports SqlClient = Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxReturn_SubTitleList
Public Class CacheItem
Inherits TELRAREL.Common.DAL.Framework.CacheItem

#Region "Properties"

Public Property TaxReturnID As Integer?
Public Property ClientID As Integer?

Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
Get
' Both parameters are created on each read, so repeated reads never share SqlParameter instances;
' null values are passed on as is.
Return New List(Of SqlClient.SqlParameter) From
{
    Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID),
    Helpers.ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID)
}
End Get
End Property

Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
Get
Dim parameterList As New List(Of SqlClient.SqlParameter)
parameterList.AddRange(SQLParameters)
Return parameterList
End Get
End Property

#End Region

Public Sub New()
    MyBase.New()
End Sub

Public Sub New(TaxReturnID As Integer?, ClientID As Integer?)
    MyBase.New()
    Me.TaxReturnID = TaxReturnID
    Me.ClientID = ClientID
End Sub

#Region "ApplyLinq"

Public Function ApplyLinq(WebUID As Integer?) As CacheItem
    Dim newCacheItem As New CacheItem(TaxReturnID, ClientID) With
                {
                    .CacheItemID = Me.CacheItemID,
                    .CacheExpiryMins = Me.CacheExpiryMins,
                    .ExpiryDateTime = Me.ExpiryDateTime,
                    .ProcName = Me.ProcName,
                    .RootName = Me.RootName,
                    .RootDisplayName = Me.RootDisplayName,
                    .IsMaxRows = Me.IsMaxRows
                }

    '--------------------------------------------------------------------------------------
    'Secured
    '--------------------------------------------------------------------------------------

    Dim clientIDList As New List(Of Integer?)

    If WebUID.HasValue Then
        clientIDList = TELRAREL.Common.Helpers.GeneralHelpers.DistinctValues(Of Integer?)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, RowSecurity.Fields.CLIENTID)
    End If

    If WebUID.HasValue Then
        Dim rowList As IEnumerable(Of DataRow)

        Try
            ' Rows with a null CLIENTID always pass, and others pass only when the user's allowed
            ' IDs contain them; for example, allowed {3} over rows 3, 4 and null leaves 3 and
            ' null.
            rowList =
                From row In Me.MasterData
                Where If(WebUID.HasValue, If(row.Field(Of Integer?)(Fields.CLIENTID).HasValue, clientIDList.Contains(row.Field(Of Integer?)(Fields.CLIENTID)), True), True)
                Select row

        Catch ex As Exception
            Throw New Exception("Linq filtering exception for TaxReturn_SubTitleList", ex)
        End Try

        If rowList IsNot Nothing AndAlso rowList.Count > 0 Then
            newCacheItem.MasterData = rowList.CopyToDataTable
        Else
            ' An empty result still keeps the column schema through Clone.
            newCacheItem.MasterData = Me.MasterData.Clone
        End If
    Else
        ' Copy duplicates both schema and rows, so the cached table is not handed out itself.
        newCacheItem.MasterData = Me.MasterData.Copy
    End If

    Return newCacheItem

End Function

#End Region

End Class
End Namespace
