' Holds one cached result set for the TaxReturn_AlimonyPaid query, keyed by TaxReturnID, on top of
' the framework cache item. SQLParameters builds the stored-procedure input from TaxReturnID, and
' LinqParameters returns a new list holding the same parameters. ApplyLinq produces a per-user
' view: a new item carries over the cache metadata and gets its own MasterData table, so filtering
' for one user leaves the cached master table untouched.
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxReturn_AlimonyPaid

Public Class CacheItem
    Inherits TELRAREL.Common.DAL.Framework.CacheItem

#Region "Parameters"

    Public Property TaxReturnID As Integer?

    Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
        Get
            Return New List(Of SqlParameter) From
                {
                    TELRAREL.Common.DAL.Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)
                }
        End Get
    End Property

    Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
        Get
            Dim ps As New List(Of SqlParameter)
            ps.AddRange(SQLParameters)
            Return ps
        End Get
    End Property

#End Region

#Region "New"

    Public Sub New()
    End Sub

    Public Sub New(ByVal TaxReturnID As Integer?)
        Me.TaxReturnID = TaxReturnID
    End Sub

#End Region

#Region "Apply Linq"

    ''' <summary>
    ''' When WebUID has a value, a row is kept if its CLIENTID is null or appears in the user's
    ''' permitted client list; otherwise every row is copied. For example, with permitted IDs {3,
    ''' 5}, rows with CLIENTID 3, 4 and null keep 3 and null.
    ''' </summary>
    Public Function ApplyLinq(ByVal WebUID As Integer?) As TELRAREL.Common.DAL.Silos.TaxReturn_AlimonyPaid.CacheItem

        Dim newCacheItem As New TELRAREL.Common.DAL.Silos.TaxReturn_AlimonyPaid.CacheItem(Me.TaxReturnID)
        newCacheItem.CacheItemID = Me.CacheItemID
        newCacheItem.CacheExpiryMins = Me.CacheExpiryMins
        newCacheItem.ExpiryDateTime = Me.ExpiryDateTime
        newCacheItem.ProcName = Me.ProcName
        newCacheItem.RootName = Me.RootName
        newCacheItem.RootDisplayName = Me.RootDisplayName
        newCacheItem.IsMaxRows = Me.IsMaxRows

        'get all client id linq permitted for this web user
        Dim DBUser_ClientGroupClientIDList As New List(Of Integer?)
        If WebUID.HasValue Then
            ' Takes the distinct CLIENTID values from the row-security data for this web user;
            ' without a WebUID the list stays empty and is never consulted.
            DBUser_ClientGroupClientIDList = Helpers.GeneralHelpers.DistinctValues(Of Integer?)(Helpers.RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, TELRAREL.Common.DAL.Silos.RowSecurity.Fields.CLIENTID)
        End If

        'linq filtering
        If WebUID.HasValue Then
            Dim fdata As IEnumerable(Of DataRow)
            Try
                fdata = Me.MasterData.AsEnumerable().
                Where(
                    Function(row)
                        If WebUID.HasValue AndAlso row.Field(Of Integer?)(Fields.CLIENTID).HasValue Then
                            Return DBUser_ClientGroupClientIDList.Contains(row.Field(Of Integer?)(Fields.CLIENTID))
                        End If
                        Return True
                    End Function).Select(Function(row) row)
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for TaxReturn_AlimonyPaid", ex)
            End Try
            ' CopyToDataTable cannot build a table from an empty sequence, so when nothing passes
            ' the filter Clone gives a table with the same columns and no rows.
            If fdata IsNot Nothing AndAlso fdata.Count > 0 Then
                newCacheItem.MasterData = fdata.CopyToDataTable()
            Else
                newCacheItem.MasterData = Me.MasterData.Clone()
            End If
        Else
            ' With no web user there is no filtering; Copy duplicates schema and rows so the
            ' caller never shares the cached table.
            newCacheItem.MasterData = Me.MasterData.Copy()
        End If

        Return newCacheItem

    End Function

#End Region

End Class

End Namespace
