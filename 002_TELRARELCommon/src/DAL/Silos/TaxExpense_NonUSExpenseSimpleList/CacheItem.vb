' Cache entry for the non-US expense list, keyed by TaxReturnID, which SQLParameters sends as the
' procedure's only Int input. ApplyLinq produces what callers actually receive: a new item
' carrying this entry's metadata and a new table. When a WebUID is given, that table keeps only
' the rows the user's row-security client list allows. The cached MasterData itself is left
' untouched.
Imports Microsoft.Data.SqlClient
Imports D = TELRAREL.Common.DAL
Imports F = TELRAREL.Common.DAL.Framework
Imports G = TELRAREL.Common.Helpers
Imports H = TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.TaxExpense_NonUSExpenseSimpleList
Public Class CacheItem
    Inherits F.CacheItem

    Public Property TaxReturnID As Integer?

    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Return New List(Of SqlParameter) From {
               H.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)
            }
        End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim result As New List(Of SqlParameter)
            result.AddRange(SQLParameters)
            Return result
        End Get
    End Property

    Public Sub New()
    End Sub

    Public Sub New(ByVal TaxReturnID As Integer?)
        Me.TaxReturnID = TaxReturnID
    End Sub

    ''' <summary>
    ''' Copies the identity, expiry, naming and IsMaxRows values onto a new item, so the caller
    ''' never shares this cached instance.
    ''' </summary>
    Public Function ApplyLinq(ByVal WebUID As Integer?) As CacheItem
        Dim C = New CacheItem(TaxReturnID) With {
            .CacheItemID = Me.CacheItemID,
            .CacheExpiryMins = Me.CacheExpiryMins,
            .ExpiryDateTime = Me.ExpiryDateTime,
            .ProcName = Me.ProcName,
            .RootName = Me.RootName,
            .RootDisplayName = Me.RootDisplayName,
            .IsMaxRows = Me.IsMaxRows
        }

        Dim ClientIDList As New List(Of Integer?)

        If WebUID IsNot Nothing Then
            ' Collects the distinct CLIENTID values granted to this WebUID by the row-security
            ' lookup.
            ClientIDList = G.GeneralHelpers.DistinctValues(Of Integer?)(G.RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, D.Silos.RowSecurity.Fields.CLIENTID)
        End If

        If WebUID IsNot Nothing Then
            Dim FilteredRows As IEnumerable(Of DataRow)

            ' Where is deferred, so the predicate actually runs later, during the Count and
            ' CopyToDataTable calls below.
            Try
                ' Rows with a CLIENTID of Nothing are always kept; for example, with allowed IDs
                ' {5, 7}, rows with CLIENTID 5, 9 and Nothing keep 5 and Nothing.
                FilteredRows = Me.MasterData.AsEnumerable.Where(
                            Function(row)
                                If WebUID IsNot Nothing Then
                                    If row.Field(Of Integer?)(Fields.CLIENTID) IsNot Nothing Then
                                        Return ClientIDList.Contains(row.Field(Of Integer?)(Fields.CLIENTID))
                                    End If
                                End If
                                Return True
                            End Function
                        ).Select(Function(row) row)
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for TaxExpense_NonUSExpenseSimpleList", ex)
            End Try

            ' CopyToDataTable throws on an empty sequence, so when no row matches, Clone is used
            ' to return an empty table with the same columns.
            If FilteredRows IsNot Nothing AndAlso FilteredRows.Count > 0 Then
                C.MasterData = FilteredRows.CopyToDataTable
            Else
                C.MasterData = Me.MasterData.Clone
            End If
        Else
            ' Without a WebUID, the caller gets a full copy of the cached rows.
            C.MasterData = Me.MasterData.Copy
        End If

        Return C
    End Function
End Class
End Namespace
