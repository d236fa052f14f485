' Holds one cached TaxTrip result table keyed by an optional TaxTripID, builds the
' stored-procedure parameter for that key, and derives a per-user copy of the cached rows.
' ApplyLinq copies the cache metadata into a new item, then keeps only the rows the user's client
' security allows, so the cached MasterData is never handed out directly.
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxTrip

    Public Class CacheItem
        Inherits Framework.CacheItem

        Public Property TaxTripID As Integer? = Nothing

        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                ' A new list is built on every read, so callers can add to it without touching the
                ' cache, and the parameter is created even when TaxTripID is Nothing.
                Return New List(Of SqlParameter) From {
                    Helpers.ParameterHelper.CreateParameter("TaxTripID", SqlDbType.Int, ParameterDirection.Input, TaxTripID)
                }
            End Get
        End Property

        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim lst As New List(Of SqlParameter)

                lst.AddRange(SQLParameters)

                Return lst
            End Get
        End Property

        Public Sub New()
            'default
        End Sub

        Public Sub New(
                TaxTripID As Integer?)
            Me.TaxTripID = TaxTripID
        End Sub

        Public Function ApplyLinq(
                WebUID As Integer?) As CacheItem

            Dim cResult As New CacheItem(TaxTripID)

            With Me
                cResult.CacheItemID = .CacheItemID
                cResult.CacheExpiryMins = .CacheExpiryMins
                cResult.ExpiryDateTime = .ExpiryDateTime
                cResult.ProcName = .ProcName
                cResult.RootName = .RootName
                cResult.RootDisplayName = .RootDisplayName
                cResult.IsMaxRows = .IsMaxRows
            End With

            ' With no WebUID the list stays empty and no security lookup is made; otherwise it
            ' holds the distinct CLIENTID values returned for that user.
            Dim RowSecurityIDs As New List(Of Integer?)

            If WebUID IsNot Nothing Then
                RowSecurityIDs = GeneralHelpers.DistinctValues(Of Integer?)(RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data,
                                                                            RowSecurity.Fields.CLIENTID)
            End If

            If WebUID IsNot Nothing Then
                Dim drs As IEnumerable(Of DataRow)

                Try
                    ' Rows with a null CLIENTID are kept; others are kept only if their client is
                    ' in RowSecurityIDs. For example, IDs {5, 7} with rows of CLIENTID 5, 9 and
                    ' Nothing keep the 5 and Nothing rows.
                    drs = From row In MasterData
                          Where If(WebUID Is Nothing OrElse row.Field(Of Integer?)(Fields.CLIENTID) Is Nothing,
                                   True,
                                   RowSecurityIDs.Contains(row.Field(Of Integer?)(Fields.CLIENTID)))
                          Select row

                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for TaxTrip", ex)
                End Try

                If drs IsNot Nothing AndAlso drs.Count > 0 Then
                    cResult.MasterData = drs.CopyToDataTable
                Else
                    ' CopyToDataTable throws on an empty sequence, so an empty result is made by
                    ' cloning the schema without rows.
                    cResult.MasterData = Me.MasterData.Clone
                End If
            Else
                ' Without a user no filtering applies, and a full copy is returned so callers
                ' cannot alter the cached table.
                cResult.MasterData = Me.MasterData.Copy
            End If

            Return cResult

        End Function

    End Class

End Namespace
