' Serves tax property expense code-generation rows for a tax return from an in-memory cache. The
' stored procedure usp_GetTaxPropertyExpense_CodeGen runs only when no unexpired cached item
' matches the requested TaxReturnID. API.Get first drops expired items from CacheItemList, then
' either picks the newest match or queries the database, caps the rows at the configured maximum
' and caches the result. Every successful path ends in CacheItem.ApplyLinq, which narrows a copy
' of the rows to one TaxPropertyID in memory, so the cache holds one entry per tax return rather
' than one per property.
Imports System.Collections.Concurrent
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Silos
Imports SqlClient = Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxPropertyExpense_CodeGen

    Public Class API

        ''' <summary>
        ''' Connection details for every query this instance runs, set once in the constructor.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials


    ''' <summary>
    ''' This list is unbounded and shared by every call on this API instance. The related-cache
    ''' expiry routines clear it through RENNONOR.DataLayer.
    ''' </summary>
    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)

    Friend Property CacheName As String = "TaxPropertyExpense_CodeGen"
            ''' <summary>
            ''' True only when exactly one cached item has this CacheItemID; no match and a
            ''' duplicate id both give False.
            ''' </summary>
            Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Dim CIList As IEnumerable(Of CacheItem) = From CI In CacheItemList
                                                      Where CI.CacheItemID = id
            Return CIList.Count = 1
        End Get
    End Property
            
        Public Sub New(ByVal appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' TaxReturnID selects the cached set and is sent to the procedure, while TaxPropertyID is
        ''' applied only afterwards, in ApplyLinq. Database failures are reported through the
        ''' returned item's Success state rather than thrown, but filtering errors in ApplyLinq are
        ''' thrown.
        ''' </summary>
        Public Function [Get](Optional ByVal TaxReturnID As Integer? = Nothing, Optional ByVal TaxPropertyID As Integer? = Nothing) As CacheItem

            Dim DiagnosticsMessage As String = Nothing
            Dim CIReq As New CacheItem(TaxReturnID) With
        {
            .ProcName = "usp_GetTaxPropertyExpense_CodeGen",
            .RootName = "TaxPropertyExpense_CodeGen",
            .RootDisplayName = "TaxPropertyExpense_CodeGen"
        }
            ' Starts as the request item and is replaced if a cached item matches; when none
            ' matches, this request item is the one that gets filled and cached.
            Dim CacheObject As CacheItem = CIReq
            RENNONOR.LastActivityDateTime = DateTime.Now

            Try

                Dim ScratchCacheItem As CacheItem

                ' Purges expired items. The upper bound is read once, so each item present at the
                ' start is taken once and put back only if its ExpiryDateTime is still in the
                ' future.
                For n = 1 To CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
                Next

                ' Items are checked newest expiry first, so the most recently fetched match wins.
                ' Both branches accept the first item whose TaxReturnID matches by
                ' GeneralHelpers.ExactMatch, whether or not that item was truncated.
                For Each ScratchCacheItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                    If ScratchCacheItem.IsMaxRows Then
                        If GeneralHelpers.ExactMatch(ScratchCacheItem.TaxReturnID, TaxReturnID) Then
                            CacheObject = ScratchCacheItem
                            Exit For
                        Else
                            Continue For
                        End If
                    End If
                    If GeneralHelpers.ExactMatch(ScratchCacheItem.TaxReturnID, TaxReturnID) Then
                        CacheObject = ScratchCacheItem
                        Exit For
                    End If
                Next

                ' The database is queried only when the chosen item holds no MasterData yet.
                If CacheObject.MasterData Is Nothing Then

                    'Updating the shared object
                    CacheObject.CacheItemID = DateTime.Now.Ticks
                    ' Timeout, expiry minutes and row cap come from per-procedure settings looked
                    ' up by the procedure's enum value. The ticks assigned just above become the
                    ' CacheItemID that CacheExists looks up.
                    CacheObject.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxPropertyExpense_CodeGen)
                    CacheObject.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxPropertyExpense_CodeGen)
                    CacheObject.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxPropertyExpense_CodeGen)
                    Dim Conn As New Connection
                    Dim Cmd As SqlClient.SqlCommand
                    Dim Adp As New SqlClient.SqlDataAdapter
                    Dim Tab As New DataTable
                    ' These start ticks are handed to Finalise on every outcome, whether success,
                    ' SqlException or other exception.
                    Dim Start As Long = DateTime.Now.Ticks

                    CacheObject.Parameters = CacheObject.SQLParameters

                    Try

                        RENNONOR.ShowDALHourGlass?.Invoke()

                        ' A failed open is turned into an exception, so it reaches the general
                        ' Catch and Finalise records it like any other error.
                        If Not Conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(Conn.ConnectionError)
                        End If

                        Cmd = New SqlClient.SqlCommand()
                        With Cmd
                            .Connection = Conn.Conn
                            .CommandType = CommandType.StoredProcedure
                            .CommandTimeout = CacheObject.QueryTimeout
                            .CommandText = CacheObject.ProcName
                            .Parameters.AddRange(CacheObject.SQLParameters.ToArray)
                        End With

                        Adp.SelectCommand = Cmd
                        Tab.BeginLoadData()
                        Adp.Fill(Tab)
                        Tab.EndLoadData()

                        Dim RowCount As Integer = tab.Rows.Count

                        ' Rows beyond MaxRows are dropped and the item is flagged; for example,
                        ' MaxRows 500 with 730 returned rows keeps the first 500 and sets
                        ' IsMaxRows to True.
                        If RowCount > CacheObject.MaxRows Then
                            CacheObject.IsMaxRows = True
                            tab = tab.AsEnumerable.Take(CacheObject.MaxRows).CopyToDataTable
                        End If

                        CacheObject.MasterData = Tab
                        ' The item enters the shared cache only after a successful fill, so an
                        ' exception before this line leaves CacheItemList unchanged.
                        CacheItemList.Add(CacheObject)

                        CacheObject.Finalise(DiagnosticsMessage, Start, Nothing, Nothing, Nothing, False)

                    Catch sx As SqlClient.SqlException
                        CacheObject.Finalise(DiagnosticsMessage, Start, Nothing, Nothing, sx, False)
                    Catch ex As Exception
                        CacheObject.Finalise(DiagnosticsMessage, Start, Nothing, ex, Nothing, False)
                    Finally
                        ' The connection is closed and disposed, and the adapter disposed, on
                        ' every outcome, including failures.
                        If Conn IsNot Nothing Then
                            Conn.CloseConn()
                        End If
                        Conn.Dispose()
                        Adp.Dispose()
                    End Try

                    ' A failed item is returned as it is, without ApplyLinq filtering.
                    If Not CacheObject.Success Then
                        Return CacheObject
                    End If

                End If

                'The above code guarantees a reference to an up to date shared object

                If CacheObject.IsMaxRows Then
                    ' Runs for both cached and freshly fetched truncated results, so the handler
                    ' hears about every Get that returns a capped set.
                    RENNONOR.HandleDALIsMaxRows?.Invoke(CacheObject)
                End If

                ' Callers receive a filtered copy, never the cached item itself.
                Return CacheObject.ApplyLinq(TaxPropertyID)

            Finally
                ' Hides the hourglass on every exit, including cache hits where it was never shown
                ' and early returns on failure.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function


    End Class

    Public Class CacheExpiry


    End Class


    ''' <summary>
    ''' Cached result for one TaxReturnID; TaxPropertyID is only a filter value carried on the
    ''' copies that ApplyLinq returns.
    ''' </summary>
    Public Class CacheItem
        Inherits Framework.CacheItem

        Private _TaxReturnID As Integer?
        Public Property TaxReturnID As Integer?
            Get
                Return _TaxReturnID
            End Get
            Set(value As Integer?)
                _TaxReturnID = value
            End Set
        End Property

        ''' <summary>
        ''' Only TaxReturnID goes to the procedure, so one cached set serves every TaxPropertyID of
        ''' that return.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
            Get
                Return New List(Of SqlClient.SqlParameter) From
            {
                ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)
            }
            End Get
        End Property

        Private _TaxPropertyID As Integer?
        Public Property TaxPropertyID As Integer?
            Get
                Return _TaxPropertyID
            End Get
            Set(value As Integer?)
                _TaxPropertyID = value
            End Set
        End Property

        ''' <summary>
        ''' Holds TaxPropertyID plus the SQL parameters, so it always has two entries and ApplyLinq
        ''' always takes its filtering branch.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
            Get
                Dim SQLParams As New List(Of SqlClient.SqlParameter) From
                 {
                ParameterHelper.CreateParameter("TaxPropertyID", SqlDbType.Int, ParameterDirection.Input, TaxPropertyID)
            }
                SQLParams.AddRange(SQLParameters)
                Return SQLParams
            End Get
        End Property

    Public Sub New()

    End Sub

    Public Sub New(ByVal TaxReturnID As Integer?)
        Me.TaxReturnID = TaxReturnID
    End Sub

        ''' <summary>
        ''' With a TaxPropertyID, only rows whose TAXPROPERTYID equals it are kept. For example, 12
        ''' against rows 12, 12 and 15 keeps two rows, and rows with a null TAXPROPERTYID are
        ''' dropped. With Nothing, every row passes. An empty result becomes a column-only Clone
        ''' because CopyToDataTable cannot build a table from no rows.
        ''' </summary>
        Public Function ApplyLinq(TaxPropertyID As Integer?) As CacheItem

            Dim TempCacheItem = New CacheItem(TaxReturnID) With
            {
                .TaxPropertyID = TaxPropertyID,
                .CacheItemID = CacheItemID,
                .CacheExpiryMins = CacheExpiryMins,
                .ExpiryDateTime = ExpiryDateTime,
                .ProcName = ProcName,
                .RootName = RootName,
                .RootDisplayName = RootDisplayName,
                .IsMaxRows = IsMaxRows
            }

            If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
                Dim FilteredRows As IEnumerable(Of Data.DataRow)
                Try
                    FilteredRows = From row In Me.MasterData
                                   Where
                                   (If(TempCacheItem.TaxPropertyID IsNot Nothing,
                                   If(TempCacheItem.TaxPropertyID Is Nothing, False, row.Field(Of Integer?)(Fields.TAXPROPERTYID) = TempCacheItem.TaxPropertyID), True))
                                   Select row
                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for TaxPropertyExpense_CodeGen", ex)
                End Try
                If FilteredRows IsNot Nothing AndAlso FilteredRows.Count > 0 Then
                    TempCacheItem.MasterData = FilteredRows.CopyToDataTable
                Else
                    TempCacheItem.MasterData = Me.MasterData.Clone
                End If
            Else
                TempCacheItem.MasterData = Me.MasterData.Copy
            End If

            Return TempCacheItem

        End Function

    End Class

''' <summary>
''' Column names for this result set; TAXPROPERTYID is the column that ApplyLinq filters on.
''' </summary>
Public Module Fields
    Public TAXRETURNID as String = "TAXRETURNID"
        Public USDEXPENSEAMT as String = "USDEXPENSEAMT"
        Public TAXPROPERTYID as String = "TAXPROPERTYID"
        Public OTHEREXPENSETEXT as String = "OTHEREXPENSETEXT"
End Module

End Namespace
