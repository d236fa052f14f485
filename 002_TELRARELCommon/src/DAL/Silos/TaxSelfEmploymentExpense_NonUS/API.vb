' Saves one non-US self-employment expense row through the stored procedure
' usp_SaveTaxSelfEmploymentExpense_NonUS, with permission checks, cache clearing and change
' logging around the call. API.Save works in a fixed order: check the web user, their role and
' their row access, then optionally read the current row so field differences can be recorded,
' then call the procedure. Afterwards, in a Finally block, it clears related caches and writes the
' change-log entry. CacheExpiry.ExpireSaveRelatedCache empties the CacheItemList of each related
' data-layer object after every save attempt, whether or not it succeeded. Errors raised inside
' the database call are caught and recorded in the returned ProcResult.
#Region " Imports "

Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Constants.Enums
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Imports System.Linq

Imports System.Collections.Concurrent

#End Region

Namespace DAL.Silos.TaxSelfEmploymentExpense_NonUS

Public Class API
    
    ''' <summary>
    ''' Server, database and login used to open a fresh connection on each Save call.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' BlockingCollection keeps the list usable from several threads at once; CacheExpiry in other
    ''' silos empties lists like this one with Clear.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "TaxSelfEmploymentExpense_NonUS"


    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            ' Matches on CacheItemID and requires exactly one hit, so an id stored twice reports
            ' False just like an id that is absent.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    ''' <summary>
    ''' The credentials are stored as given and are only read when Save opens its connection.
    ''' </summary>
    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub
            
    
    
    ''' <summary>
    ''' A null TaxSelfEmploymentExpenseID means insert, and the procedure hands the new id back
    ''' through the same parameter. For example, Save(Nothing, 10, 3, ...) runs as an insert and
    ''' might return ReturnValue 57. ClientID is used only by the row-security check.
    ''' </summary>
    Public Function Save(TaxSelfEmploymentExpenseID As Integer?, TaxReturnID As Integer?, TaxSelfEmploymentID As Integer?, ExpenseTypeID As Integer?, OtherExpenseText As String, CurrencyID As Integer?, ExpenseAmt As Decimal?, WebUID As Integer?, Optional ClientID As Integer? = Nothing) As ProcResult

        'Manually coded part - includes logging to the change log
        
        Dim paramList As New List(Of Microsoft.Data.SqlClient.SqlParameter)
        ' Stays Nothing unless a WebUID is supplied and resolves to a user, so the early Finalise
        ' calls may pass Nothing here.
        Dim compositeUsername As String = Nothing
        Dim isUpdate As Boolean = TaxSelfEmploymentExpenseID.HasValue 'Assume insert if no ID is supplied
        ' Default taken from RENNONOR; it may be replaced by the user's own flag below.
        Dim hasChangeLog As Boolean = RENNONOR.HasChangeLog
            
        ' Set on every call, before any permission check can reject the save.
        RENNONOR.LastActivityDateTime = Date.Now

        Try

            ' InputOutput so the procedure can return the id it inserted or updated; the value is
            ' read back after ExecuteNonQuery.
            paramList.Add(ParameterHelper.CreateParameter("TaxSelfEmploymentExpenseID", SqlDbType.Int, ParameterDirection.InputOutput, TaxSelfEmploymentExpenseID))
            paramList.Add(ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID))
            paramList.Add(ParameterHelper.CreateParameter("TaxSelfEmploymentID", SqlDbType.Int, ParameterDirection.Input, TaxSelfEmploymentID))
            paramList.Add(ParameterHelper.CreateParameter("ExpenseTypeID", SqlDbType.Int, ParameterDirection.Input, ExpenseTypeID))
            paramList.Add(ParameterHelper.CreateParameter("OtherExpenseText", SqlDbType.VarChar, ParameterDirection.Input, OtherExpenseText))
            paramList.Add(ParameterHelper.CreateParameter("CurrencyID", SqlDbType.Int, ParameterDirection.Input, CurrencyID))
            paramList.Add(ParameterHelper.CreateParameter("ExpenseAmt", SqlDbType.Decimal, ParameterDirection.Input, ExpenseAmt))
            paramList.Add(ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

            ' Shared by every exit path below; each path calls Finalise on it exactly once before
            ' returning it.
            Dim procResult As New ProcResult With {.ProcName = "usp_SaveTaxSelfEmploymentExpense_NonUS", .RootName = "TaxSelfEmploymentExpense_NonUS", .Parameters = paramList, .ProcType = ProcType.SAVE}

            ' With row security on, a save without a web user stops here before any lookup or
            ' database write.
            If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
            procResult.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)

                'Exit function if we don't have a web user id
                Return procResult
            End If

            'Check if we have permission to edit this record
            If WebUID.HasValue Then

                ' Resolves the web user to a row holding the composite username, change-log flag
                ' and role id that the checks below use.
                Dim usernameCheck = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)

                ' A failed lookup ends the save and passes the lookup's error text through to the
                ' caller.
                If Not usernameCheck.Success Then
                    procResult.Finalise(compositeUsername, Nothing, usernameCheck.ExtendedErrorMessage, Nothing, Nothing, False)

                Return procResult
            End If

                ' Only row 0 is read, which assumes the successful lookup returned at least one
                ' row.
                compositeUsername = usernameCheck.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                    ' When a WebUID is given, the user's own change-log flag replaces the RENNONOR
                    ' default read at the start, so whether changes are logged depends on the
                    ' caller.
                    hasChangeLog = usernameCheck.Data.Rows(0).Field(Of Boolean)(DBUser_DALSecurity.Fields.HASCHANGELOG)

                ' Role check uses a fixed numeric key together with the user's role id; a
                ' successful call with empty Data means no full access.
                Dim permCheck = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, usernameCheck.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))

                If Not permCheck.Success Then
                    procResult.Finalise(compositeUsername, Nothing, permCheck.ExtendedErrorMessage, Nothing, Nothing, False)

                    Return procResult
                End If

                ' A successful call that returns no rows counts as a denial, not an error.
                If permCheck.Data.IsEmpty Then
                    procResult.Finalise(compositeUsername, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)

                    Return procResult
                End If

                'Check if we have row security access to this record

                permCheck = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)

                ' permCheck is reused here for the row-security result; RowSecurity.Get gets
                ' ClientID, which may be Nothing when the caller omits it.
                If Not permCheck.Success Then
                    procResult.Finalise(compositeUsername, Nothing, permCheck.ExtendedErrorMessage, Nothing, Nothing, False)

                    Return procResult
                End If

                ' As with the role check, an empty result denies the edit.
                If permCheck.Data.IsEmpty Then
                    procResult.Finalise(compositeUsername, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)

                    Return procResult
                End If

            End If

            ' Shown only once all checks pass; the outer Finally hides it on every exit, including
            ' the early returns above.
            RENNONOR.ShowDALHourGlass?.Invoke()

            ' Collects field differences between the incoming values and the originals; its
            ' ChangeText and HasChanges are used after the save.
            Dim changeLog As New ChangeLogHelper(isUpdate, False, False)
                
            ' Fetch original data to allow for change logging

            Dim originalResults As CacheItem = Nothing
            ' Filled only after a successful save, to tag the change-log entry with the owning tax
            ' return.
            Dim topDataTaxReturnID As Integer? = Nothing
            Dim topDataTaxReturnFullName As String = Nothing
            Dim originalTaxSelfEmploymentExpenseID As Integer? = Nothing
            Dim originalTaxReturnID As Integer? = Nothing
            Dim originalTaxSelfEmploymentID As Integer? = Nothing
            Dim originalExpenseTypeID As Integer? = Nothing
            Dim originalOtherExpenseText As String = Nothing
            Dim originalCurrencyID As Integer? = Nothing
            Dim originalExpenseAmt As Decimal? = Nothing
                
            ' The original row is read before the procedure runs, because afterwards the stored
            ' values would already match the new ones.
            If hasChangeLog Then

                ' For inserts there is no existing row, so every original stays Nothing.
                If isUpdate Then
                    originalResults = RENNONOR.DataLayer.TaxSelfEmploymentExpense.Get(TaxSelfEmploymentExpenseID, WebUID)

                    ' A failed read aborts the save before any write, so logging never runs
                    ' against unknown originals.
                    If Not originalResults.Success Then
                        procResult.Finalise(Nothing, Nothing, originalResults.ExtendedErrorMessage, Nothing, Nothing, False)

                        Return procResult
                    End If

                    ' If the id matches no row, the originals stay Nothing, as they would for an
                    ' insert.
                    If originalResults.Data.IsNotEmpty Then

                        originalTaxSelfEmploymentExpenseID = originalResults.Data.Rows(0).Field(Of Integer?)(TaxSelfEmploymentExpense.Fields.TAXSELFEMPLOYMENTEXPENSEID)
                        originalTaxReturnID = originalResults.Data.Rows(0).Field(Of Integer?)(TaxSelfEmploymentExpense.Fields.TAXRETURNID)
                        originalTaxSelfEmploymentID = originalResults.Data.Rows(0).Field(Of Integer?)(TaxSelfEmploymentExpense.Fields.TAXSELFEMPLOYMENTID)
                        originalExpenseTypeID = originalResults.Data.Rows(0).Field(Of Integer?)(TaxSelfEmploymentExpense.Fields.EXPENSETYPEID)
                        originalOtherExpenseText = originalResults.Data.Rows(0).Field(Of String)(TaxSelfEmploymentExpense.Fields.OTHEREXPENSETEXT)
                        originalCurrencyID = originalResults.Data.Rows(0).Field(Of Integer?)(TaxSelfEmploymentExpense.Fields.CURRENCYID)
                        originalExpenseAmt = originalResults.Data.Rows(0).Field(Of Decimal?)(TaxSelfEmploymentExpense.Fields.EXPENSEAMT)
                    End If
                    
                End If
                    
                ' Each Compare call gets the field label, the new and original values, and
                ' optional display texts for both.
                changeLog.Compare("TaxSelfEmploymentExpenseID", TaxSelfEmploymentExpenseID, originalTaxSelfEmploymentExpenseID, Nothing, Nothing, False)
                changeLog.Compare("TaxReturnID", TaxReturnID, originalTaxReturnID, Nothing, Nothing, False)
                ' Ids are turned into readable names for the log. Each name lookup runs only when
                ' its id has a value, and SafeRows(0)? gives Nothing when the lookup finds no row,
                ' so a missing business name logs as Nothing instead of failing.
                changeLog.Compare("Self Employment Business", TaxSelfEmploymentID, originalTaxSelfEmploymentID, If(TaxSelfEmploymentID.HasValue, RENNONOR.DataLayer.TaxSelfEmployment.Get(TaxSelfEmploymentID, WebUID).Data.SafeRows(0)?.Field(Of String)(TaxSelfEmployment.Fields.BUSINESSNAME), Nothing), If(originalTaxSelfEmploymentID.HasValue, RENNONOR.DataLayer.TaxSelfEmployment.Get(originalTaxSelfEmploymentID, WebUID).Data.SafeRows(0)?.Field(Of String)(TaxSelfEmployment.Fields.BUSINESSNAME), Nothing), False)
                ' Same pattern as the business name, using ExpenseType lookups for the new and
                ' original type names.
                changeLog.Compare("Expense Type", ExpenseTypeID, originalExpenseTypeID, If(ExpenseTypeID.HasValue, RENNONOR.DataLayer.ExpenseType.Get(ExpenseTypeID, Nothing, False, WebUID).Data.SafeRows(0)?.Field(Of String)(ExpenseType.Fields.EXPENSETYPENAME), Nothing), If(originalExpenseTypeID.HasValue, RENNONOR.DataLayer.ExpenseType.Get(originalExpenseTypeID, Nothing, False, WebUID).Data.SafeRows(0)?.Field(Of String)(ExpenseType.Fields.EXPENSETYPENAME), Nothing), False)
                changeLog.Compare("Other Expense Type", OtherExpenseText, originalOtherExpenseText, Nothing, Nothing, False)
                ' Currency ids are logged by currency code, looked up for the new and original
                ' values separately.
                changeLog.Compare("Currency", CurrencyID, originalCurrencyID, If(CurrencyID.HasValue, RENNONOR.DataLayer.Currency.Get(CurrencyID, False, False, WebUID).Data.SafeRows(0)?.Field(Of String)(Currency.Fields.CURRENCYCODE), Nothing), If(originalCurrencyID.HasValue, RENNONOR.DataLayer.Currency.Get(originalCurrencyID, False, False, WebUID).Data.SafeRows(0)?.Field(Of String)(Currency.Fields.CURRENCYCODE), Nothing), False)
                changeLog.Compare("Expense Amount", ExpenseAmt, originalExpenseAmt, Nothing, Nothing, False)
                
            End If

            Dim conn As New Connection

            ' Captured before the connection opens and passed to each Finalise in this block,
            ' while the earlier returns pass Nothing here.
            Dim sqlStartDate As Long = DateTime.Now.Ticks

            Try

                ' A failed open becomes an exception, so it reaches the generic Catch below and is
                ' recorded in procResult.
                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(conn.ConnectionError)
                End If

                ' The timeout is looked up per procedure rather than fixed, and CommandText comes
                ' from procResult so the two cannot disagree.
                Dim cmd As New Microsoft.Data.SqlClient.SqlCommand With {.Connection = conn.Conn, .CommandType = System.Data.CommandType.StoredProcedure, .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveTaxSelfEmploymentExpense_NonUS), .CommandText = procResult.ProcName}

                cmd.Parameters.AddRange(paramList.ToArray())

                'Note - since we don't know the exact row we are updating (there is no matching
                'primary key column in the _Param table) we can't use the RowsAffected property
                cmd.ExecuteNonQuery()

                ' A null output id means the procedure reported no saved row; throwing sends this
                ' case into the generic Catch as a failure.
                If cmd.Parameters("@TaxSelfEmploymentExpenseID").Value Is DBNull.Value Then

                    Throw New Exception("No value was returned for TaxSelfEmploymentExpenseID")

                End If

                ' The boxed Integer from the output parameter unboxes straight to Integer?; this
                ' is the id later used to re-read the row for the log.
                procResult.ReturnValue = DirectCast(cmd.Parameters("@TaxSelfEmploymentExpenseID").Value, Integer?)

                ' Only when not RENNONOR.IsWeb is an expiry entry saved, keyed by this procedure.
                If Not RENNONOR.IsWeb Then
                    RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_SaveTaxSelfEmploymentExpense_NonUS)
                End If

                procResult.Finalise(compositeUsername, sqlStartDate, Nothing, Nothing, Nothing, False)

            Catch sqlEx As Microsoft.Data.SqlClient.SqlException

                ' Database errors go to Finalise in a separate argument from other exceptions, so
                ' callers can tell the two kinds apart.
                procResult.Finalise(compositeUsername, sqlStartDate, Nothing, Nothing, sqlEx, False)

            Catch ex As Exception

                procResult.Finalise(compositeUsername, sqlStartDate, Nothing, ex, Nothing, False)

            Finally

                ' Expire any cache items which may be affected
                CacheExpiry.ExpireSaveRelatedCache()

                ' The log is written only after a successful save that actually changed something,
                ' and only for users or defaults with change logging on.
                If hasChangeLog AndAlso procResult.Success AndAlso changeLog.HasChanges Then

                    ' ExpireSaveRelatedCache has already emptied the TaxSelfEmploymentExpense
                    ' cache list by the time this read runs, and ReturnValue is the id the
                    ' procedure returned.
                    Dim updatedResults As CacheItem = RENNONOR.DataLayer.TaxSelfEmploymentExpense.Get(procResult.ReturnValue, WebUID)

                    ' The tax return id comes from the saved row, not from the TaxReturnID
                    ' argument, so the log names the return the row actually belongs to.
                    topDataTaxReturnID = updatedResults.Data.SafeRows(0)?.Field(Of Integer?)(TaxSelfEmploymentExpense.Fields.TAXRETURNID)
                    If topDataTaxReturnID.HasValue Then
                        topDataTaxReturnFullName = RENNONOR.DataLayer.TaxReturn_Simple.Get(topDataTaxReturnID, WebUID).Data.SafeRows(0)?.Field(Of String)(TaxReturn_Simple.Fields.TAXRETURNFULLNAME)
                    End If

                   ' The second argument depends only on isUpdate; the entry records the change
                   ' text, the saved row's id and full name, and its tax return.
                   RENNONOR.DataLayer.ChangeLog.Save(Nothing, If(isUpdate, 2, 1), changeLog.ChangeText, procResult.ReturnValue, updatedResults.Data.SafeRows(0)?.Field(Of String)(TaxSelfEmploymentExpense.Fields.TAXSELFEMPLOYMENTEXPENSEFULLNAME), topDataTaxReturnID, topDataTaxReturnFullName, Constants.Enums.DBChangeLogKey.TaxSelfEmploymentExpense_NonUS, WebUID, Nothing, Nothing)
                End If

                If conn IsNot Nothing Then
                    conn.CloseConn()
                End If

                conn.Dispose()

            End Try

            Return procResult
        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function
    
End Class
    
''' <summary>
''' Holds the list of caches whose contents may depend on non-US self-employment expense data.
''' </summary>
Public Class CacheExpiry
    
    ''' <summary>
    ''' Called from the Finally block of Save, so it runs after every attempt, including failed
    ''' ones. It clears each listed CacheItemList in full, not only the entries for the saved row,
    ''' so later reads must rebuild those lists.
    ''' </summary>
    Public Shared Sub ExpireSaveRelatedCache()

        'This code automatically generated - add any custom code below as required
            
        RENNONOR.DataLayer.TaxProperty_CodeGen.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxReturn_NonUSSelfEmploymentExpense.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxReturn_NonUSSelfEmploymentVehicle.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxReturn_QuestionScreen.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxReturn_QuestionScreenCount.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxReturn_QuestionSet.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxReturn_USSelfEmploymentExpense.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxReturn_USSelfEmploymentVehicle.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxReturn_ValidQuestionSet.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxReturn_WinScreenList.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxSelfEmployment.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxSelfEmployment_CodeGen.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxSelfEmployment_NonUSList.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxSelfEmployment_NonUSSimpleList.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxSelfEmployment_USList.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxSelfEmployment_USSimpleList.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxSelfEmploymentExpense.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxSelfEmploymentExpense_NonUSList.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxSelfEmploymentExpense_NonUSSimpleList.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxSelfEmploymentExpense_OtherCodeGen.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxSelfEmploymentExpense_USList.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxSelfEmploymentExpense_USSimpleList.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxSelfEmploymentVehicle.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxSelfEmploymentVehicle_CodeGen.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxSelfEmploymentVehicle_NonUSList.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxSelfEmploymentVehicle_NonUSSimpleList.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxSelfEmploymentVehicle_USList.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxSelfEmploymentVehicle_USSimpleList.CacheItemList.Clear()
        RENNONOR.DataLayer.TopData_TaxReturn.CacheItemList.Clear()
            
    End Sub
    
End Class
End Namespace
