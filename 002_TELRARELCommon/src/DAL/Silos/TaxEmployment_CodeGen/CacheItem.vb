' Holds one cached TaxEmployment_CodeGen result keyed by TaxReturnID and builds narrower copies of
' it filtered by TaxEmployerID. SQLParameters carries only TaxReturnID, the key the data is
' fetched by, while LinqParameters adds TaxEmployerID for the in-memory filter. ApplyLinq copies
' the cache metadata into a new item and gives it a new DataTable on every path, so the cached
' MasterData is never handed out.
Imports System.Linq
Imports Microsoft.Data
Imports Newtonsoft.Json

Namespace DAL.Silos.TaxEmployment_CodeGen

    Public Class CacheItem
        Inherits Framework.CacheItem

        Public Property TaxReturnID As Integer?

        Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
            Get
                Return New List(Of SqlClient.SqlParameter) From {
                    DAL.Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)
                }
            End Get
        End Property

        Public Property TaxEmployerID As Integer?

        Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
            Get
                Dim params As New List(Of SqlClient.SqlParameter) From {
                    DAL.Helpers.ParameterHelper.CreateParameter("TaxEmployerID", SqlDbType.Int, ParameterDirection.Input, TaxEmployerID)
                }
                params.AddRange(SQLParameters)
                Return params
            End Get
        End Property

        Public Sub New()
        End Sub

        Public Sub New(TaxReturnID As Integer?)
            Me.TaxReturnID = TaxReturnID
        End Sub

        ''' <summary>
        ''' Example: with rows whose TAXEMPLOYERID is 7, 8 and null, a filter of 7 gives a one-row
        ''' table, Nothing gives all three rows, and 9 gives an empty table with the same columns.
        ''' </summary>
        Public Function ApplyLinq(TaxEmployerID As Integer?) As CacheItem
            Dim linqFilteredItem As CacheItem = New CacheItem(TaxReturnID) With {
                .TaxEmployerID = TaxEmployerID, 'and other properties
                .CacheItemID = CacheItemID,
                .CacheExpiryMins = CacheExpiryMins,
                .ExpiryDateTime = ExpiryDateTime,
                .ProcName = ProcName,
                .RootName = RootName,
                .RootDisplayName = RootDisplayName,
                .IsMaxRows = IsMaxRows
            }

            If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
                Dim dtLinq As IEnumerable(Of DataRow)
                ' The query is deferred, so this Try covers only building it, and the rows are
                ' read later by Count and CopyToDataTable. A row whose TAXEMPLOYERID is null
                ' compares as Nothing and is dropped whenever a filter is set.
                Try
                    'this is where the key/name comparison occurs
                    dtLinq = (From row In MasterData
                              Where (linqFilteredItem.TaxEmployerID Is Nothing OrElse row.Field(Of Integer?)(Fields.TAXEMPLOYERID) = linqFilteredItem.TaxEmployerID)
                              Select row)
                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for TaxEmployment_CodeGen", ex)
                End Try
                If dtLinq IsNot Nothing AndAlso dtLinq.Count > 0 Then
                    linqFilteredItem.MasterData = dtLinq.CopyToDataTable()
                Else
                    ' CopyToDataTable throws on an empty sequence, so a result with no rows
                    ' becomes a schema-only Clone instead.
                    linqFilteredItem.MasterData = MasterData.Clone()
                End If
            Else
                Dim newTable = MasterData.Copy()
                linqFilteredItem.MasterData = newTable
            End If

            Return linqFilteredItem

        End Function

    End Class

End Namespace
