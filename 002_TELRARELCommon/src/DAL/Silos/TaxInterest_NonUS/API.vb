' Saves one non-US tax interest record through a stored procedure and reports the outcome in a
' ProcResult. Save builds the SQL parameters first, then, when a WebUID is given, checks the
' user's details, role access and row access through DataLayer lookups, stopping with a failed
' result at the first refusal. When change logging is on, it reads the stored row before the save
' and compares each field with the new value, turning country, account-holder and currency IDs
' into display names. Once the procedure has been attempted, the inner Finally clears related
' caches and, on a successful save with changes, writes a change-log entry.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient
Namespace DAL.Silos.TaxInterest_NonUS
Public Class API
    ''' <summary>
    ''' Used only to open the connection in Save.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' CacheExists searches this collection; Save neither reads nor fills it.
    ''' </summary>
    Friend Property CacheItemList As New Collections.Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "TaxInterest_NonUS"

    ''' <summary>
    ''' True only when exactly one item has this ID, so both zero matches and duplicate matches give
    ''' False. Because the property is Default, callers can write api(id).
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return (From item As CacheItem In CacheItemList
                    Where item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <inheritdoc cref="Silos.TaxInterest_NonUS.Save"></inheritdoc>
    Public Function [Save](TaxInterestID As Integer? _
      , TaxReturnID As Integer? _
      , BankName As String _
      , BankAccountNo As String _
      , CountryID As Integer? _
      , TSJTypeID As Integer? _
      , CurrencyID As Integer? _
      , InterestAmt As Decimal? _
      , TaxAmt As Decimal? _
      , WebUID As Integer? _
      , Optional ClientID As Integer? = Nothing) As ProcResult

        Dim _SqlParameters As New List(Of SqlParameter)
        Dim _CompositeUserName As String = Nothing
        ' True when a TaxInterestID is passed. It decides whether previous values are read for the
        ' change log, and it picks change-log type 2 instead of 1.
        Dim _StateChange As Boolean = TaxInterestID.HasValue
        Dim _BlResult As ProcResult
        Dim _HasChangeLog As Boolean = RENNONOR.HasChangeLog
        ' Set before any check, so refused calls also update the activity time.
        RENNONOR.LastActivityDateTime = DateTime.Now
        Try
            ' InputOutput so the procedure can hand back the saved ID, which is read from
            ' @TaxInterestID after execution.
            _SqlParameters.Add(ParameterHelper.CreateParameter("TaxInterestID", SqlDbType.Int, ParameterDirection.InputOutput, TaxInterestID))
            _SqlParameters.Add(ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID))
            _SqlParameters.Add(ParameterHelper.CreateParameter("BankName", SqlDbType.VarChar, ParameterDirection.Input, BankName))
            _SqlParameters.Add(ParameterHelper.CreateParameter("BankAccountNo", SqlDbType.VarChar, ParameterDirection.Input, BankAccountNo))
            _SqlParameters.Add(ParameterHelper.CreateParameter("CountryID", SqlDbType.Int, ParameterDirection.Input, CountryID))
            _SqlParameters.Add(ParameterHelper.CreateParameter("TSJTypeID", SqlDbType.Int, ParameterDirection.Input, TSJTypeID))
            _SqlParameters.Add(ParameterHelper.CreateParameter("CurrencyID", SqlDbType.Int, ParameterDirection.Input, CurrencyID))
            _SqlParameters.Add(ParameterHelper.CreateParameter("InterestAmt", SqlDbType.Decimal, ParameterDirection.Input, InterestAmt))
            _SqlParameters.Add(ParameterHelper.CreateParameter("TaxAmt", SqlDbType.Decimal, ParameterDirection.Input, TaxAmt))
            _SqlParameters.Add(ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

            _BlResult = New ProcResult With {
                .ProcName = "usp_SaveTaxInterest_NonUS",
                .RootName = "TaxInterest_NonUS",
                .Parameters = _SqlParameters,
                .ProcType = Constants.Enums.ProcType.SAVE}

            ' With row security on, a call with no WebUID is finalised and returned before any
            ' database work.
            If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                _BlResult.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return _BlResult
            End If

            If WebUID.HasValue Then
                ' Row 0 of the user lookup supplies the composite user name, the change-log flag
                ' and the role ID used in the next check. Each failed lookup returns at once with
                ' the lookup's error message.
                Dim _CacheResult As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                If Not _CacheResult.Success Then
                    _BlResult.Finalise(_CompositeUserName, Nothing, _CacheResult.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return _BlResult
                End If
                _CompositeUserName = _CacheResult.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                _HasChangeLog = _CacheResult.Data.Rows(0).Field(Of Boolean)(DBUser_DALSecurity.Fields.HASCHANGELOG)
                ' An empty result here means the role has no access, which is reported as a
                ' refusal.
                _CacheResult = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, _CacheResult.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))
                If Not _CacheResult.Success Then
                    _BlResult.Finalise(_CompositeUserName, Nothing, _CacheResult.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return _BlResult
                End If
                If _CacheResult.Data.IsEmpty() Then
                    _BlResult.Finalise(_CompositeUserName, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
                    Return _BlResult
                End If
                ' Checks row access for ClientID, which defaults to Nothing when the caller omits
                ' it.
                _CacheResult = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
                If Not _CacheResult.Success Then
                    _BlResult.Finalise(_CompositeUserName, Nothing, _CacheResult.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return _BlResult
                End If
                If _CacheResult.Data.IsEmpty() Then
                    _BlResult.Finalise(_CompositeUserName, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
                    Return _BlResult
                End If
            End If

            ' Null-conditional, so a missing handler is skipped. The matching hide is in the outer
            ' Finally, so it also runs after the early returns above, even though show was never
            ' invoked.
            RENNONOR.ShowDALHourGlass?.Invoke()
            '------------------------------------------------------------------------------------------------------------------------------------------------
            Dim _ChangeLogHelper As New ChangeLogHelper(_StateChange, False, False)
            Dim _PreviousValuesCache As CacheItem = Nothing
            Dim _TaxReturnID As Integer? = Nothing
            Dim _TaxReturnFullName As String = Nothing
            Dim _PreviousTaxInterestID As Integer? = Nothing
            Dim _PreviousTaxReturnID As Integer? = Nothing
            Dim _PreviousBankName As String = Nothing
            Dim _PreviousBankAccountNo As String = Nothing
            Dim _PreviousCountryID As Integer? = Nothing
            Dim _PreviousTSJTypeID As Integer? = Nothing
            Dim _PreviousCurrencyID As Integer? = Nothing
            Dim _PreviousInterestAmt As Decimal? = Nothing
            Dim _PreviousTaxAmt As Decimal? = Nothing
            ' For a new record no row is read, so each new value is compared against Nothing.
            If _HasChangeLog Then
                If _StateChange Then
                    _PreviousValuesCache = RENNONOR.DataLayer.TaxInterest.Get(TaxInterestID, WebUID)
                    If Not _PreviousValuesCache.Success Then
                        _BlResult.Finalise(Nothing, Nothing, _PreviousValuesCache.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return _BlResult
                    End If
                    ' If the stored row is not found, the previous values stay Nothing.
                    If GeneralHelpers.IsNotEmpty(_PreviousValuesCache.Data) Then
                        _PreviousTaxInterestID = _PreviousValuesCache.Data.Rows(0).Field(Of Integer?)(TaxInterest.Fields.TAXINTERESTID)
                        _PreviousTaxReturnID = _PreviousValuesCache.Data.Rows(0).Field(Of Integer?)(TaxInterest.Fields.TAXRETURNID)
                        _PreviousBankName = _PreviousValuesCache.Data.Rows(0).Field(Of String)(TaxInterest.Fields.BANKNAME)
                        _PreviousBankAccountNo = _PreviousValuesCache.Data.Rows(0).Field(Of String)(TaxInterest.Fields.BANKACCOUNTNO)
                        _PreviousCountryID = _PreviousValuesCache.Data.Rows(0).Field(Of Integer?)(TaxInterest.Fields.COUNTRYID)
                        _PreviousTSJTypeID = _PreviousValuesCache.Data.Rows(0).Field(Of Integer?)(TaxInterest.Fields.TSJTYPEID)
                        _PreviousCurrencyID = _PreviousValuesCache.Data.Rows(0).Field(Of Integer?)(TaxInterest.Fields.CURRENCYID)
                        _PreviousInterestAmt = _PreviousValuesCache.Data.Rows(0).Field(Of Decimal?)(TaxInterest.Fields.INTERESTAMT)
                        _PreviousTaxAmt = _PreviousValuesCache.Data.Rows(0).Field(Of Decimal?)(TaxInterest.Fields.TAXAMT)
                    End If
                End If
                ' Compares the new and old value of each field. The fourth and fifth arguments
                ' carry display names only for the lookup fields below.
                _ChangeLogHelper.Compare("TaxInterestID", TaxInterestID, _PreviousTaxInterestID, Nothing, Nothing, False)
                _ChangeLogHelper.Compare("TaxReturnID", TaxReturnID, _PreviousTaxReturnID, Nothing, Nothing, False)
                _ChangeLogHelper.Compare("Bank Name", BankName, _PreviousBankName, Nothing, Nothing, False)
                _ChangeLogHelper.Compare("Bank Account No", BankAccountNo, _PreviousBankAccountNo, Nothing, Nothing, False)
                ' A name lookup runs only for an ID that has a value. SafeRows(0)?. yields Nothing
                ' when no row comes back, so a missing country gives a null name instead of an
                ' exception.
                _ChangeLogHelper.Compare("Country", CountryID, _PreviousCountryID, If(CountryID.HasValue, RENNONOR.DataLayer.Country.Get(CountryID, False, False, False, WebUID).Data.SafeRows(0)?.Field(Of String)(Country.Fields.COUNTRYNAME), Nothing), If(_PreviousCountryID.HasValue, RENNONOR.DataLayer.Country.Get(_PreviousCountryID, False, False, False, WebUID).Data.SafeRows(0)?.Field(Of String)(Country.Fields.COUNTRYNAME), Nothing), False)
                _ChangeLogHelper.Compare("Account Holder", TSJTypeID, _PreviousTSJTypeID, If(TSJTypeID.HasValue, RENNONOR.DataLayer.TSJType.Get(TSJTypeID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(TSJType.Fields.TSJTYPENAME), Nothing), If(_PreviousTSJTypeID.HasValue, RENNONOR.DataLayer.TSJType.Get(_PreviousTSJTypeID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(TSJType.Fields.TSJTYPENAME), Nothing), False)
                _ChangeLogHelper.Compare("Currency", CurrencyID, _PreviousCurrencyID, If(CurrencyID.HasValue, RENNONOR.DataLayer.Currency.Get(CurrencyID, False, False, WebUID).Data.SafeRows(0)?.Field(Of String)(Currency.Fields.CURRENCYCODE), Nothing), If(_PreviousCurrencyID.HasValue, RENNONOR.DataLayer.Currency.Get(_PreviousCurrencyID, False, False, WebUID).Data.SafeRows(0)?.Field(Of String)(Currency.Fields.CURRENCYCODE), Nothing), False)
                _ChangeLogHelper.Compare("Interest Amt", InterestAmt, _PreviousInterestAmt, Nothing, Nothing, False)
                _ChangeLogHelper.Compare("Tax Withheld", TaxAmt, _PreviousTaxAmt, Nothing, Nothing, False)
            End If
            '------------------------------------------------------------------------------------------------------------------------------------------------
            Dim _Connection As New Framework.Connection
            ' Passed to every Finalise in this block, including the failure paths.
            Dim _ProcStartTicks As Long = Date.Now.Ticks
            Try
                ' A failed open becomes an exception, so it is reported through the generic catch
                ' below.
                If Not _Connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(_Connection.ConnectionError)
                Dim _SqlCommand As New SqlCommand With {
                  .Connection = _Connection.Conn,
                  .CommandType = CommandType.StoredProcedure,
                  .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveTaxInterest_NonUS),
                  .CommandText = _BlResult.ProcName
                }
                _SqlCommand.Parameters.AddRange(_SqlParameters.ToArray)
                _SqlCommand.ExecuteNonQuery()
                ' A DBNull output means the procedure produced no ID. This is treated as a failure
                ' by the generic catch.
                If _SqlCommand.Parameters("@TaxInterestID").Value Is DBNull.Value Then Throw New Exception("No value was returned for TaxInterestID")
                ' ReturnValue is set only after the check above succeeds. The change-log step
                ' below depends on it.
                _BlResult.ReturnValue = DirectCast(_SqlCommand.Parameters("@TaxInterestID").Value, Integer?)
                ' Only non-web callers record the cache expiry for this procedure.
                If Not RENNONOR.IsWeb Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_SaveTaxInterest_NonUS)
                _BlResult.Finalise(_CompositeUserName, _ProcStartTicks, Nothing, Nothing, Nothing, False)
            Catch _SqlException As SqlException
                _BlResult.Finalise(_CompositeUserName, _ProcStartTicks, Nothing, Nothing, _SqlException, False)
            Catch _Exception As Exception
                _BlResult.Finalise(_CompositeUserName, _ProcStartTicks, Nothing, _Exception, Nothing, False)
            Finally
                '------------------------------------------------------------------------------------------------------------------------------------------------
                ' Expire TaxInterest cache items (save related)
                '------------------------------------------------------------------------------------------------------------------------------------------------
                CacheExpiry.ExpireSaveRelatedCache()
                '------------------------------------------------------------------------------------------------------------------------------------------------
                ' Post-save event - record change log
                '------------------------------------------------------------------------------------------------------------------------------------------------
                If _HasChangeLog AndAlso _BlResult.Success AndAlso _ChangeLogHelper.HasChanges Then
                    ' Runs after the caches have been cleared, so this read cannot return an item
                    ' cached before the save. It supplies the record's full name and tax return ID
                    ' for the log.
                    Dim _CurrentCache As CacheItem = RENNONOR.DataLayer.TaxInterest.Get(_BlResult.ReturnValue, WebUID)
                    _TaxReturnID = _CurrentCache.Data.SafeRows(0)?.Field(Of Integer?)(TaxInterest.Fields.TAXRETURNID)
                    If _TaxReturnID.HasValue Then
                        ' The tax return's full name is looked up only when the saved row has a
                        ' tax return ID.
                        _TaxReturnFullName = RENNONOR.DataLayer.TaxReturn_Simple.Get(_TaxReturnID, WebUID).Data.SafeRows(0)?.Field(Of String)(TaxReturn_Simple.Fields.TAXRETURNFULLNAME)
                    End If
                    ' Type 2 for a passed TaxInterestID, 1 otherwise. The entry is keyed by the
                    ' returned ID and linked to the tax return.
                    Call RENNONOR.DataLayer.ChangeLog.Save(Nothing, If(_StateChange, 2, 1), _ChangeLogHelper.ChangeText, _BlResult.ReturnValue, _CurrentCache.Data.SafeRows(0)?.Field(Of String)(TaxInterest.Fields.TAXINTERESTFULLNAME), _TaxReturnID, _TaxReturnFullName, Constants.Enums.DBChangeLogKey.TaxInterest_NonUS, WebUID, Nothing, Nothing)
                End If
                ' The connection is closed before it is disposed.
                If _Connection IsNot Nothing Then _Connection.CloseConn()
                _Connection.Dispose()
            End Try
            ' Failures inside the inner block are returned here too, through the Finalise calls in
            ' the catches.
            Return _BlResult
        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function
End Class
End Namespace
