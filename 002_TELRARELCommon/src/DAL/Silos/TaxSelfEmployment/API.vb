' Reads and deletes tax self-employment records through stored procedures, using the credentials
' passed to the constructor for every connection. Get checks user security and prunes expired
' entries from an in-memory list of cached results. It then reuses a matching entry or runs the
' select procedure, caps the rows and adds the new result to that list. Delete runs a chain of
' user, role and row security checks and can snapshot the current row and its lookup names for a
' change log. It then runs the delete procedure, records the change and expires related caches.
' Both methods stamp RENNONOR.LastActivityDateTime and call the hide-hourglass hook from a Finally
' block.
Imports System.Collections.Concurrent
Imports System.Data
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxSelfEmployment
Public Class API

    ''' <summary>
    ''' Held for the object's lifetime; Get and Delete each open their own connection from these
    ''' server, database, user and password values.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials

#Region " --- Constructors --- "
    ''' <summary>
    ''' Constructor that takes app db credentials.
    ''' </summary>
    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub
#End Region

#Region " --- Cache Handling --- "
    ''' <summary>
    ''' Per-instance cache of select results. Get removes expired entries and appends new ones, and
    ''' BlockingCollection allows the take-and-add pattern from several threads.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "TaxSelfEmployment"

    Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True only when exactly one cached entry carries the ID; no match and duplicate
            ' matches both give False.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property
#End Region

#Region " --- Select --- "
    ''' <summary>
    ''' Returns a cached or freshly queried result for the ID, filtered by ApplyLinq for the given
    ''' user; failures come back as a finalised CacheItem rather than as an exception.
    ''' </summary>
    Public Function [Get](Optional TaxSelfEmploymentID As Integer? = Nothing,
                          Optional WebUID As Integer? = Nothing) As CacheItem

        Dim rc As New CacheItem(TaxSelfEmploymentID) With _
            {
                .ProcName = "usp_GetTaxSelfEmployment",
                .RootName = "TaxSelfEmployment",
                .RootDisplayName = "TaxSelfEmployment"
            }

        Dim sUser As String = Nothing
        ' Stamped before any security check, so even refused calls count as activity.
        RENNONOR.LastActivityDateTime = Date.Now
        Try
            ' With row security on, a call without a WebUID is finalised and returned before any
            ' cache or database access.
            If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                rc.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return rc
            End If
            If WebUID.HasValue Then
                Dim rcSecurity = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                If Not rcSecurity.Success Then
                    rc.Finalise(sUser, Nothing, rcSecurity.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return rc
                End If
                ' The composite user name is passed to every later Finalise, so the result records
                ' who ran it.
                sUser = rcSecurity.Data.Rows(0).Field(Of String)(Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
            End If

            ' Prunes expired entries: each of the Count iterations takes one item and adds it back
            ' only if it expires later than now, so a list of 5 with 2 stale entries ends with 3.
            For n = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
            Next

            ' Scans the latest expiry first, so when several entries share the ID the one that
            ' lives longest is reused; both branches require an exact ID match.
            For Each item In From rcItem In CacheItemList Order By rcItem.ExpiryDateTime Descending
                If item.IsMaxRows Then
                    If GeneralHelpers.ExactMatch(item.TaxSelfEmploymentID, TaxSelfEmploymentID) Then
                        rc = item
                        Exit For
                    End If
                ElseIf GeneralHelpers.ExactMatch(item.TaxSelfEmploymentID, TaxSelfEmploymentID) Then
                    rc = item
                    Exit For
                End If
            Next
            ' A cached hit already carries MasterData, so only a miss reaches the database.
            If rc.MasterData Is Nothing Then
                ' The tick count of the current time gives the new entry the CacheItemID that
                ' CacheExists looks up.
                rc.CacheItemID = Now.Ticks
                rc.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxSelfEmployment)
                rc.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxSelfEmployment)
                rc.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxSelfEmployment)
                Using cn1 As New Connection, sda As New SqlDataAdapter
                    Dim sqlCmd As SqlCommand
                    Dim dt As New DataTable
                    Dim lStart As Long = Date.Now.Ticks
                    ' Records the parameter list on the result before the command runs, so it is
                    ' present even when the query fails.
                    rc.Parameters = rc.SQLParameters
                    Try
                        RENNONOR.ShowDALHourGlass?.Invoke()
                        If cn1.OpenConn(_appDbCredentials.Server,
                                        _appDbCredentials.Database,
                                        _appDbCredentials.UserName,
                                        _appDbCredentials.Password) = False Then
                            ' A failed open becomes an exception, so the generic catch below
                            ' finalises the result with the connection error.
                            Throw New Exception(cn1.ConnectionError)
                        End If
                        sqlCmd = New SqlCommand With _
                            {
                                .Connection = cn1.Conn,
                                .CommandType = CommandType.StoredProcedure,
                                .CommandTimeout = rc.QueryTimeout,
                                .CommandText = rc.ProcName
                            }
                        sqlCmd.Parameters.AddRange(rc.SQLParameters.ToArray)
                        sda.SelectCommand = sqlCmd
                        dt.BeginLoadData()
                        sda.Fill(dt)
                        dt.EndLoadData()

                        ' Caps the rows: with MaxRows 200 and 250 rows returned, IsMaxRows is set
                        ' and only the first 200 rows are kept.
                        If dt.Rows.Count > rc.MaxRows Then
                            rc.IsMaxRows = True
                            dt = dt.AsEnumerable().Take(rc.MaxRows).CopyToDataTable()
                        End If
                        rc.MasterData = dt

                        ' Only a successful query is cached; the catch blocks finalise the error
                        ' without adding anything to the list.
                        CacheItemList.Add(rc)
                        rc.Finalise(sUser, lStart, Nothing, Nothing, Nothing, False)

                    Catch ex As SqlException
                        rc.Finalise(sUser, lStart, Nothing, Nothing, ex, False)
                    Catch ex As Exception
                        rc.Finalise(sUser, lStart, Nothing, ex, Nothing, False)
                    Finally
                        cn1.CloseConn()
                    End Try
                End Using
                ' A failed query returns here, skipping the max-rows hook and ApplyLinq.
                If Not rc.Success Then Return rc
            End If
            ' Fires for cached hits as well as new queries, since a reused entry keeps its
            ' IsMaxRows flag.
            If rc.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(rc)
            ' ApplyLinq gets the WebUID, so the returned data can differ per user while the cached
            ' entry itself stays shared.
            Return rc.ApplyLinq(WebUID)
        Finally
            ' Runs on every exit from the Try, including the early returns made before the
            ' hourglass was shown.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function
#End Region

#Region " --- Delete --- "
    ''' <summary>
    ''' Deletes one record after security checks and returns a ProcResult. Delete is used as the
    ''' return variable, so each Exit Function hands back whatever was finalised so far.
    ''' </summary>
    Public Function Delete(TaxSelfEmploymentID As Integer?,
                           Optional WebUID As Integer? = Nothing,
                           Optional ClientID As Integer? = Nothing) As ProcResult

        ' Stays Nothing unless change logging found the current row; it is then the record ID
        ' written to the change log.
        Dim lID As Integer? = Nothing

        Dim sqlParams As New List(Of SqlParameter)
        Dim sUser As String = Nothing
        Dim bLogChanges As Boolean = RENNONOR.HasChangeLog

        RENNONOR.LastActivityDateTime = Date.Now
        Try
            ' Parameters are built first, so the ProcResult below records them even when a
            ' security check ends the call.
            sqlParams.Add(ParameterHelper.CreateParameter("TaxSelfEmploymentID", SqlDbType.Int, ParameterDirection.Input, TaxSelfEmploymentID))
            sqlParams.Add(ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

            Delete = New ProcResult With _
                {
                    .ProcName = "usp_DeleteTaxSelfEmployment",
                    .RootName = "TaxSelfEmployment",
                    .Parameters = sqlParams,
                    .ProcType = TELRAREL.Common.DAL.Constants.Enums.ProcType.DELETE
                }
            If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                Delete.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Exit Function
            End If
            If WebUID.HasValue Then
                Dim rcSecurity = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                If Not rcSecurity.Success Then
                    Delete.Finalise(sUser, Nothing, rcSecurity.ExtendedErrorMessage, Nothing, Nothing, False)
                    Exit Function
                End If
                sUser = rcSecurity.Data.Rows(0).Field(Of String)(Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                ' The per-user setting overrides the RENNONOR.HasChangeLog default taken above.
                ' Without a WebUID, the default stands.
                bLogChanges = rcSecurity.Data.Rows(0).Field(Of Boolean)(Silos.DBUser_DALSecurity.Fields.HASCHANGELOG)

                ' Checks the user's role ID for full access; an empty result set means no access
                ' and the delete is refused.
                rcSecurity = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, rcSecurity.Data.Rows(0).Field(Of Integer)(Silos.DBUser_DALSecurity.Fields.USERROLEID))
                If Not rcSecurity.Success Then
                    Delete.Finalise(sUser, Nothing, rcSecurity.ExtendedErrorMessage, Nothing, Nothing, False)
                    Exit Function
                End If
                If GeneralHelpers.IsEmpty(rcSecurity.Data) Then
                    Delete.Finalise(sUser, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
                    Exit Function
                End If
                ' Checks row security for the client. As with the role check, a successful lookup
                ' with no rows is a refusal, which is distinct from a failed lookup.
                rcSecurity = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
                If Not rcSecurity.Success Then
                    Delete.Finalise(sUser, Nothing, rcSecurity.ExtendedErrorMessage, Nothing, Nothing, False)
                    Exit Function
                End If
                If GeneralHelpers.IsEmpty(rcSecurity.Data) Then
                    Delete.Finalise(sUser, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
                    Exit Function
                End If
            End If

            RENNONOR.ShowDALHourGlass?.Invoke()

            ' Built even when logging is off; its ChangeText is read only when a change log entry
            ' is saved.
            Dim changeLog As New ChangeLogHelper(False, True, False)

            Dim rcCurrent As CacheItem = Nothing
            Dim iTaxReturnID As Integer? = Nothing
            Dim sTaxReturnFullName As String = Nothing
            ' The current row must be read before the delete runs, since afterwards there is
            ' nothing left to snapshot.
            If bLogChanges Then
                rcCurrent = RENNONOR.DataLayer.TaxSelfEmployment.Get(TaxSelfEmploymentID, WebUID)
                If Not rcCurrent.Success Then
                    Delete.Finalise(Nothing, Nothing, rcCurrent.ExtendedErrorMessage, Nothing, Nothing, False)
                    Exit Function
                End If
                ' SafeRows gives Nothing when there is no row 0, so a missing record leaves
                ' iTaxReturnID empty instead of failing.
                iTaxReturnID = GeneralHelpers.SafeRows(rcCurrent.Data, 0)?.Field(Of Integer?)(TaxSelfEmployment.Fields.TAXRETURNID)
                If iTaxReturnID.HasValue Then
                    sTaxReturnFullName = GeneralHelpers.SafeRows(RENNONOR.DataLayer.TaxReturn_Simple.Get(iTaxReturnID, WebUID).Data, 0)?.Field(Of String)(TaxReturn_Simple.Fields.TAXRETURNFULLNAME)
                End If
                If GeneralHelpers.IsNotEmpty(rcCurrent.Data) Then
                    lID = rcCurrent.Data.Rows(0).Field(Of Integer?)(TaxSelfEmployment.Fields.TAXSELFEMPLOYMENTID)
                    With changeLog
                        Dim iCurrentTaxReturnID As Integer? = rcCurrent.Data.Rows(0).Field(Of Integer?)(TaxSelfEmployment.Fields.TAXRETURNID)
                        Dim iTSJTypeID As Integer? = rcCurrent.Data.Rows(0).Field(Of Integer?)(TaxSelfEmployment.Fields.TSJTYPEID)
                        Dim sBusinessName As String = rcCurrent.Data.Rows(0).Field(Of String)(TaxSelfEmployment.Fields.BUSINESSNAME)
                        Dim iBusinessActivityAreaID As Integer? = rcCurrent.Data.Rows(0).Field(Of Integer?)(TaxSelfEmployment.Fields.BUSINESSACTIVITYAREAID)
                        Dim iBusinessActivityID As Integer? = rcCurrent.Data.Rows(0).Field(Of Integer?)(TaxSelfEmployment.Fields.BUSINESSACTIVITYID)
                        Dim sOtherBusinessActivityName As String = rcCurrent.Data.Rows(0).Field(Of String)(TaxSelfEmployment.Fields.OTHERBUSINESSACTIVITYNAME)
                        Dim iAddressID As Integer? = rcCurrent.Data.Rows(0).Field(Of Integer?)(TaxSelfEmployment.Fields.ADDRESSID)
                        Dim iCurrencyID As Integer? = rcCurrent.Data.Rows(0).Field(Of Integer?)(TaxSelfEmployment.Fields.CURRENCYID)
                        Dim cIncome As Decimal? = rcCurrent.Data.Rows(0).Field(Of Decimal?)(TaxSelfEmployment.Fields.INCOME)
                        Dim iExpenseYNAnswerID As Integer? = rcCurrent.Data.Rows(0).Field(Of Integer?)(TaxSelfEmployment.Fields.EXPENSEYNANSWERID)
                        Dim iLocalTaxYNAnswerID As Integer? = rcCurrent.Data.Rows(0).Field(Of Integer?)(TaxSelfEmployment.Fields.LOCALTAXYNANSWERID)
                        Dim cLocalTax As Decimal? = rcCurrent.Data.Rows(0).Field(Of Decimal?)(TaxSelfEmployment.Fields.LOCALTAX)
                        Dim dStartDate As Date? = rcCurrent.Data.Rows(0).Field(Of Date?)(TaxSelfEmployment.Fields.STARTDATE)
                        Dim iUsedHomeYNAnswerID As Integer? = rcCurrent.Data.Rows(0).Field(Of Integer?)(TaxSelfEmployment.Fields.USEDHOMEYNANSWERID)
                        Dim iBusinessSqFt As Integer? = rcCurrent.Data.Rows(0).Field(Of Integer?)(TaxSelfEmployment.Fields.BUSINESSSQFT)
                        Dim iHomeSqFt As Integer? = rcCurrent.Data.Rows(0).Field(Of Integer?)(TaxSelfEmployment.Fields.HOMESQFT)
                        Dim sNotes As String = rcCurrent.Data.Rows(0).Field(Of String)(TaxSelfEmployment.Fields.NOTES)

                        ' Each field is handed to Compare with Nothing in the second and fourth
                        ' positions. ID fields get a display name from the matching lookup,
                        ' fetched only when the ID has a value. Only the start date passes True as
                        ' the last argument.
                        .Compare("TaxSelfEmploymentID", Nothing, lID, Nothing, Nothing, False)
                        .Compare("TaxReturnID", Nothing, iCurrentTaxReturnID, Nothing, Nothing, False)
                        .Compare("Business Proprietor", Nothing, iTSJTypeID, Nothing, If(iTSJTypeID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.TSJType.Get(iTSJTypeID, False, WebUID).Data, 0)?.Field(Of String)(TSJType.Fields.TSJTYPENAME), Nothing), False)
                        .Compare("Business Name", Nothing, sBusinessName, Nothing, Nothing, False)
                        .Compare("Business Activity Area", Nothing, iBusinessActivityAreaID, Nothing, If(iBusinessActivityAreaID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.BusinessActivityArea.Get(iBusinessActivityAreaID, WebUID).Data, 0)?.Field(Of String)(BusinessActivityArea.Fields.BUSINESSACTIVITYAREANAME), Nothing), False)
                        .Compare("Business Activity", Nothing, iBusinessActivityID, Nothing, If(iBusinessActivityID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.BusinessActivity.Get(iBusinessActivityID, Nothing, WebUID).Data, 0)?.Field(Of String)(BusinessActivity.Fields.BUSINESSACTIVITYNAME), Nothing), False)
                        .Compare("Other Business Activity Name", Nothing, sOtherBusinessActivityName, Nothing, Nothing, False)
                        .Compare("Business Address", Nothing, iAddressID, Nothing, If(iAddressID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.Address.Get(iAddressID, WebUID).Data, 0)?.Field(Of String)(Address.Fields.FULLADDRESS), Nothing), False)
                        .Compare("Currency", Nothing, iCurrencyID, Nothing, If(iCurrencyID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.Currency.Get(iCurrencyID, False, False, WebUID).Data, 0)?.Field(Of String)(Currency.Fields.CURRENCYCODE), Nothing), False)
                        .Compare("Income", Nothing, cIncome, Nothing, Nothing, False)
                        .Compare("Associated Expenses?", Nothing, iExpenseYNAnswerID, Nothing, If(iExpenseYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, iExpenseYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), False)
                        .Compare("Local Tax Paid on Income?", Nothing, iLocalTaxYNAnswerID, Nothing, If(iLocalTaxYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, iLocalTaxYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), False)
                        .Compare("Tax Return Tax Due Amt", Nothing, cLocalTax, Nothing, Nothing, False)
                        .Compare("Date Started or Incorporated", Nothing, dStartDate, Nothing, Nothing, True)
                        .Compare("Used Home?", Nothing, iUsedHomeYNAnswerID, Nothing, If(iUsedHomeYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, iUsedHomeYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), False)
                        .Compare("Business Sq Ft", Nothing, iBusinessSqFt, Nothing, Nothing, False)
                        .Compare("Home Sq Ft", Nothing, iHomeSqFt, Nothing, Nothing, False)
                        .Compare("Notes", Nothing, sNotes, Nothing, Nothing, False)
                    End With
                End If
            End If

            Using cn1 As New Connection
                Dim lStart As Long = Date.Now.Ticks
                Try
                    If cn1.OpenConn(_appDbCredentials.Server,
                                    _appDbCredentials.Database,
                                    _appDbCredentials.UserName,
                                    _appDbCredentials.Password) = False Then
                        Throw New Exception(cn1.ConnectionError)
                    End If
                    ' The timeout comes from the per-procedure settings, the same source Get uses
                    ' for its select.
                    Dim sqlCmd As New SqlCommand With _
                        {
                            .Connection = cn1.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteTaxSelfEmployment),
                            .CommandText = Delete.ProcName
                        }
                    sqlCmd.Parameters.AddRange(sqlParams.ToArray)
                    sqlCmd.ExecuteNonQuery()
                    ' Outside the web host, the delete is recorded so web caches tied to this
                    ' procedure can expire.
                    If Not RENNONOR.IsWeb Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_DeleteTaxSelfEmployment)
                    ' rcCurrent is Nothing when logging is off; AndAlso stops before its Data is
                    ' read.
                    If bLogChanges AndAlso GeneralHelpers.IsNotEmpty(rcCurrent.Data) Then
                        ' Written only after ExecuteNonQuery returns without throwing, using the
                        ' full name captured from the pre-delete row.
                        RENNONOR.DataLayer.ChangeLog.Save(Nothing, Constants.Enums.ChangeLogType.D, changeLog.ChangeText, lID, rcCurrent.Data.Rows(0).Field(Of String)(TaxSelfEmployment.Fields.TAXSELFEMPLOYMENTFULLNAME), iTaxReturnID, sTaxReturnFullName, Constants.Enums.DBChangeLogKey.TaxSelfEmployment, WebUID, Nothing, Nothing)
                    End If
                    Delete.Finalise(sUser, lStart, Nothing, Nothing, Nothing, False)
                Catch ex As SqlException
                    Delete.Finalise(sUser, lStart, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    Delete.Finalise(sUser, lStart, Nothing, ex, Nothing, False)
                Finally
                    ' Related caches expire whether the delete succeeded or failed, and before the
                    ' connection closes.
                    CacheExpiry.ExpireDeleteRelatedCache()
                    cn1.CloseConn()
                End Try
            End Using

        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

#End Region

End Class
End Namespace
