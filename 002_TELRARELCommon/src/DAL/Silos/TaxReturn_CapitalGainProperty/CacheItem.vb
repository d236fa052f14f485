' Caches tax-return capital-gain-property data for an optional tax return ID and exposes that ID
' as SQL parameters. ApplyLinq builds a per-user copy of the cached entry: it copies the metadata
' into a new item. When a web user ID is given, it keeps only rows whose client ID is null or
' belongs to a client the row-security lookup allows for that user. Without a user ID, the whole
' table is copied.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.TaxReturn_CapitalGainProperty

    Public Class CacheItem

        Inherits Framework.CacheItem

        Public Property TaxReturnID As System.Nullable(Of Integer)

        Public ReadOnly Property SQLParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
            Get
                Dim retVal As New List(Of Microsoft.Data.SqlClient.SqlParameter)

                ' The list holds one input parameter named TaxReturnID, and LinqParameters builds
                ' on it.
                retVal.Add(ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID))

                Return retVal
            End Get
        End Property

        Public ReadOnly Property LinqParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
            Get
                Dim retVal As New List(Of Microsoft.Data.SqlClient.SqlParameter)

                ' Each call returns a new list, so a caller can append to it without changing
                ' SQLParameters.
                retVal.AddRange(SQLParameters)

                Return retVal
            End Get
        End Property

        Public Sub New()
        End Sub

        Public Sub New(ByVal TaxReturnID As System.Nullable(Of Integer))
            Me.TaxReturnID = TaxReturnID
        End Sub

        Public Overloads Function ApplyLinq(ByVal WebUID As System.Nullable(Of Integer)) As CacheItem

            Dim filteredCacheItem As New CacheItem(Me.TaxReturnID)
            filteredCacheItem.CacheItemID = Me.CacheItemID
            filteredCacheItem.CacheExpiryMins = Me.CacheExpiryMins
            filteredCacheItem.ExpiryDateTime = Me.ExpiryDateTime
            filteredCacheItem.ProcName = Me.ProcName
            filteredCacheItem.RootName = Me.RootName
            filteredCacheItem.RootDisplayName = Me.RootDisplayName
            filteredCacheItem.IsMaxRows = Me.IsMaxRows

            ' Without a user ID this stays empty and is not used, because filtering only happens
            ' when WebUID has a value.
            Dim allowedClientIDs As New List(Of Integer?)
            If WebUID.HasValue Then
                ' Reduces the user's row-security rows to their distinct CLIENTID values.
                allowedClientIDs = TELRAREL.Common.Helpers.GeneralHelpers.DistinctValues(Of Integer?)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, TELRAREL.Common.DAL.Silos.RowSecurity.Fields.CLIENTID)
            End If

            If WebUID.HasValue Then
                Dim filteredRows As IEnumerable(Of DataRow)
                Try
                    ' Rows with a null CLIENTID always pass. For example, if the allowed IDs are
                    ' {5, 7}, rows for 5 and null are kept and a row for 9 is dropped.
                    filteredRows = From row In Me.MasterData Where (Not WebUID.HasValue OrElse If(row.Field(Of Integer?)(Fields.CLIENTID).HasValue, allowedClientIDs.Contains(row.Field(Of Integer?)(Fields.CLIENTID)), True)) Select row
                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for TaxReturn_CapitalGainProperty", ex)
                End Try

                ' CopyToDataTable throws on an empty sequence, so a result with no rows takes
                ' Clone instead, which gives the same columns with no rows.
                If filteredRows IsNot Nothing AndAlso filteredRows.Count > 0 Then
                    filteredCacheItem.MasterData = filteredRows.CopyToDataTable
                Else
                    filteredCacheItem.MasterData = Me.MasterData.Clone
                End If
            Else
                ' Copy duplicates both the schema and the rows, so the returned item does not
                ' share this entry's DataTable.
                filteredCacheItem.MasterData = Me.MasterData.Copy
            End If


            Return filteredCacheItem

        End Function

    End Class

End Namespace
