' Caches TaxReturn_USTravel rows for one optional TaxReturnID and hands out per-user copies of
' them. SQLParameters builds the stored-procedure parameter list from TaxReturnID, and
' LinqParameters returns the same parameters in a separate list. ApplyLinq builds a new CacheItem
' that carries the cached settings. Its MasterData is limited to the client IDs that row security
' grants the given WebUID, so callers never receive the cached table itself. The Fields module
' names the columns that this filtering and callers read.
Imports System.Data
Imports Microsoft.Data.SqlClient
Imports System.Linq

Namespace DAL.Silos.TaxReturn_USTravel

    Public Class CacheItem

        Inherits TELRAREL.Common.DAL.Framework.CacheItem

        ''' <summary>
        ''' Key for the cached data; it is the only value sent to the stored procedure.
        ''' </summary>
        Public Property TaxReturnID As Integer?

        ''' <summary>
        ''' Each read calls CreateParameter again, so every caller gets a new list of new parameter
        ''' objects.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Dim sqlParams As New List(Of SqlParameter) 'add in any sort and filter parameters and get rid of clientid
                sqlParams.Add(Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID))
                Return sqlParams
            End Get
        End Property

        ''' <summary>
        ''' Copies SQLParameters into its own list, so adding to the result leaves SQLParameters
        ''' unchanged.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim linqParams As New List(Of SqlParameter) 'add in any sort and filter parameters and get rid of clientid
                linqParams.AddRange(SQLParameters)
                Return linqParams
            End Get
        End Property

        Public Sub New()

        End Sub

        Public Sub New(ByVal TaxReturnID As Integer?)
            Me.TaxReturnID = TaxReturnID
        End Sub

        ''' <summary>
        ''' Returns a new item holding this item's settings and a private table of rows; the cached
        ''' item's own MasterData is never returned or altered.
        ''' </summary>
        Public Function ApplyLinq(ByVal WebUID As Integer?) As CacheItem

            Dim result As CacheItem = New CacheItem(TaxReturnID)
            result.CacheItemID = CacheItemID
            result.CacheExpiryMins = CacheExpiryMins
            result.ExpiryDateTime = ExpiryDateTime
            result.ProcName = ProcName
            result.RootName = RootName
            result.RootDisplayName = RootDisplayName
            result.IsMaxRows = IsMaxRows

            ' An empty list when WebUID is Nothing; it is only read when WebUID has a value.
            Dim clientIds As New List(Of Integer?)
            If WebUID.HasValue Then
                ' Distinct CLIENTID values from the user's row-security table are the clients this
                ' user may see.
                clientIds = TELRAREL.Common.Helpers.GeneralHelpers.DistinctValues(Of Integer?)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, TELRAREL.Common.DAL.Silos.RowSecurity.Fields.CLIENTID)
            End If

            If WebUID.HasValue Then
                Dim linqResults As IEnumerable(Of DataRow)
                Try
                    ' Rows whose CLIENTID is Nothing are always kept. For example, with clientIds
                    ' {5, 7}, rows with CLIENTID 5, 9 and Nothing keep 5 and Nothing and drop 9.
                    linqResults = (From row In MasterData
                                   Where If(WebUID.HasValue AndAlso (row.Field(Of Integer?)(Fields.CLIENTID)).HasValue, clientIds.Contains(row.Field(Of Integer?)(Fields.CLIENTID)), True)
                                   Select row)
                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for TaxReturn_USTravel", ex)
                End Try
                ' CopyToDataTable throws on an empty sequence, so when no row survives, Clone
                ' gives a table with the same columns and no rows.
                If linqResults IsNot Nothing AndAlso linqResults.Count > 0 Then
                    result.MasterData = linqResults.CopyToDataTable
                Else
                    result.MasterData = MasterData.Clone
                End If
            Else
                ' With no WebUID nothing is filtered, but Copy still gives the caller its own rows
                ' and schema.
                result.MasterData = MasterData.Copy
            End If

            Return result

        End Function

    End Class

    ''' <summary>
    ''' Column names of the TaxReturn_USTravel result set, used with DataRow.Field to read values.
    ''' </summary>
    Public Module Fields

        Public CLIENTID As String = "CLIENTID"
        Public TAXRETURNID As String = "TAXRETURNID"
        Public USTRAVELYNANSWERID As String = "USTRAVELYNANSWERID"
        Public HASTAXTRIP As String = "HASTAXTRIP"
        Public TAXYEAR As String = "TAXYEAR"
        Public TAXRETURNTYPEID As String = "TAXRETURNTYPEID"
        Public ISNOTVALIDNATIONALITY As String = "ISNOTVALIDNATIONALITY"
        Public TAXRETURNSTATUSID_ISFINAL As String = "TAXRETURNSTATUSID_ISFINAL"
        Public WINSCREENID As String = "WINSCREENID"
        Public TAXRETURNSTATUSID_ISNOTOPEN As String = "TAXRETURNSTATUSID_ISNOTOPEN"
        Public TAXRETURNFULLNAME As String = "TAXRETURNFULLNAME"

    End Module

End Namespace
