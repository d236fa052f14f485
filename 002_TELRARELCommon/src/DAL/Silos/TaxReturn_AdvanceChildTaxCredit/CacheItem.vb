' Holds one cached read of advance child tax credit data, keyed by TaxReturnID, on top of the
' shared framework cache item. It builds the single parameter for the read procedure, and
' ApplyLinq makes a per-caller copy of the cached table, keeping only rows for clients the user
' may see. Get in the API caches instances of this type and returns ApplyLinq's output to callers.
Imports Microsoft.Data
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.TaxReturn_AdvanceChildTaxCredit

    Public Class CacheItem
        Inherits Framework.CacheItem

        ''' <summary>
        ''' Serves both as the read procedure's only parameter and as the key Get uses to match
        ''' cached entries.
        ''' </summary>
        Public Property TaxReturnID As Integer?

        ''' <summary>
        ''' A new list and a new SqlParameter are built on every read. This lets the API store one
        ''' list on the item and attach another to the command, since one parameter object cannot
        ''' sit in two commands' collections.
        ''' </summary>
        ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
            Get
                Return New List(Of SqlClient.SqlParameter)(New SqlClient.SqlParameter() {
                ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, System.Data.ParameterDirection.Input, Me.TaxReturnID)
                })
            End Get
        End Property

        ''' <summary>
        ''' Returns a separate list holding a fresh copy of the SQLParameters set.
        ''' </summary>
        ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
            Get
                Dim lParams = New List(Of SqlClient.SqlParameter)
                lParams.AddRange(SQLParameters)
                Return lParams
            End Get
        End Property

        Public Sub New()
        End Sub

        Public Sub New(TaxReturnID As Integer?)
            Me.TaxReturnID = TaxReturnID
        End Sub

        ''' <summary>
        ''' Copies identity, expiry and truncation metadata onto a new item, but not the query
        ''' timeout or row limit. The cached MasterData is never handed out directly.
        ''' </summary>
        Public Function ApplyLinq(WebUID As Integer?) As CacheItem
            Dim ri = New CacheItem(Me.TaxReturnID)
            ri.CacheItemID = Me.CacheItemID
            ri.CacheExpiryMins = Me.CacheExpiryMins
            ri.ExpiryDateTime = Me.ExpiryDateTime
            ri.ProcName = Me.ProcName
            ri.RootName = Me.RootName
            ri.RootDisplayName = Me.RootDisplayName
            ri.IsMaxRows = Me.IsMaxRows

            ' The permitted client IDs come from row security for this WebUID, reduced to distinct
            ' CLIENTID values. Without a WebUID the list stays empty and unused.
            Dim UserClients As New List(Of Integer?)
            If WebUID.HasValue Then
                'Get a list of clients for which this user has permission
                UserClients = GeneralHelpers.DistinctValues(Of Integer?)(RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, RowSecurity.Fields.CLIENTID)
            End If

            'Filter out the dt by row security
            If WebUID.HasValue Then
                Dim filteredDataTable As IEnumerable(Of DataRow)
                Try
                    ' A row with a null CLIENTID is always kept; any other row must be in
                    ' UserClients. Example: UserClients {4, 9} and rows with CLIENTID 4, 7 and
                    ' null keeps 4 and null. The query is deferred, so rows are actually read at
                    ' Count and CopyToDataTable below.
                    filteredDataTable = (From row In Me.MasterData
                                    Where If(WebUID.HasValue AndAlso row.Field(Of Integer?)(Fields.CLIENTID).HasValue, UserClients.Contains(row.Field(Of Integer?)(Fields.CLIENTID)), True)
                                    Select row)
                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for TaxReturn_AdvanceChildTaxCredit", ex)
                End Try
                ' CopyToDataTable throws on an empty sequence, so when nothing passes the filter a
                ' Clone is used instead: an empty table with the same columns.
                If Not filteredDataTable Is Nothing AndAlso filteredDataTable.Count > 0 Then
                    ri.MasterData = filteredDataTable.CopyToDataTable
                Else
                    ri.MasterData = Me.MasterData.Clone()
                End If

            Else
                ' Without a WebUID every row is returned, as a full Copy of structure and data.
                ri.MasterData = Me.MasterData.Copy
            End If

            Return ri
        End Function

    End Class

End Namespace
