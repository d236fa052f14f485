' Holds one cached TaxReturn_StateFiling result built around a TaxReturnID, and inherits the
' shared cache state from the framework CacheItem. SQLParameters turns that ID into the stored
' procedure parameter. ApplyLinq returns a new CacheItem whose MasterData is a per-user copy. When
' a WebUID is given, rows are limited to the clients that user's row security allows; otherwise
' every row is copied.
Imports SqlClient = Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxReturn_StateFiling
Public Class CacheItem
Inherits TELRAREL.Common.DAL.Framework.CacheItem

#Region "Properties"

Public Property TaxReturnID As Integer?

Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
Get
' Built fresh on every read, so each caller gets its own SqlParameter objects; a null TaxReturnID
' is handed to ParameterHelper as is.
Return New List(Of SqlClient.SqlParameter) From
{
    Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)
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

Public Sub New(TaxReturnID As Integer?)
    MyBase.New()
    Me.TaxReturnID = TaxReturnID
End Sub

#Region "ApplyLinq"

Public Function ApplyLinq(WebUID As Integer?) As CacheItem
    ' Only these inherited properties are carried to the result, and MasterData is filled below.
    Dim newCacheItem As New CacheItem(TaxReturnID) With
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
        ' The distinct CLIENTID values from the user's row-security data form the allow list.
        clientIDList = TELRAREL.Common.Helpers.GeneralHelpers.DistinctValues(Of Integer?)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, RowSecurity.Fields.CLIENTID)
    End If

    If WebUID.HasValue Then
        Dim rowList As IEnumerable(Of DataRow)

        Try
            ' A row passes when its CLIENTID is null or in the allow list; for example, with
            ' allowed clients 5 and 9, rows with CLIENTID 5, 7 and null keep 5 and null.
            rowList =
                From row In Me.MasterData
                Where If(WebUID.HasValue, If(row.Field(Of Integer?)(Fields.CLIENTID).HasValue, clientIDList.Contains(row.Field(Of Integer?)(Fields.CLIENTID)), True), True)
                Select row

        Catch ex As Exception
            Throw New Exception("Linq filtering exception for TaxReturn_StateFiling", ex)
        End Try

        If rowList IsNot Nothing AndAlso rowList.Count > 0 Then
            newCacheItem.MasterData = rowList.CopyToDataTable
        Else
            ' If no rows pass, the result is an empty table with the same columns rather than no
            ' table.
            newCacheItem.MasterData = Me.MasterData.Clone
        End If
    Else
        ' Without a WebUID, the whole table, structure and rows, is copied unfiltered.
        newCacheItem.MasterData = Me.MasterData.Copy
    End If

    Return newCacheItem

End Function

#End Region

End Class
End Namespace

Namespace DAL.Silos.TaxReturn_StateFiling
''' <summary>
''' Column names for reading rows of the result table; CLIENTID drives the row-security filter.
''' </summary>
Public Module Fields
    Public CLIENTID As String = "CLIENTID"
    Public STATEFILINGYNANSWERID As String = "STATEFILINGYNANSWERID"
    Public TAXRETURNID As String = "TAXRETURNID"
    Public TAXRETURNTYPEID As String = "TAXRETURNTYPEID"
    Public TAXYEAR As String = "TAXYEAR"
    Public HASTAXSTATEFILING As String = "HASTAXSTATEFILING"
    Public ISNOTVALIDNATIONALITY As String = "ISNOTVALIDNATIONALITY"
    Public TAXRETURNSTATUSID_ISFINAL As String = "TAXRETURNSTATUSID_ISFINAL"
    Public VERSIONNO As String = "VERSIONNO"
    Public WINSCREENID As String = "WINSCREENID"
    Public TAXRETURNSTATUSID_ISNOTOPEN As String = "TAXRETURNSTATUSID_ISNOTOPEN"
    Public TAXRETURNFULLNAME As String = "TAXRETURNFULLNAME"
End Module
End Namespace
