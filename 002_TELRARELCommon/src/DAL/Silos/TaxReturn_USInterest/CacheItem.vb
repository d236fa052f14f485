' Holds one cache entry for the TaxReturn_USInterest read results, keyed by an optional
' TaxReturnID, and builds the SQL parameter list for that key. ApplyLinq makes a separate copy of
' the entry for each caller. When a WebUID is given, the copy keeps only rows whose CLIENTID is
' null or is in the client list that row security returns for that user. Without a WebUID, the
' copy has every row.
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxReturn_USInterest
    Public Class CacheItem
        Inherits TELRAREL.Common.DAL.Framework.CacheItem

        Public Property TaxReturnID As Integer?

        ''' <summary>
        ''' Builds a new one-element list on every read, so a caller can change it without affecting
        ''' later reads. A null TaxReturnID is handed to CreateParameter unchanged.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Dim p As New List(Of SqlParameter) From
            {
                Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)
            }
                Return p
            End Get
        End Property

        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim l As New List(Of SqlParameter)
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

            ' The copy carries over the cache metadata but not MasterData, which is set below from
            ' the filtered rows.
            Dim c As New CacheItem(TaxReturnID) With {
                .CacheItemID = CacheItemID,
                .CacheExpiryMins = CacheExpiryMins,
                .ExpiryDateTime = ExpiryDateTime,
                .ProcName = ProcName,
                .RootName = RootName,
                .RootDisplayName = RootDisplayName,
                .IsMaxRows = IsMaxRows
            }

            Dim lClientIDs As New List(Of Integer?)

            If WebUID.HasValue Then
                lClientIDs = GeneralHelpers.DistinctValues(Of Integer?)(RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, Silos.RowSecurity.Fields.CLIENTID)
            End If


            If WebUID.HasValue Then


                Dim q As IEnumerable(Of DataRow)
                Try
                    q = From row In MasterData
                        Where
                    (If(WebUID Is Nothing, True, If(row.Field(Of Integer?)(Fields.CLIENTID) Is Nothing, True, lClientIDs.Contains(row.Field(Of Integer?)(Fields.CLIENTID)))))
                        Select row
                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for TaxReturn_USInterest", ex)
                End Try

                ' CopyToDataTable throws on a sequence with no rows, so an empty result falls back
                ' to Clone. Clone keeps the columns but holds no rows.
                If Not q Is Nothing AndAlso q.Count > 0 Then
                    c.MasterData = q.CopyToDataTable
                Else
                    c.MasterData = MasterData.Clone
                End If

            Else
                c.MasterData = MasterData.Copy
            End If

            Return c

        End Function

    End Class
End Namespace
