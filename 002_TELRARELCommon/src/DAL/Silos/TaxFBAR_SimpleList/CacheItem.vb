' A cache entry holding one TaxFBAR_SimpleList result set and the TaxReturnID it was queried with.
' It builds its stored-procedure parameters from that key and turns the shared cached rows into
' per-user copies. API.Get creates one of these per request, keeps it in its cache after a load,
' and hands callers the output of ApplyLinq instead of the entry itself.
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos.TaxFBAR_SimpleList.Fields
Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.TaxFBAR_SimpleList

Public Class CacheItem
    Inherits TELRAREL.Common.DAL.Framework.CacheItem
#Region "SQL Parameters (for PROC and Linq)"

    ''' <summary>
    ''' Both the cache lookup key and the only procedure parameter; Nothing is passed through
    ''' unchanged.
    ''' </summary>
    Public Property TaxReturnID() As Integer?

    ''' <summary>
    ''' Builds a new list on every read, so each caller gets its own list.
    ''' </summary>
    Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
        Get
            Dim params As New List(Of SqlParameter)

            params.Add(CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID))

            Return params
        End Get

    End Property

    Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
        Get
            Dim params As New List(Of SqlParameter)
            params.AddRange(SQLParameters)
            Return params

        End Get

    End Property

#End Region

    Public Sub New()

    End Sub

    Public Sub New(TaxReturnID As Integer?)
        Me.TaxReturnID = TaxReturnID
    End Sub

    ''' <summary>
    ''' Copies the key and cache metadata into a new item, then fills its MasterData from this
    ''' entry's rows, filtered by client when WebUID is given.
    ''' </summary>
    Public Function ApplyLinq(WebUID As Integer?) As CacheItem


        Dim ret As New CacheItem(TaxReturnID)
        ret.CacheItemID = CacheItemID
        ret.CacheExpiryMins = CacheExpiryMins 'vital for OTF
        ret.ExpiryDateTime = ExpiryDateTime
        ret.ProcName = ProcName
        ret.RootName = RootName
        ret.RootDisplayName = RootDisplayName
        ret.IsMaxRows = IsMaxRows

        Dim allowedClientids_webuser As New List(Of Integer?)
        If WebUID IsNot Nothing Then
            ' Client ids the web user may see, taken as distinct CLIENTID values from the
            ' row-security lookup.
            allowedClientids_webuser = DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data.DistinctValues(Of Integer?)(TELRAREL.Common.DAL.Silos.RowSecurity.Fields.CLIENTID)
        End If

        If WebUID IsNot Nothing Then

            Dim filteredCache As IEnumerable(Of DataRow)
            Try
                ' Rows with a null CLIENTID are always kept; for example, with allowed ids {3, 7},
                ' rows with CLIENTID 3, 5 and null keep only 3 and null.
                filteredCache = (From row As DataRow In MasterData
                        Where If(WebUID Is Nothing, True,
                           If(row.Field(Of Integer?)(Fields.CLIENTID) Is Nothing, True, allowedClientids_webuser.Contains(row.Field(Of Integer?)(Fields.CLIENTID))))
                        Select row)
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for TaxFBAR_SimpleList", ex)
            End Try

            ' CopyToDataTable cannot build a table from zero rows, so an empty result becomes a
            ' Clone: same columns, no rows.
            If filteredCache IsNot Nothing AndAlso filteredCache.Count > 0 Then
                ret.MasterData = filteredCache.CopyToDataTable
            Else
                ret.MasterData = MasterData.Clone
            End If

        Else
            ' Without a WebUID, all rows are copied, so changes made by the caller never reach the
            ' cached table.
            ret.MasterData = MasterData.Copy
        End If

        Return ret

    End Function

End Class

End Namespace
