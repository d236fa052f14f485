' Produces a per-user view of a cached TaxCompany result. ApplyLinq copies this item's metadata
' into a new CacheItem and gives it either all rows or only the rows allowed by the user's
' client-level row security. The allowed client IDs come from the RowSecurity data fetched for the
' WebUID, and the filter keys on the CLIENTID column named in Fields.
Option Explicit On
Option Strict On
Option Infer Off

Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxCompany

    Partial Public Class CacheItem


        ''' <summary>
        ''' Never changes this item's MasterData. The returned item gets its own table: the filtered
        ''' rows, an empty clone with the same columns, or a full copy.
        ''' </summary>
        Public Overloads Function ApplyLinq(WebUID As Integer?) As CacheItem

            Dim lCacheItem As New CacheItem(Me.TaxCompanyID)
            With lCacheItem
                .CacheItemID = CacheItemID
                .CacheExpiryMins = CacheExpiryMins
                .ExpiryDateTime = ExpiryDateTime
                .ProcName = ProcName
                .RootName = RootName
                .RootDisplayName = RootDisplayName
                .IsMaxRows = IsMaxRows

            End With

            'check for client level filter...
            Dim lUserClientList As New List(Of Integer?)
            If WebUID.HasValue Then
                ' Collects the distinct CLIENTID values from this user's row-security data. If
                ' that list is empty, only rows with a null CLIENTID pass the filter below.
                lUserClientList = GeneralHelpers.DistinctValues(Of Integer?)(RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, Silos.RowSecurity.Fields.CLIENTID)

            End If
            If WebUID.HasValue Then
                Dim lData As IEnumerable(Of DataRow)

                Try
                    ' A row whose CLIENTID is null is kept for every user, and any other row only
                    ' if its client is in the list. For example, with the list {3, 7}, rows with
                    ' CLIENTID 3, 7 or null stay and a row with 5 is dropped.
                    lData = (From row In MasterData
                             Where
                                 (If(row.Field(Of Integer?)(Fields.CLIENTID) Is Nothing, True, lUserClientList.Contains(row.Field(Of Integer?)(Fields.CLIENTID)))
                                 )
                             Select row)

                Catch e As Exception
                    Throw New Exception("Linq filtering exception for TaxCompany", e)

                End Try

                ' CopyToDataTable throws on an empty sequence, so when nothing matches, Clone
                ' supplies the same columns with no rows.
                If Not lData Is Nothing AndAlso lData.Count > 0 Then
                    lCacheItem.MasterData = lData.CopyToDataTable()

                Else
                    lCacheItem.MasterData = MasterData.Clone
                End If

            Else
                ' With no WebUID nothing is filtered, and Copy duplicates the schema and all rows
                ' so the result is separate from the cached table.
                lCacheItem.MasterData = MasterData.Copy
            End If

            Return lCacheItem

        End Function

    End Class

End Namespace
