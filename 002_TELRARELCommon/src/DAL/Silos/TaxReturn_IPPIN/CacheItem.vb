' Wraps one cached TaxReturn_IPPIN result. TaxReturnID feeds the stored-proc parameter list.
' ApplyLinq returns a new item with the same metadata, whose MasterData holds only the rows the
' given web user may see by client ID. The cached item itself is not changed, so one cached result
' can serve many users.
Imports Microsoft.Data.SqlClient
Imports System.Collections.Generic
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxReturn_IPPIN
    Public Class CacheItem
        Inherits DAL.Framework.CacheItem
        Public Property TaxReturnID As Integer?

        ''' <summary>
        ''' Rebuilt on every read from the current TaxReturnID, so each caller gets a new list.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Dim result As New List(Of SqlParameter)
                result.Add(ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID))
                Return result
            End Get
        End Property

        ''' <summary>
        ''' Holds the same parameters as SQLParameters, but in a separate list.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim result As New List(Of SqlParameter)
                result.AddRange(SQLParameters)
                Return result
            End Get
        End Property

        Public Sub New()
        End Sub

        Public Sub New(
                      TaxReturnID As Integer?
                      )
            Me.TaxReturnID = TaxReturnID
        End Sub

        Public Function ApplyLinq(
                                 WebUID As Integer?
                                 ) As CacheItem
            ' Filters the cache according to the function parameters
            ' All relevant Silo procs have a Linq version, ideally with parameters that match the equivalent SQL version

            ' *** COPY ME AND CUSTOMISE ***

            Dim result As CacheItem
            ' Copies metadata into a new item rather than editing Me, so the shared cached
            ' instance keeps its full data.
            result = New CacheItem(TaxReturnID)
            With result
                .CacheItemID = Me.CacheItemID
                .CacheExpiryMins = Me.CacheExpiryMins
                .ExpiryDateTime = Me.ExpiryDateTime
                .ProcName = Me.ProcName
                .RootName = Me.RootName
                .RootDisplayName = Me.RootDisplayName
                .IsMaxRows = Me.IsMaxRows
            End With

            Dim ClientIDs As New List(Of Integer?)

            If WebUID.HasValue Then
                ' Distinct CLIENTID values from the row-security lookup for this web user.
                ClientIDs = GeneralHelpers.DistinctValues(Of Integer?)(RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, RowSecurity.Fields.CLIENTID)    ' Row Security
            End If

            If WebUID.HasValue Then
                Dim Rows As IEnumerable(Of DataRow)
                Try
                    ' Keeps rows whose CLIENTID is null or among ClientIDs. With ClientIDs {5, 7},
                    ' rows with 5 or null stay and 9 is dropped.
                    Rows = (From row In MasterData
                            Where (Not WebUID.HasValue OrElse Not row.Field(Of Integer?)(Fields.CLIENTID).HasValue OrElse ClientIDs.Contains(row.Field(Of Integer?)(Fields.CLIENTID)))
                            Select row
                            )
                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for TaxReturn_IPPIN", ex)
                End Try
                ' CopyToDataTable throws on an empty sequence, hence the Clone branch, which gives
                ' the same columns and no rows.
                If Rows IsNot Nothing AndAlso Rows.Count > 0 Then
                    result.MasterData = Rows.CopyToDataTable
                Else
                    result.MasterData = MasterData.Clone    ' Empty Table
                End If
            Else
                ' Without a WebUID nothing is filtered, but Copy still duplicates schema and rows
                ' so callers cannot alter the cached table.
                result.MasterData = MasterData.Copy
            End If

            Return result
        End Function
    End Class
End Namespace
