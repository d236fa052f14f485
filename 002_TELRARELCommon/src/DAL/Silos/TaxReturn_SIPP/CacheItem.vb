' Holds one cached TaxReturn_SIPP result, keyed by an optional tax return ID, and supplies the SQL
' parameter that ID needs. ApplyLinq makes a per-user copy. It carries over the cache metadata,
' looks up the client IDs the web user may see, and keeps only rows whose CLIENTID is in that set
' or is null. MasterData must be loaded before ApplyLinq is called.
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxReturn_SIPP

    Public Class CacheItem
        Inherits Framework.CacheItem


        Public Property TaxReturnID As Integer?

        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                ' Built fresh on each read, so every caller gets its own list and parameter
                ' object.
                Return New List(Of SqlParameter) From {ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)}
            End Get
        End Property

        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim l As New List(Of SqlParameter)

                ' Holds the same parameters as SQLParameters, but in a separate list that callers
                ' can extend.
                l.AddRange(SQLParameters)

                Return l
            End Get
        End Property

        Public Sub New()

        End Sub

        Public Sub New(TaxReturnID As Integer?)
            Me.TaxReturnID = TaxReturnID
        End Sub

        Public Function ApplyLinq(WebUID As Integer?) As CacheItem
            Dim filtered As New CacheItem(TaxReturnID)

            filtered.CacheItemID = CacheItemID
            filtered.CacheExpiryMins = CacheExpiryMins
            filtered.ExpiryDateTime = ExpiryDateTime
            filtered.ProcName = ProcName
            filtered.RootName = RootName
            filtered.RootDisplayName = RootDisplayName
            filtered.IsMaxRows = IsMaxRows

            Dim clientIDs As New List(Of Integer?)
            ' The allowed set is the distinct CLIENTID values of the security rows for this user.
            ' It is only fetched when a user is given.
            If WebUID.HasValue Then clientIDs = GeneralHelpers.DistinctValues(Of Integer?)(RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, RowSecurity.Fields.CLIENTID)


            If WebUID.HasValue Then
                Dim filteredRows As IEnumerable(Of DataRow)

                Try
                    ' Rows with a null CLIENTID are always kept. For example, with allowed {5, 7},
                    ' rows with 5 or null stay and a row with 9 is dropped.
                    filteredRows = (From row In MasterData Where If(WebUID.HasValue AndAlso row.Field(Of Integer?)(Fields.CLIENTID).HasValue, clientIDs.Contains(row.Field(Of Integer?)(Fields.CLIENTID)), True)
                                    Select row)
                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for TaxReturn_SIPP", ex)
                End Try

                ' CopyToDataTable throws on an empty sequence, so no matches fall back to Clone,
                ' which keeps the schema with zero rows.
                If filteredRows IsNot Nothing AndAlso filteredRows.Count > 0 Then
                    filtered.MasterData = filteredRows.CopyToDataTable
                Else
                    filtered.MasterData = MasterData.Clone
                End If

            Else
                ' With no user, every row is copied, so the result never shares its table with the
                ' cached item.
                filtered.MasterData = MasterData.Copy
            End If

            Return filtered
        End Function

    End Class

End Namespace
