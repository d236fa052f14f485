' Saves one received-alimony row through the stored procedure usp_SaveTaxAlimony_Received and
' reports the outcome in a ProcResult. Save builds the SQL parameters and, when a WebUID is given,
' runs a chain of user, role and row security checks. When change logging is on, it snapshots the
' existing row to diff against the new values. It then executes the procedure, reads back the row
' ID and expires related caches. On success it writes a change-log entry, and it shares global
' state on RENNONOR such as the hourglass callbacks and the activity timestamp.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.DAL.Constants
Imports TELRAREL.Common.Helpers
Namespace DAL.Silos.TaxAlimony_Received
    Public Class API
        Private ReadOnly _appDbCredentials As AppDBCredentials
        ''' <summary>
        ''' Thread-safe list of cached entries keyed by CacheItemID; CacheExists reads it.
        ''' </summary>
        Friend Property CacheItemList As New Collections.Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "TaxAlimony_Received"
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True only when exactly one entry matches, so zero matches or a duplicate id (two
                ' entries with id 5) both give False.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property
        Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub
        Public Function Save(TaxAlimonyID As Integer?, TaxReturnID As Integer?, TSJTypeID As Integer?, CurrencyID As Integer?,
                             AlimonyAmt As Decimal?, AgreementDate As Date?, Optional WebUID As Integer? = Nothing, Optional ClientID As Integer? = Nothing) As ProcResult
            'Setup
            Dim parameters = New List(Of Microsoft.Data.SqlClient.SqlParameter)()
            Dim currUserName As String = Nothing
            ' A supplied ID means update; Nothing means insert, and the procedure then hands back
            ' the new ID through the InputOutput parameter.
            Dim isEdit = TaxAlimonyID.HasValue
            ' Starts from the global setting; when a WebUID is given, the user's own flag replaces
            ' it.
            Dim hasChangeLog = RENNONOR.HasChangeLog
            RENNONOR.LastActivityDateTime = DateTime.Now
            Try 'Finally
                'Create parameters
                parameters.Add(ParameterHelper.CreateParameter("TaxAlimonyID", Data.SqlDbType.Int, Data.ParameterDirection.InputOutput, TaxAlimonyID))
                parameters.Add(ParameterHelper.CreateParameter("TaxReturnID", Data.SqlDbType.Int, Data.ParameterDirection.Input, TaxReturnID))
                parameters.Add(ParameterHelper.CreateParameter("TSJTypeID", Data.SqlDbType.Int, Data.ParameterDirection.Input, TSJTypeID))
                parameters.Add(ParameterHelper.CreateParameter("CurrencyID", Data.SqlDbType.Int, Data.ParameterDirection.Input, CurrencyID))
                parameters.Add(ParameterHelper.CreateParameter("AlimonyAmt", Data.SqlDbType.Decimal, Data.ParameterDirection.Input, AlimonyAmt))
                parameters.Add(ParameterHelper.CreateParameter("AgreementDate", Data.SqlDbType.Date, Data.ParameterDirection.Input, AgreementDate))
                ' ClientID is not sent to the procedure; it is used only by the row security check
                ' below.
                parameters.Add(ParameterHelper.CreateParameter("WebUID", Data.SqlDbType.Int, Data.ParameterDirection.Input, WebUID))
                Dim result = New ProcResult With {.ProcName = "usp_SaveTaxAlimony_Received", .RootName = "TaxAlimony_Received", .Parameters = parameters, .ProcType = Enums.ProcType.SAVE}
                ' With row security on, a save with no WebUID is finalised at once and never
                ' touches the database.
                If RENNONOR.IsRowSecurity AndAlso (Not WebUID.HasValue) Then
                    result.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                    Return result
                End If
                Dim changeLog As CacheItem
                If WebUID.HasValue Then
                    ' Each step of the security chain ends the save with a failed result on an
                    ' unsuccessful call or on empty data, carrying the user name once it is known.
                    Dim userRes = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                    If (Not userRes.Success) Then
                        result.Finalise(currUserName, Nothing, userRes.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return result
                    End If
                    currUserName = userRes.Data.Rows(0).Field(Of String)(Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                    ' The per-user change-log flag replaces the global one for the rest of this
                    ' save.
                    hasChangeLog = userRes.Data.Rows(0).Field(Of Boolean)(Silos.DBUser_DALSecurity.Fields.HASCHANGELOG)
                    ' The role check uses the USERROLEID from the same user row; an empty result
                    ' means the role lacks full access.
                    userRes = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, userRes.Data.Rows(0).Field(Of Integer)(Silos.DBUser_DALSecurity.Fields.USERROLEID))
                    If (Not userRes.Success) Then
                        result.Finalise(currUserName, Nothing, userRes.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return result
                    End If
                    If GeneralHelpers.IsEmpty(userRes.Data) Then
                        result.Finalise(currUserName, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
                        Return result
                    End If
                    userRes = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
                    If (Not userRes.Success) Then
                        result.Finalise(currUserName, Nothing, userRes.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return result
                    End If
                    If GeneralHelpers.IsEmpty(userRes.Data) Then
                        result.Finalise(currUserName, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
                        Return result
                    End If
                End If
                'Show waitcursor if appropriate
                RENNONOR.ShowDALHourGlass?.Invoke()
                'get current record data for changelog conparison
                Dim changeLogHelper = New ChangeLogHelper(isEdit, False, False)
                ' The prior values stay Nothing on insert, or when no existing row is found, so
                ' Compare sees every field as newly set.
                changeLog = Nothing
                Dim cTaxReturnID As Integer?
                Dim curOtherTaxReturnName As String = Nothing
                Dim cTaxAlimonyID As Integer? = Nothing
                Dim cTaxReturnID0 As Integer? = Nothing
                Dim cTSJTypeID As Integer? = Nothing
                Dim cCurrencyID As Integer? = Nothing
                Dim cAlimonyAmt As Decimal? = Nothing
                Dim cAgreementDate As Date? = Nothing
                If hasChangeLog Then
                    If isEdit Then
                        ' Loads the stored row before saving so the old values can be compared
                        ' with the incoming ones.
                        changeLog = RENNONOR.DataLayer.TaxAlimony.Get(TaxAlimonyID, WebUID)
                        If (Not changeLog.Success) Then
                            result.Finalise(Nothing, Nothing, changeLog.ExtendedErrorMessage, Nothing, Nothing, False)
                            Return result
                        End If
                        If GeneralHelpers.IsNotEmpty(changeLog.Data) Then
                            cTaxAlimonyID = changeLog.Data.Rows(0).Field(Of Integer?)(Silos.TaxAlimony.Fields.TAXALIMONYID)
                            cTaxReturnID0 = changeLog.Data.Rows(0).Field(Of Integer?)(Silos.TaxAlimony.Fields.TAXRETURNID)
                            cTSJTypeID = changeLog.Data.Rows(0).Field(Of Integer?)(Silos.TaxAlimony.Fields.TSJTYPEID)
                            cCurrencyID = changeLog.Data.Rows(0).Field(Of Integer?)(Silos.TaxAlimony.Fields.CURRENCYID)
                            cAlimonyAmt = changeLog.Data.Rows(0).Field(Of Decimal?)(Silos.TaxAlimony.Fields.ALIMONYAMT)
                            cAgreementDate = changeLog.Data.Rows(0).Field(Of Date?)(Silos.TaxAlimony.Fields.AGREEMENTDATE)
                        End If
                    End If
                    ' Each Compare records a difference between the new and old value; for lookups
                    ' the display text of both sides is also fetched.
                    changeLogHelper.Compare("TaxAlimonyID", TaxAlimonyID, cTaxAlimonyID, Nothing, Nothing, False)
                    changeLogHelper.Compare("TaxReturnID", TaxReturnID, cTaxReturnID0, Nothing, Nothing, False)
                    ' With TSJTypeID 3 replacing 4, both type names are looked up; SafeRows with
                    ' ?. yields Nothing if either lookup returns no row.
                    changeLogHelper.Compare("Paid By", TSJTypeID, cTSJTypeID, If(TSJTypeID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.TSJType.Get(TSJTypeID, False, WebUID).Data, 0)?.Field(Of String)(Silos.TSJType.Fields.TSJTYPENAME), Nothing), If(cTSJTypeID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.TSJType.Get(cTSJTypeID, False, WebUID).Data, 0)?.Field(Of String)(Silos.TSJType.Fields.TSJTYPENAME), Nothing), False)
                    changeLogHelper.Compare("Currency", CurrencyID, cCurrencyID, If(CurrencyID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.Currency.Get(CurrencyID, False, False, WebUID).Data, 0)?.Field(Of String)(Silos.Currency.Fields.CURRENCYCODE), Nothing), If(cCurrencyID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.Currency.Get(cCurrencyID, False, False, WebUID).Data, 0)?.Field(Of String)(Silos.Currency.Fields.CURRENCYCODE), Nothing), False)
                    changeLogHelper.Compare("Alimony Amt", AlimonyAmt, cAlimonyAmt, Nothing, Nothing, False)
                    changeLogHelper.Compare("Agreement Date", AgreementDate, cAgreementDate, Nothing, Nothing, True)
                End If
                Dim cn = New Connection
                ' Ticks are taken before opening the connection, so the timing passed to Finalise
                ' includes connecting.
                Dim startTicks = DateTime.Now.Ticks
                Try
                    ' A failed open is raised as an Exception, which the general Catch below turns
                    ' into a failed result.
                    If Not cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(cn.ConnectionError)
                    Dim cmd As New Microsoft.Data.SqlClient.SqlCommand() With {
                        .Connection = cn.Conn,
                        .CommandType = Data.CommandType.StoredProcedure,
                        .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_SaveTaxAlimony_Received),
                        .CommandText = result.ProcName
                        }
                    cmd.Parameters.AddRange(parameters.ToArray)
                    cmd.ExecuteNonQuery()
                    ' An insert with TaxAlimonyID Nothing that comes back as 42 sets ReturnValue
                    ' to 42; a DBNull throws and the save is reported as failed.
                    If Not cmd.Parameters("@TaxAlimonyID").Value Is System.DBNull.Value Then
                        result.ReturnValue = DirectCast(cmd.Parameters("@TaxAlimonyID").Value, Integer?)
                    Else
                        Throw New Exception("No value was returned for TaxAlimonyID")
                    End If
                    ' Outside the web context, the save is also recorded against this procedure in
                    ' DBWebCacheExpiry.
                    If Not RENNONOR.IsWeb Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(Enums.DBProcData.usp_SaveTaxAlimony_Received)
                    result.Finalise(currUserName, startTicks, Nothing, Nothing, Nothing, False)
                Catch sex As Microsoft.Data.SqlClient.SqlException
                    result.Finalise(currUserName, startTicks, Nothing, Nothing, sex, False)
                Catch ex As Exception
                    result.Finalise(currUserName, startTicks, Nothing, ex, Nothing, False)
                Finally
                    ' Caches are expired in Finally, so they are cleared even when the save
                    ' failed.
                    CacheExpiry.ExpireSaveRelatedCache()
                    ' A change-log entry is written only after a successful save that changed
                    ' something; the saved row is re-read by ReturnValue to get its full name and
                    ' tax return.
                    If hasChangeLog AndAlso result.Success AndAlso changeLogHelper.HasChanges Then
                        Dim cc = RENNONOR.DataLayer.TaxAlimony.Get(result.ReturnValue, WebUID)
                        cTaxReturnID = GeneralHelpers.SafeRows(cc.Data, 0)?.Field(Of Integer?)(Silos.TaxAlimony.Fields.TAXRETURNID)
                        If cTaxReturnID.HasValue Then
                            curOtherTaxReturnName = GeneralHelpers.SafeRows(RENNONOR.DataLayer.TaxReturn_Simple.Get(cTaxReturnID, WebUID).Data, 0)?.Field(Of String)(Silos.TaxReturn_Simple.Fields.TAXRETURNFULLNAME)
                        End If
                        ' The action passed is 2 for an edit and 1 for an insert, chosen from
                        ' isEdit as computed before the save.
                        RENNONOR.DataLayer.ChangeLog.Save(Nothing, If(isEdit, 2, 1), changeLogHelper.ChangeText, result.ReturnValue, GeneralHelpers.SafeRows(cc.Data, 0)?.Field(Of String)(Silos.TaxAlimony.Fields.ALIMONYFULLNAME), cTaxReturnID, curOtherTaxReturnName, Enums.DBChangeLogKey.TaxAlimony_Received, WebUID, Nothing, Nothing)
                    End If
                    ' The connection is closed and then disposed on every path out of the inner
                    ' Try.
                    If cn IsNot Nothing Then
                        cn.CloseConn()
                    End If
                    cn.Dispose()
                End Try
                Return result
            Finally
                ' Runs on every exit, including the early security returns, so the hourglass is
                ' always asked to hide.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

    End Class
End Namespace
