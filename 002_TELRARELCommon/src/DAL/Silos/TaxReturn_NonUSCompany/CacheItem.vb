' Holds one cached result set for the non-US company tax-return query and makes per-user copies of
' it. SQLParameters builds the TaxReturnID parameter on each read, and LinqParameters wraps those
' in a new list. ApplyLinq copies the cache settings into a new item and gives it the MasterData
' rows that the user's row-security client list allows.
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxReturn_NonUSCompany

    Public Class CacheItem
        Inherits Framework.CacheItem

        Public Property TaxReturnID As Integer?

        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                ' A new SqlParameter is built on every read, so each command gets its own objects,
                ' because ADO.NET rejects a parameter that already belongs to another collection.
                Return New List(Of SqlParameter) From
                {
                    Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)
                }
            End Get
        End Property

        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim output As New List(Of SqlParameter)

                output.AddRange(SQLParameters)
                Return output
            End Get
        End Property

        Public Sub New()
            MyBase.New
        End Sub

        Public Sub New(TaxReturnID As Integer?)
            Me.TaxReturnID = TaxReturnID
        End Sub

        Public Function ApplyLinq(WebUID As Integer?) As CacheItem

            Dim item As New CacheItem(TaxReturnID) With
                {
                    .CacheItemID = CacheItemID,
                    .CacheExpiryMins = CacheExpiryMins,
                    .ExpiryDateTime = ExpiryDateTime,
                    .ProcName = ProcName,
                    .RootName = RootName,
                    .RootDisplayName = RootDisplayName,
                    .IsMaxRows = IsMaxRows
                }
            Dim ownedClientIDList As New List(Of Integer?)

            If WebUID IsNot Nothing Then

                ownedClientIDList = GeneralHelpers.DistinctValues(Of Integer?)(RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, RowSecurity.Fields.CLIENTID)
            End If


            If WebUID IsNot Nothing Then
                Dim queryResult As IEnumerable(Of DataRow)

                Try
                    queryResult =
                        From row As DataRow In MasterData
                        Where (WebUID Is Nothing OrElse row.Field(Of Integer?)(Fields.CLIENTID) Is Nothing OrElse ownedClientIDList.Contains(row.Field(Of Integer?)(Fields.CLIENTID)))
                        Select row
                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for TaxReturn_NonUSCompany", ex)
                End Try

                ' With rows whose CLIENTID is 3, null and 9 and an owned list of {3}, the 3 and
                ' null rows are kept. CopyToDataTable throws on an empty sequence, so when nothing
                ' matches the result is an empty clone that keeps the columns.
                If queryResult IsNot Nothing AndAlso queryResult.Count > 0 Then item.MasterData = queryResult.CopyToDataTable Else item.MasterData = MasterData.Clone
            Else
                ' Without a user the whole table is copied, so the caller gets a separate table
                ' rather than the cached one.
                item.MasterData = MasterData.Copy
            End If
            Return item

        End Function

    End Class

End Namespace
