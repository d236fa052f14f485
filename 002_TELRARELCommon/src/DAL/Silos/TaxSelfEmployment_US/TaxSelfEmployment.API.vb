' Saves one self-employment record for a tax return through a stored procedure. Before writing, it
' checks the user, the role and the row, and afterwards it records a field-by-field change log.
' Save runs in fixed stages: permission checks that return early with a finalised failure result;
' a read of the stored row to capture old values; the procedure call over a connection opened from
' the credentials given to the constructor; and a Finally stage that expires related cache and
' writes the change log. Failures in the checks, the pre-save read and the procedure call come
' back in the ProcResult instead of being thrown.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Constants
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxSelfEmployment_US
''' <summary>
''' Holds the database credentials for its own connection and a cache collection that can be queried
''' by id.
''' </summary>
Public Class API
#Region " Family and Cache "
    ''' <summary>
    ''' Set once in the constructor and read only when Save opens its SQL connection.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' A thread-safe collection of cached items. The default property below only reads it.
    ''' </summary>
    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "TaxSelfEmployment_US"
    ''' <summary>
    ''' Default indexed property, so callers can write api(id) to ask whether a cached item with
    ''' that id exists.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' Returns True only when exactly one item matches. No match gives False, and so do two
            ' or more items with the same id. Enumerating a BlockingCollection this way does not
            ' remove items.
            Return (From elem In CacheItemList Where elem.CacheItemID = id).Count = 1
        End Get
    End Property

    ''' <summary>
    ''' The credentials are kept as given and used later for every Save connection.
    ''' </summary>
    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub
#End Region
#Region " Save "
    ''' <summary>
    ''' Saves TaxSelfEmployment_US.
    ''' </summary>
    ''' <param name="TaxSelfEmploymentID">Unique Indentifier for this row.</param>
    ''' <param name="TaxReturnID">Tax Return.</param>
    ''' <param name="TSJTypeID">Tax Situation Type.</param>
    ''' <param name="BusinessName">Business Name.</param>
    ''' <param name="BusinessActivityAreaID">Business Activity Area.</param>
    ''' <param name="BusinessActivityID">Business Activity.</param>
    ''' <param name="OtherBusinessActivityName">Other Business Activity Name.</param>
    ''' <param name="AddressID">Business Address.</param>
    ''' <param name="Income">Income.</param>
    ''' <param name="ExpenseYNAnswerID">Expense? Yes or No.</param>
    ''' <param name="StartDate">Date Registered.</param>
    ''' <param name="UsedHomeYNAnswerID">Used Home For Business?.</param>
    ''' <param name="BusinessSqFt">Sq Ft of Business.</param>
    ''' <param name="HomeSqFt">Sq Ft of Home.</param>
    ''' <param name="Notes">Notes.</param>
    ''' <param name="WebUID">Logged in user ID.</param>
    Public Function Save(TaxSelfEmploymentID As Integer?, TaxReturnID As Integer?, TSJTypeID As Integer?, BusinessName As String, BusinessActivityAreaID As Integer?, BusinessActivityID As Integer?, OtherBusinessActivityName As String, AddressID As Integer?, Income As Decimal?, ExpenseYNAnswerID As Integer?, StartDate As Date?, UsedHomeYNAnswerID As Integer?, BusinessSqFt As Integer?, HomeSqFt As Integer?, Notes As String, Optional WebUID As Integer? = Nothing, Optional ClientID As Integer? = Nothing) As ProcResult
        ' The parameter list is built once and shared by the ProcResult and by the SqlCommand, so
        ' the output value written back by the procedure can be read from either.
        Dim procParams As New List(Of SqlParameter)
        ' Stays Nothing until the user lookup succeeds. Early failures are therefore finalised
        ' without a user name.
        Dim userName As String = Nothing
        ' A TaxSelfEmploymentID with a value means update, and Nothing means insert. The same flag
        ' later selects the UPDATE or INSERT change type.
        Dim saveIsUpdate As Boolean = TaxSelfEmploymentID.HasValue
        ' Starts from the global setting. When a WebUID is given, it is replaced by that user's
        ' own change-log flag.
        Dim hasChangeLog As Boolean = RENNONOR.HasChangeLog
        ' Stamped on entry, before any permission check, so a refused save still counts as
        ' activity.
        RENNONOR.LastActivityDateTime = Date.Now
        Try

            ' InputOutput, so on an insert the Nothing value goes in and the procedure writes the
            ' new id back into this parameter.
            procParams.Add(ParameterHelper.CreateParameter("TaxSelfEmploymentID", SqlDbType.Int, ParameterDirection.InputOutput, TaxSelfEmploymentID))
            procParams.Add(ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID))
            procParams.Add(ParameterHelper.CreateParameter("TSJTypeID", SqlDbType.Int, ParameterDirection.Input, TSJTypeID))
            procParams.Add(ParameterHelper.CreateParameter("BusinessName", SqlDbType.VarChar, ParameterDirection.Input, BusinessName))
            procParams.Add(ParameterHelper.CreateParameter("BusinessActivityAreaID", SqlDbType.Int, ParameterDirection.Input, BusinessActivityAreaID))
            procParams.Add(ParameterHelper.CreateParameter("BusinessActivityID", SqlDbType.Int, ParameterDirection.Input, BusinessActivityID))
            procParams.Add(ParameterHelper.CreateParameter("OtherBusinessActivityName", SqlDbType.VarChar, ParameterDirection.Input, OtherBusinessActivityName))
            procParams.Add(ParameterHelper.CreateParameter("AddressID", SqlDbType.Int, ParameterDirection.Input, AddressID))
            ' Income is passed as Decimal. Its precision and scale are whatever ParameterHelper
            ' assigns.
            procParams.Add(ParameterHelper.CreateParameter("Income", SqlDbType.Decimal, ParameterDirection.Input, Income))
            procParams.Add(ParameterHelper.CreateParameter("ExpenseYNAnswerID", SqlDbType.Int, ParameterDirection.Input, ExpenseYNAnswerID))
            procParams.Add(ParameterHelper.CreateParameter("StartDate", SqlDbType.Date, ParameterDirection.Input, StartDate))
            procParams.Add(ParameterHelper.CreateParameter("UsedHomeYNAnswerID", SqlDbType.Int, ParameterDirection.Input, UsedHomeYNAnswerID))
            procParams.Add(ParameterHelper.CreateParameter("BusinessSqFt", SqlDbType.Int, ParameterDirection.Input, BusinessSqFt))
            procParams.Add(ParameterHelper.CreateParameter("HomeSqFt", SqlDbType.Int, ParameterDirection.Input, HomeSqFt))
            procParams.Add(ParameterHelper.CreateParameter("Notes", SqlDbType.VarChar, ParameterDirection.Input, Notes))
            ' WebUID is passed to the procedure even when Nothing, which happens when row security
            ' is off and no user is given.
            procParams.Add(ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

            ' ProcName becomes the command text below, so this name and the SqlCommand always
            ' target the same procedure.
            Dim procResult As New ProcResult With {.ProcName = "usp_SaveTaxSelfEmployment_US", .RootName = "TaxSelfEmployment_US", .Parameters = procParams, .ProcType = Enums.ProcType.SAVE}
            '-------------------------------------------------------------------------------------------------------------------------
            If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                ' With row security on, a save without a user is refused before any database work.
                ' The result is finalised with no error text and a trailing True flag.
                procResult.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return procResult
            End If
            '-------------------------------------------------------------------------------------------------------------------------
            If WebUID.HasValue Then
                ' Results of the three permission lookups. Each must succeed and be non-empty
                ' before the save goes ahead.
                Dim res As CacheItem
                Dim fullAccessResult As CacheItem
                Dim row As CacheItem
                '-------------------------------------------------------------------------------------------------------------------------
                res = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                If Not res.Success Then
                    ' A failed user lookup passes its extended error message into the result and
                    ' stops the save.
                    procResult.Finalise(userName, Nothing, res.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return procResult
                End If
                '-----------------------------------------------------------------------------------------------------------------------
                userName = res.Data.Rows(0).Field(Of String)(Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                ' From here on, whether the change log is written follows the user's own flag
                ' rather than the global one.
                hasChangeLog = res.Data.Rows(0).Field(Of Boolean)(Silos.DBUser_DALSecurity.Fields.HASCHANGELOG)
                '-----------------------------------------------------------------------------------------------------------------------
                fullAccessResult = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, res.Data.Rows(0).Field(Of Integer)(Silos.DBUser_DALSecurity.Fields.USERROLEID))
                If Not fullAccessResult.Success Then
                    procResult.Finalise(userName, Nothing, fullAccessResult.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return procResult
                End If
                '-----------------------------------------------------------------------------------------------------------------------
                If GeneralHelpers.IsEmpty(fullAccessResult.Data) Then
                    procResult.Finalise(userName, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
                    Return procResult
                End If
                '-----------------------------------------------------------------------------------------------------------------------
                row = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
                If Not row.Success Then
                    procResult.Finalise(userName, Nothing, row.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return procResult
                End If
                ' As with the role check, an empty result means no permission. Refusals return
                ' before the hourglass is shown and before any write.
                If GeneralHelpers.IsEmpty(row.Data) Then
                    procResult.Finalise(userName, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
                    Return procResult
                End If

                '--------------------------------------------------------------------------------------------------------------------------
            End If
            '-------------------------------------------------------------------------------------------------------------------------

            RENNONOR.ShowDALHourGlass?.Invoke()
            ' Collects the differences found by the Compare calls. Its HasChanges and ChangeText
            ' decide and fill the change-log entry after the save.
            Dim lg = New ChangeLogHelper(saveIsUpdate, False, False)
            '--------------------------------------------------------------------------------------------------
            '-Pre Save Change Log - Used in updates and deletes
            '--------------------------------------------------------------------------------------------------
            Dim taxSelfEmployment As CacheItem = Nothing
            ' Filled only after a successful save, from the row as stored, so the change log names
            ' the tax return the record actually belongs to.
            Dim logTaxReturnID As Integer? = Nothing
            Dim logTaxReturnName As String = Nothing
            ' The curr values hold the record as it was before this save. They stay Nothing on an
            ' insert, so each new value is compared against an empty one.
            Dim currTaxSelfEmploymentID As Integer? = Nothing
            Dim currTaxReturnID As Integer? = Nothing
            Dim currTSJTypeID As Integer? = Nothing
            Dim currBusinessName As String = Nothing
            Dim currBusinessActivityAreaID As Integer? = Nothing
            Dim currBusinessActivityID As Integer? = Nothing
            Dim currOtherBusinessActivityName As String = Nothing
            Dim currAddressID As Integer? = Nothing
            Dim currIncome As Decimal? = Nothing
            Dim currExpenseYNAnswerID As Integer? = Nothing
            Dim currStartDate As Date? = Nothing
            Dim currUsedHomeYNAnswerID As Integer? = Nothing
            Dim currBusinessSqFt As Integer? = Nothing
            Dim currHomeSqFt As Integer? = Nothing
            Dim currNotes As String = Nothing

            ' Without a change log, the original row is never read and no lookups run. The save
            ' then goes straight to the database.
            If hasChangeLog Then
                '----------------------------------------------------------------------------------------------------------
                If saveIsUpdate Then
                    '----------------------------------------------------------------------------------------------------------
                    'Get original record from database
                    taxSelfEmployment = RENNONOR.DataLayer.TaxSelfEmployment.Get(TaxSelfEmploymentID, WebUID)
                    '----------------------------------------------------------------------------------------------------------
                    If (Not taxSelfEmployment.Success) Then
                        ' If the original record cannot be read, the update is abandoned before
                        ' the write, so the change log never misses a change.
                        procResult.Finalise(Nothing, Nothing, taxSelfEmployment.ExtendedErrorMessage, Nothing, Nothing, False)
                        ' This return also passes through the outer Finally, which hides the
                        ' hourglass.
                        Return procResult
                    End If
                    '----------------------------------------------------------------------------------------------------------
                    'Load current values
                    If GeneralHelpers.IsNotEmpty(taxSelfEmployment.Data) Then
                        ' Each value is read as a nullable Field so that database NULLs become
                        ' Nothing instead of throwing.
                        currTaxSelfEmploymentID = taxSelfEmployment.Data.Rows(0).Field(Of Integer?)(Silos.TaxSelfEmployment.Fields.TAXSELFEMPLOYMENTID)
                        currTaxReturnID = taxSelfEmployment.Data.Rows(0).Field(Of Integer?)(Silos.TaxSelfEmployment.Fields.TAXRETURNID)
                        currTSJTypeID = taxSelfEmployment.Data.Rows(0).Field(Of Integer?)(Silos.TaxSelfEmployment.Fields.TSJTYPEID)
                        currBusinessName = taxSelfEmployment.Data.Rows(0).Field(Of String)(Silos.TaxSelfEmployment.Fields.BUSINESSNAME)
                        currBusinessActivityAreaID = taxSelfEmployment.Data.Rows(0).Field(Of Integer?)(Silos.TaxSelfEmployment.Fields.BUSINESSACTIVITYAREAID)
                        currBusinessActivityID = taxSelfEmployment.Data.Rows(0).Field(Of Integer?)(Silos.TaxSelfEmployment.Fields.BUSINESSACTIVITYID)
                        currOtherBusinessActivityName = taxSelfEmployment.Data.Rows(0).Field(Of String)(Silos.TaxSelfEmployment.Fields.OTHERBUSINESSACTIVITYNAME)
                        currAddressID = taxSelfEmployment.Data.Rows(0).Field(Of Integer?)(Silos.TaxSelfEmployment.Fields.ADDRESSID)
                        currIncome = taxSelfEmployment.Data.Rows(0).Field(Of Decimal?)(Silos.TaxSelfEmployment.Fields.INCOME)
                        currExpenseYNAnswerID = taxSelfEmployment.Data.Rows(0).Field(Of Integer?)(Silos.TaxSelfEmployment.Fields.EXPENSEYNANSWERID)
                        currStartDate = taxSelfEmployment.Data.Rows(0).Field(Of Date?)(Silos.TaxSelfEmployment.Fields.STARTDATE)
                        currUsedHomeYNAnswerID = taxSelfEmployment.Data.Rows(0).Field(Of Integer?)(Silos.TaxSelfEmployment.Fields.USEDHOMEYNANSWERID)
                        currBusinessSqFt = taxSelfEmployment.Data.Rows(0).Field(Of Integer?)(Silos.TaxSelfEmployment.Fields.BUSINESSSQFT)
                        currHomeSqFt = taxSelfEmployment.Data.Rows(0).Field(Of Integer?)(Silos.TaxSelfEmployment.Fields.HOMESQFT)
                        currNotes = taxSelfEmployment.Data.Rows(0).Field(Of String)(Silos.TaxSelfEmployment.Fields.NOTES)

                    End If
                End If
                ' Each Compare receives a display label, the new value and the old value in that
                ' order.
                lg.Compare(Of Integer?)("TaxSelfEmploymentID", TaxSelfEmploymentID, currTaxSelfEmploymentID)
                lg.Compare(Of Integer?)("TaxReturnID", TaxReturnID, currTaxReturnID)
                ' For id fields, the readable name is looked up on both sides, and only when that
                ' side has a value. SafeRows with index 0 and ?. yields Nothing when the lookup
                ' returns no row. For example, TSJTypeID 3 against a stored 5 looks up both type
                ' names.
                lg.Compare(Of Integer?)("Business Proprietor", TSJTypeID, currTSJTypeID, If(Not TSJTypeID.HasValue, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.TSJType.Get(TSJTypeID, False, WebUID).Data, 0)?.Field(Of String)(Silos.TSJType.Fields.TSJTYPENAME)), If(Not currTSJTypeID.HasValue, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.TSJType.Get(currTSJTypeID, False, WebUID).Data, 0)?.Field(Of String)(Silos.TSJType.Fields.TSJTYPENAME)))
                lg.Compare(Of String)("Business Name", BusinessName, currBusinessName)
                ' These lookups run on every save with the change log on, adding up to two queries
                ' per id field before the write.
                lg.Compare(Of Integer?)("Business Activity Area", BusinessActivityAreaID, currBusinessActivityAreaID, If(Not BusinessActivityAreaID.HasValue, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.BusinessActivityArea.Get(BusinessActivityAreaID, WebUID).Data, 0)?.Field(Of String)(Silos.BusinessActivityArea.Fields.BUSINESSACTIVITYAREANAME)), If(Not currBusinessActivityAreaID.HasValue, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.BusinessActivityArea.Get(currBusinessActivityAreaID, WebUID).Data, 0)?.Field(Of String)(Silos.BusinessActivityArea.Fields.BUSINESSACTIVITYAREANAME)))
                lg.Compare(Of Integer?)("Business Activity", BusinessActivityID, currBusinessActivityID, If(Not BusinessActivityID.HasValue, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.BusinessActivity.Get(BusinessActivityID, Nothing, WebUID).Data, 0)?.Field(Of String)(Silos.BusinessActivity.Fields.BUSINESSACTIVITYNAME)), If(Not currBusinessActivityID.HasValue, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.BusinessActivity.Get(currBusinessActivityID, Nothing, WebUID).Data, 0)?.Field(Of String)(Silos.BusinessActivity.Fields.BUSINESSACTIVITYNAME)))
                lg.Compare(Of String)("Other Business Activity Name", OtherBusinessActivityName, currOtherBusinessActivityName)
                ' Addresses are logged by their full address text, not by id.
                lg.Compare(Of Integer?)("Business Address", AddressID, currAddressID, If(Not AddressID.HasValue, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.Address.Get(AddressID, WebUID).Data, 0)?.Field(Of String)(Silos.Address.Fields.FULLADDRESS)), If(Not currAddressID.HasValue, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.Address.Get(currAddressID, WebUID).Data, 0)?.Field(Of String)(Silos.Address.Fields.FULLADDRESS)))
                lg.Compare(Of Decimal?)("Income", Income, currIncome)
                ' Both Yes/No fields resolve their answer names through the same YNAnswer lookup,
                ' with the same fixed arguments.
                lg.Compare(Of Integer?)("Associated Expenses?", ExpenseYNAnswerID, currExpenseYNAnswerID, If(Not ExpenseYNAnswerID.HasValue, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, ExpenseYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(Silos.YNAnswer.Fields.YNANSWERNAME)), If(Not currExpenseYNAnswerID.HasValue, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, currExpenseYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(Silos.YNAnswer.Fields.YNANSWERNAME)))
                ' The date comparison passes no display names and a trailing True, unlike the
                ' other nullable comparisons.
                lg.Compare(Of Date?)("Date Started or Incorporated", StartDate, currStartDate, Nothing, Nothing, True)
                lg.Compare(Of Integer?)("Used Home?", UsedHomeYNAnswerID, currUsedHomeYNAnswerID, If(Not UsedHomeYNAnswerID.HasValue, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, UsedHomeYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(Silos.YNAnswer.Fields.YNANSWERNAME)), If(Not currUsedHomeYNAnswerID.HasValue, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, currUsedHomeYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(Silos.YNAnswer.Fields.YNANSWERNAME)))
                lg.Compare(Of Integer?)("Business Sq Ft", BusinessSqFt, currBusinessSqFt)
                lg.Compare(Of Integer?)("Home Sq Ft", HomeSqFt, currHomeSqFt)
                lg.Compare(Of String)("Notes", Notes, currNotes)
            End If
            '------------------------------------------------------------------------------------------------------------------------------

            Dim sqlClientHelper As New Connection
            ' Taken just before connecting and passed to every Finalise call after the database
            ' work.
            Dim datalayerStartTicks As Long = Date.Now.Ticks
            '-------------------------------------------------------------------------------------------------------------------------
            Try
                '------------------------------------------------------------------------------------------------------------------------------
                'Sql client 
                '------------------------------------------------------------------------------------------------------------------------------
                If Not sqlClientHelper.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    ' Thrown into the general Catch below, so a connection failure ends as a
                    ' failed ProcResult instead of escaping Save.
                    Throw New Exception(sqlClientHelper.ConnectionError)
                End If
                ' The timeout is looked up per procedure, so this save can have its own limit.
                Dim tppCommand As New SqlCommand With {.Connection = sqlClientHelper.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_SaveTaxSelfEmployment_US), .CommandText = procResult.ProcName}
                tppCommand.Parameters.AddRange(procParams.ToArray)
                tppCommand.ExecuteNonQuery()
                '-----------------------------------------------------------------------------------------------------------------------------------------
                If tppCommand.Parameters("@TaxSelfEmploymentID").Value Is DBNull.Value Then Throw New Exception("No value was returned for TaxSelfEmploymentID")
                '-----------------------------------------------------------------------------------------------------------------------------------------
                procResult.ReturnValue = tppCommand.Parameters("@TaxSelfEmploymentID").Value
                '-----------------------------------------------------------------------------------------------------------------------------------------
                If Not RENNONOR.IsWeb Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(Enums.DBProcData.usp_SaveTaxSelfEmployment_US)

                '-----------------------------------------------------------------------------------------------------------------------------------------
                procResult.Finalise(userName, datalayerStartTicks, Nothing, Nothing, Nothing)
            Catch ex As SqlException
                ' SQL errors go in the last Finalise slot and other exceptions go in the one
                ' before it, keeping the two kinds apart in the result.
                procResult.Finalise(userName, datalayerStartTicks, Nothing, Nothing, ex)
            Catch ex As Exception
                procResult.Finalise(userName, datalayerStartTicks, Nothing, ex, Nothing)
            Finally
                ' Runs whether the write succeeded or failed, so related cache is expired even
                ' after an error.
                CacheExpiry.ExpireSaveRelatedCache()
                '--------------------------------------------------------------------------------------------------
                'Change Log.
                '--------------------------------------------------------------------------------------------------
                If hasChangeLog AndAlso procResult.Success AndAlso lg.HasChanges Then
                    '--------------------------------------------------------------------------------------------------------------------------------------------------------------
                    Dim taxSelfEmploymentCurrent = RENNONOR.DataLayer.TaxSelfEmployment.Get(procResult.ReturnValue, WebUID)
                    '--------------------------------------------------------------------------------------------------------------------------------------------------------------
                    logTaxReturnID = GeneralHelpers.SafeRows(taxSelfEmploymentCurrent.Data, 0)?.Field(Of Integer?)(Silos.TaxSelfEmployment.Fields.TAXRETURNID)
                    ' The tax return name is looked up only when the saved row has a tax return
                    ' id. Otherwise it stays Nothing.
                    If logTaxReturnID.HasValue Then logTaxReturnName = GeneralHelpers.SafeRows(RENNONOR.DataLayer.TaxReturn_Simple.Get(logTaxReturnID, WebUID).Data, 0)?.Field(Of String)(Silos.TaxReturn_Simple.Fields.TAXRETURNFULLNAME)

                    ' Example: Save(Nothing, ...) that returns id 42 logs an INSERT against record
                    ' 42, while Save(42, ...) logs an UPDATE.
                    RENNONOR.DataLayer.ChangeLog.Save(Nothing, If(saveIsUpdate, Enums.ChangeType.UPDATE, Enums.ChangeType.INSERT), lg.ChangeText, procResult.ReturnValue, GeneralHelpers.SafeRows(taxSelfEmploymentCurrent.Data, 0)?.Field(Of String)(Silos.TaxSelfEmployment.Fields.TAXSELFEMPLOYMENTFULLNAME), logTaxReturnID, logTaxReturnName, Enums.SilosWithChangeLog.TaxSelfEmployment_US, WebUID)
                End If

                ' The connection is closed here after both success and failure, once the change
                ' log has been written.
                If Not sqlClientHelper Is Nothing Then sqlClientHelper.CloseConn()
                sqlClientHelper.Dispose()
            End Try

            ' Returned after the inner Finally, so cache expiry and the change log are already
            ' done.
            Return procResult
        Finally
            ' Runs on every exit from Save, including the early permission returns that happen
            ' before the hourglass was shown.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function
#End Region

End Class
End Namespace
