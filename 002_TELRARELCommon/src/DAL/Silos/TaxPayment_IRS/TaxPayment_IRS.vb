' Saves an IRS tax payment through a stored procedure and records what changed in a change log.
' API.Save builds the SQL parameters first. When a web user id is given, it runs the user, role
' and row security checks. On an update with change logging on, it reads the stored row so old and
' new values can be compared. It then runs the procedure and reads the payment id back. After
' every attempt to run the procedure, CacheExpiry.ExpireSaveRelatedCache empties the tax payment,
' tax return and related lookup caches. Shared flags, hourglass callbacks and the data layer all
' come from RENNONOR.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxPayment_IRS
    Public Class API
        ''' <summary>
        ''' Connection details passed in at construction; Save uses them to open its own connection
        ''' each time it runs.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials

        ''' <summary>
        ''' In-memory cache entries for this silo, keyed by CacheItemID and searched by the default
        ''' CacheExists property.
        ''' </summary>
        Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)

        Friend Property CacheName As String = "TaxPayment_IRS"

        Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                ' True only when exactly one entry has the id, so a missing id or a duplicated id
                ' both give False; for example, two entries with id 5 give Count 2 and therefore
                ' False.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(ByVal appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Returns a ProcResult that carries the outcome, any error and the saved id in
        ''' ReturnValue. A null TaxPaymentID means insert and a value means update. ClientID is used
        ''' only for the row security lookup and is not sent to the procedure.
        ''' </summary>
        Public Function Save(ByVal TaxPaymentID As Integer?, ByVal TaxReturnID As Integer?, ByVal TSJTypeID As Integer?, ByVal PaymentBasisTypeID As Integer?, ByVal TaxDate As Date?, ByVal TaxAmt As Decimal?, Optional ByVal WebUID As Integer? = Nothing, Optional ClientID As Integer? = Nothing) As ProcResult
            'get the SQL parameters for the proc
            Dim parameters As New List(Of SqlParameter)
            Dim userLoginName As String = Nothing
            ' Insert or update is decided solely by whether an id was supplied, and the same flag
            ' later picks the change log action code.
            Dim isUpdate As Boolean = TaxPaymentID.HasValue
            ' Starts from the global change log setting; a web user's own HASCHANGELOG value
            ' replaces it further down.
            Dim hasChangeLog As Boolean = RENNONOR.HasChangeLog
            ' Stamped before any check, so even a save rejected by security updates the activity
            ' time.
            RENNONOR.LastActivityDateTime = Date.Now
            Try

                ' InputOutput so the procedure can hand back the id it assigned on insert; it is
                ' read back after ExecuteNonQuery.
                parameters.Add(Helpers.ParameterHelper.CreateParameter("TaxPaymentID", SqlDbType.Int, ParameterDirection.InputOutput, TaxPaymentID))
                parameters.Add(Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID))
                parameters.Add(Helpers.ParameterHelper.CreateParameter("TSJTypeID", SqlDbType.Int, ParameterDirection.Input, TSJTypeID))
                parameters.Add(Helpers.ParameterHelper.CreateParameter("PaymentBasisTypeID", SqlDbType.Int, ParameterDirection.Input, PaymentBasisTypeID))
                parameters.Add(Helpers.ParameterHelper.CreateParameter("TaxDate", SqlDbType.Date, ParameterDirection.Input, TaxDate))
                parameters.Add(Helpers.ParameterHelper.CreateParameter("TaxAmt", SqlDbType.Decimal, ParameterDirection.Input, TaxAmt))
                parameters.Add(Helpers.ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))


                Dim result As New ProcResult With {.ProcName = "usp_SaveTaxPayment_IRS",
             .RootName = "TaxPayment_IRS",
             .Parameters = parameters,
             .ProcType = Constants.Enums.ProcType.SAVE}

                'check row security.
                If RENNONOR.IsRowSecurity Then
                    'where possible check for insert permission
                    If WebUID Is Nothing Then
                        ' With row security enabled and no web user, the result is finalised here
                        ' and returned before any database work.
                        result.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                        Return result
                    End If
                End If

                'do role security check
                'start get the current user if web user
                If WebUID IsNot Nothing Then
                    'get the current user
                    Dim currentUser As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                    ' Each security step below finalises a failure with the user name known so far
                    ' and returns, so later steps run only when earlier ones succeed.
                    If currentUser.Success = False Then
                        result.Finalise(userLoginName, Nothing, currentUser.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return result
                    End If
                    ' Row 0 is read directly, so a successful user lookup is expected to return at
                    ' least one row.
                    userLoginName = currentUser.Data.Rows(0).Field(Of String)(DAL.Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                    hasChangeLog = currentUser.Data.Rows(0).Field(Of Boolean)(DAL.Silos.DBUser_DALSecurity.Fields.HASCHANGELOG)
                    'retrieve the role security based on the user role and buid
                    currentUser = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, currentUser.Data.Rows(0).Field(Of Integer)(DAL.Silos.DBUser_DALSecurity.Fields.USERROLEID))
                    If currentUser.Success = False Then
                        result.Finalise(userLoginName, Nothing, currentUser.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return result
                    End If
                    If GeneralHelpers.IsEmpty(currentUser.Data) Then
                        result.Finalise(userLoginName, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
                        Return result
                    End If
                    'get the row security
                    currentUser = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
                    If currentUser.Success = False Then
                        result.Finalise(userLoginName, Nothing, currentUser.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return result
                    End If
                    If GeneralHelpers.IsEmpty(currentUser.Data) Then
                        result.Finalise(userLoginName, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
                        Return result
                    End If
                End If

                ' Shown only once the security checks pass, while HideDALHourGlass in the outer
                ' Finally runs for the early returns as well.
                RENNONOR.ShowDALHourGlass?.Invoke()
                'changelog
                Dim changeLog As New Helpers.ChangeLogHelper(isUpdate, False, False)
                ' Old values of the row, left as Nothing on insert or when the stored row is not
                ' found.
                Dim currentTaxPayment As CacheItem = Nothing
                Dim savedTaxReturnID As Integer? = Nothing
                Dim currentTaxReturnFullname As String = Nothing
                Dim currentTaxPaymentID As Integer? = Nothing
                Dim currentTaxReturnID As Integer? = Nothing
                Dim currentTSJTypeID As Integer? = Nothing
                Dim currentPaymentBasisTypeID As Integer? = Nothing
                Dim currentTaxDate As Date? = Nothing
                Dim currentTaxAmt As Decimal? = Nothing
                If hasChangeLog Then
                    If isUpdate Then
                        ' The existing row is read before the procedure runs so the comparison
                        ' sees the values as they were.
                        currentTaxPayment = RENNONOR.DataLayer.TaxPayment.Get(TaxPaymentID, WebUID)
                        If currentTaxPayment.Success = False Then
                            ' A failed read of the current row stops the save before the procedure
                            ' is executed.
                            result.Finalise(Nothing, Nothing,
                                currentTaxPayment.ExtendedErrorMessage, Nothing, Nothing, False)
                            Return result
                        End If
                        ' When the id matches no row, every current value stays Nothing.
                        If GeneralHelpers.IsNotEmpty(currentTaxPayment.Data) Then
                            currentTaxPaymentID = currentTaxPayment.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxPayment.Fields.TAXPAYMENTID)
                            currentTaxReturnID = currentTaxPayment.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxPayment.Fields.TAXRETURNID)
                            currentTSJTypeID = currentTaxPayment.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxPayment.Fields.TSJTYPEID)
                            currentPaymentBasisTypeID = currentTaxPayment.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxPayment.Fields.PAYMENTBASISTYPEID)
                            currentTaxDate = currentTaxPayment.Data.Rows(0).Field(Of Date?)(DAL.Silos.TaxPayment.Fields.TAXDATE)
                            currentTaxAmt = currentTaxPayment.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.TaxPayment.Fields.TAXAMT)
                        End If
                    End If
                    ' On insert every current value is Nothing, so each field is compared against
                    ' an empty old value.
                    changeLog.Compare("TaxPaymentID", TaxPaymentID, currentTaxPaymentID, Nothing, Nothing, False)
                    changeLog.Compare("TaxReturnID", TaxReturnID, currentTaxReturnID, Nothing, Nothing, False)
                    ' Display names for the new and old TSJType ids are looked up separately;
                    ' SafeRows with ?. yields Nothing when a lookup returns no row, and no lookup
                    ' runs when the id itself is Nothing.
                    changeLog.Compare("Gift Relates To", TSJTypeID, currentTSJTypeID, If(TSJTypeID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.TSJType.Get(TSJTypeID, False, WebUID).Data, 0)?.Field(Of String)(DAL.Silos.TSJType.Fields.TSJTYPENAME), Nothing), If(currentTSJTypeID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.TSJType.Get(currentTSJTypeID, False, WebUID).Data, 0)?.Field(Of String)(DAL.Silos.TSJType.Fields.TSJTYPENAME), Nothing), False)
                    ' The same pattern applies to payment basis, looked up through
                    ' PaymentBasisType by the new and old ids.
                    changeLog.Compare("Payment Basis", PaymentBasisTypeID, currentPaymentBasisTypeID, If(PaymentBasisTypeID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.PaymentBasisType.Get(PaymentBasisTypeID, Nothing, WebUID).Data, 0)?.Field(Of String)(DAL.Silos.PaymentBasisType.Fields.PAYMENTBASISTYPENAME), Nothing), If(currentPaymentBasisTypeID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.PaymentBasisType.Get(currentPaymentBasisTypeID, Nothing, WebUID).Data, 0)?.Field(Of String)(DAL.Silos.PaymentBasisType.Fields.PAYMENTBASISTYPENAME), Nothing), False)
                    ' Only the tax date comparison passes True as its last argument.
                    changeLog.Compare("Tax Date", TaxDate, currentTaxDate, Nothing, Nothing, True)
                    changeLog.Compare("Tax Amt", TaxAmt, currentTaxAmt, Nothing, Nothing, False)
                End If
                Dim connection As New Connection
                ' Captured just before opening the connection; Finalise receives it on every path
                ' from here, including the exception paths.
                Dim startTicks As Long = Date.Now.Ticks
                Try
                    'open a connection to the db
                    If Not connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        ' A failed open becomes an exception and is handled by the general Catch
                        ' below, so the caller gets a finalised result.
                        Throw New Exception(connection.ConnectionError)
                    End If

                    ' The timeout is looked up per procedure from the data layer rather than using
                    ' the command default.
                    Dim command As New SqlCommand With {.Connection = connection.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveTaxPayment_IRS), .CommandText = result.ProcName}
                    command.Parameters.AddRange(parameters.ToArray)

                    command.ExecuteNonQuery()

                    ' Checked before the cast, so a procedure that returns no id ends as a failed
                    ' result.
                    If command.Parameters("@TaxPaymentID").Value Is DBNull.Value Then
                        Throw New Exception("No value was returned for TaxPaymentID")
                    End If
                    result.ReturnValue = DirectCast(command.Parameters("@TaxPaymentID").Value, Integer?)
                    ' Outside the web host, the save is recorded in DBWebCacheExpiry under this
                    ' procedure's key.
                    If RENNONOR.IsWeb = False Then
                        RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_SaveTaxPayment_IRS)
                    End If
                    result.Finalise(userLoginName, startTicks, Nothing, Nothing, Nothing, False)
                Catch sqlExc As SqlException
                    ' SQL errors go into a different Finalise argument than other exceptions.
                    result.Finalise(userLoginName, startTicks, Nothing, Nothing, sqlExc, False)
                Catch exc As Exception
                    result.Finalise(userLoginName, startTicks, Nothing, exc, Nothing, False)
                Finally
                    ' Runs in Finally, so the related caches are emptied even when the save
                    ' failed.
                    CacheExpiry.ExpireSaveRelatedCache()
                    If hasChangeLog Then
                        If result.Success Then
                            If changeLog.HasChanges Then
                                ' The saved row is read back by ReturnValue to get its full name
                                ' and tax return id, which the change log entry stores.
                                Dim currentRecord As CacheItem = RENNONOR.DataLayer.TaxPayment.Get(result.ReturnValue, WebUID)
                                savedTaxReturnID = GeneralHelpers.SafeRows(currentRecord.Data, 0)?.Field(Of Integer?)(DAL.Silos.TaxPayment.Fields.TAXRETURNID)
                                If savedTaxReturnID.HasValue Then
                                    currentTaxReturnFullname = GeneralHelpers.SafeRows(RENNONOR.DataLayer.TaxReturn_Simple.Get(savedTaxReturnID, WebUID).Data, 0)?.Field(Of String)(DAL.Silos.TaxReturn_Simple.Fields.TAXRETURNFULLNAME)
                                End If
                                ' The action code is 2 for an update and 1 for an insert, chosen
                                ' from isUpdate.
                                RENNONOR.DataLayer.ChangeLog.Save(Nothing, If(isUpdate, 2, 1), changeLog.ChangeText, result.ReturnValue, GeneralHelpers.SafeRows(currentRecord.Data, 0)?.Field(Of String)(DAL.Silos.TaxPayment.Fields.TAXPAYMENTFULLNAME), savedTaxReturnID, currentTaxReturnFullname, Constants.Enums.DBChangeLogKey.TaxPayment_IRS, WebUID, Nothing, Nothing)
                            End If
                        End If
                    End If
                    ' Closed and then disposed on every path out of the inner Try.
                    If connection IsNot Nothing Then connection.CloseConn()
                    connection.Dispose()
                End Try

                ' The ProcResult has been finalised by the time it is returned here; on success
                ' ReturnValue holds the saved id.
                Return result
            Finally
                ' Outer Finally, so the hourglass is hidden on every return, including the early
                ' security exits.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

    End Class

    Public Class CacheExpiry

        ''' <summary>
        ''' Empties the CacheItemList of every lookup named below, covering tax payments, tax
        ''' returns and TSJType usage, so the next read of each goes back to the database.
        ''' </summary>
        Public Shared Sub ExpireSaveRelatedCache()
            RENNONOR.DataLayer.TaxPayment.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxPayment_IRSList.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxPayment_IRSSimpleList.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxPayment_NonUSList.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxPayment_NonUSSimpleList.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxPayment_USEstimateCodeGen.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxPayment_USExtensionCodeGen.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxPayment_USStateList.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxPayment_USStatePriorYearBalanceCodeGen.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxPayment_USStateRefundCodeGen.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxPayment_USStateSimpleList.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_DataSubmissionReport.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_DataSubmissionReportRequired.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_FrontloadChecklistReport.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_IRSConsent1.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_IRSConsent2.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_NonUSTaxPaid.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_QuestionScreen.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_QuestionScreenCount.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_QuestionSet.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_ReadyToSendToCCH.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_TermsConsent.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_USTaxPaid.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_ValidQuestionSet.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_WinScreenList.CacheItemList.Clear()
            RENNONOR.DataLayer.TopData_TaxReturn.CacheItemList.Clear()
            RENNONOR.DataLayer.TSJType_Usage.CacheItemList.Clear()
        End Sub

    End Class

End Namespace
