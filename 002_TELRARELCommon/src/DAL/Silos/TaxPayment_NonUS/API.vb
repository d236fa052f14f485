' Saves one non-US tax payment record through the usp_SaveTaxPayment_NonUS stored procedure and
' reports the outcome in a ProcResult. Save builds the parameter list and, when a WebUID is
' supplied, checks role and row security. It can also read the existing row to build a change log,
' then runs the procedure on a connection opened with the credentials given to the constructor.
' The saved TaxPaymentID comes back through an InputOutput parameter, becomes ReturnValue, and is
' used to re-read the row for the change-log entry. CacheExists searches an in-memory collection
' of cache items by CacheItemID.
Imports Microsoft.Data
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Constants.Enums
Namespace DAL.Silos.TaxPayment_NonUS
Public Class API
    ''' <summary>
    ''' Server, database, user name and password for every connection Save opens.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' Thread-safe collection of cached results, open to other types in the same assembly.
    ''' </summary>
    Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "TaxPayment_NonUS"
    ''' <summary>
    ''' True only when exactly one item carries the given ID, so an ID with zero or duplicate
    ''' entries gives False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return (From item In CacheItemList Where item.CacheItemID = id).Count() = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' A TaxPaymentID with a value means update, and Nothing means insert. ClientID is never sent
    ''' to the procedure and is only used for the row security check.
    ''' </summary>
    Public Function Save(TaxPaymentID As Integer?, TaxReturnID As Integer?, TSJTypeID As Integer?, TaxPaymentTypeID As Integer?, CountryID As Integer?, TaxTypeID As Integer?, TaxDate As Date?, CurrencyID As Integer?, TaxAmt As Decimal?, Optional WebUID As Integer? = Nothing, Optional ClientID As Integer? = Nothing) As ProcResult
        Dim procRes As ProcResult
        Dim params As New List(Of SqlClient.SqlParameter)
        Dim err As String = Nothing

        Dim isUpdate As Boolean = TaxPaymentID.HasValue
        ' Starts from the global change-log setting and is replaced by the per-user flag when a
        ' WebUID is given.
        Dim trackChanges As Boolean = Helpers.RENNONOR.HasChangeLog

        ' Set before any validation, so the activity time moves even when the save is refused or
        ' fails.
        Helpers.RENNONOR.LastActivityDateTime = Date.Now

        Try
            'Create params to pass to stored procedure - goes to the Helper class
            params.Add(Helpers.ParameterHelper.CreateParameter("TaxPaymentID", SqlDbType.Int, ParameterDirection.InputOutput, TaxPaymentID))
            params.Add(Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID))
            params.Add(Helpers.ParameterHelper.CreateParameter("TSJTypeID", SqlDbType.Int, ParameterDirection.Input, TSJTypeID))
            params.Add(Helpers.ParameterHelper.CreateParameter("TaxPaymentTypeID", SqlDbType.Int, ParameterDirection.Input, TaxPaymentTypeID))
            params.Add(Helpers.ParameterHelper.CreateParameter("CountryID", SqlDbType.Int, ParameterDirection.Input, CountryID))
            params.Add(Helpers.ParameterHelper.CreateParameter("TaxTypeID", SqlDbType.Int, ParameterDirection.Input, TaxTypeID))
            params.Add(Helpers.ParameterHelper.CreateParameter("TaxDate", SqlDbType.Date, ParameterDirection.Input, TaxDate))
            params.Add(Helpers.ParameterHelper.CreateParameter("CurrencyID", SqlDbType.Int, ParameterDirection.Input, CurrencyID))
            params.Add(Helpers.ParameterHelper.CreateParameter("TaxAmt", SqlDbType.Decimal, ParameterDirection.Input, TaxAmt))
            params.Add(Helpers.ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

            'Create Result object to pass back to broker
            procRes = New ProcResult
            procRes.ProcName = "usp_SaveTaxPayment_NonUS"
            procRes.RootName = "TaxPayment_NonUS"
            procRes.Parameters = params
            procRes.ProcType = ProcType.SAVE

            'SECURITY
            If Helpers.RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                procRes.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return procRes
            End If

            If WebUID.HasValue Then
                Dim res As CacheItem
                res = Helpers.RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                If Not res.Success Then
                    procRes.Finalise(err, Nothing, res.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return procRes
                End If
                ' The composite user name is stored in err and passed as the first argument to
                ' every later Finalise call. Before this point err is still Nothing.
                err = res.Data.Rows(0).Field(Of String)(Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                trackChanges = res.Data.Rows(0).Field(Of Boolean)(Silos.DBUser_DALSecurity.Fields.HASCHANGELOG)

                'SECURITY - check the current user has access to edit this data
                res = Helpers.RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, res.Data.Rows(0).Field(Of Integer)(Silos.DBUser_DALSecurity.Fields.USERROLEID))
                If Not res.Success Then
                    procRes.Finalise(err, Nothing, res.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return procRes
                End If
                If (Helpers.GeneralHelpers.IsEmpty(res.Data)) Then
                    procRes.Finalise(err, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
                    Return procRes
                End If

                ' Row security for the given ClientID and WebUID, where an empty result also
                ' refuses the save.
                res = Helpers.RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
                If Not res.Success Then
                    procRes.Finalise(err, Nothing, res.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return procRes
                End If
                If (Helpers.GeneralHelpers.IsEmpty(res.Data)) Then
                    procRes.Finalise(err, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
                    Return procRes
                End If
            End If

            ' Invoked only if a handler is assigned. The outer Finally hides it on every exit,
            ' including the early security returns above.
            Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

            Dim changeLog As New Helpers.ChangeLogHelper(isUpdate, False, False)
            Dim _ReturnConcatenated As Integer? = Nothing
            Dim _CompanyName As String = Nothing
            Dim ExistingTaxPaymentID As Integer? = Nothing
            Dim ExistingTaxReturnID As Integer? = Nothing
            Dim ExistingTSJTypeID As Integer? = Nothing
            Dim ExistingTaxPaymentTypeID As Integer? = Nothing
            Dim ExistingCountryID As Integer? = Nothing
            Dim ExistingTaxTypeID As Integer? = Nothing
            Dim ExistingTaxDate As Date? = Nothing
            Dim ExistingCurrencyID As Integer? = Nothing
            Dim ExistingTaxAmt As Decimal? = Nothing


            ' The old values are read before the save so the comparison shows what the call
            ' changes.
            If trackChanges Then
                'check existing data
                If isUpdate Then
                    Dim res As CacheItem = Helpers.RENNONOR.DataLayer.TaxPayment.Get(TaxPaymentID, WebUID)
                    If Not res.Success Then
                        procRes.Finalise(Nothing, Nothing, res.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return procRes
                    End If
                    ' If the ID matches no row, every Existing value stays Nothing and each field
                    ' compares as newly set.
                    If Helpers.GeneralHelpers.IsNotEmpty(res.Data) Then
                        ExistingTaxPaymentID = res.Data.Rows(0).Field(Of Integer?)(Silos.TaxPayment.Fields.TAXPAYMENTID)
                        ExistingTaxReturnID = res.Data.Rows(0).Field(Of Integer?)(Silos.TaxPayment.Fields.TAXRETURNID)
                        ExistingTSJTypeID = res.Data.Rows(0).Field(Of Integer?)(Silos.TaxPayment.Fields.TSJTYPEID)
                        ExistingTaxPaymentTypeID = res.Data.Rows(0).Field(Of Integer?)(Silos.TaxPayment.Fields.TAXPAYMENTTYPEID)
                        ExistingCountryID = res.Data.Rows(0).Field(Of Integer?)(Silos.TaxPayment.Fields.COUNTRYID)
                        ExistingTaxTypeID = res.Data.Rows(0).Field(Of Integer?)(Silos.TaxPayment.Fields.TAXTYPEID)
                        ExistingTaxDate = res.Data.Rows(0).Field(Of Date?)(Silos.TaxPayment.Fields.TAXDATE)
                        ExistingCurrencyID = res.Data.Rows(0).Field(Of Integer?)(Silos.TaxPayment.Fields.CURRENCYID)
                        ExistingTaxAmt = res.Data.Rows(0).Field(Of Decimal?)(Silos.TaxPayment.Fields.TAXAMT)
                    End If
                End If

                changeLog.Compare("TaxPaymentID", TaxPaymentID, ExistingTaxPaymentID, Nothing, Nothing, False)
                changeLog.Compare("TaxReturnID", TaxReturnID, ExistingTaxReturnID, Nothing, Nothing, False)
                ' Both the new and the old IDs are turned into display names for the log.
                ' SafeRows(0)?. gives Nothing when a lookup returns no row.
                changeLog.Compare("Gift Relates To", TSJTypeID, ExistingTSJTypeID, If(TSJTypeID.HasValue, Helpers.RENNONOR.DataLayer.TSJType.Get(TSJTypeID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(Silos.TSJType.Fields.TSJTYPENAME), Nothing), If(ExistingTSJTypeID.HasValue, Helpers.RENNONOR.DataLayer.TSJType.Get(ExistingTSJTypeID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(Silos.TSJType.Fields.TSJTYPENAME), Nothing), False)
                changeLog.Compare("Payment Type", TaxPaymentTypeID, ExistingTaxPaymentTypeID, If(TaxPaymentTypeID.HasValue, Helpers.RENNONOR.DataLayer.TaxPaymentType.Get(TaxPaymentTypeID, WebUID).Data.SafeRows(0)?.Field(Of String)(Silos.TaxPaymentType.Fields.TAXPAYMENTTYPENAME), Nothing), If(ExistingTaxPaymentTypeID.HasValue, Helpers.RENNONOR.DataLayer.TaxPaymentType.Get(ExistingTaxPaymentTypeID, WebUID).Data.SafeRows(0)?.Field(Of String)(Silos.TaxPaymentType.Fields.TAXPAYMENTTYPENAME), Nothing), False)
                changeLog.Compare("Country", CountryID, ExistingCountryID, If(CountryID.HasValue, Helpers.RENNONOR.DataLayer.Country.Get(CountryID, False, False, False, WebUID).Data.SafeRows(0)?.Field(Of String)(Silos.Country.Fields.COUNTRYNAME), Nothing), If(ExistingCountryID.HasValue, Helpers.RENNONOR.DataLayer.Country.Get(ExistingCountryID, False, False, False, WebUID).Data.SafeRows(0)?.Field(Of String)(Silos.Country.Fields.COUNTRYNAME), Nothing), False)
                changeLog.Compare("Tax Type", TaxTypeID, ExistingTaxTypeID, If(TaxTypeID.HasValue, Helpers.RENNONOR.DataLayer.TaxType.Get(TaxTypeID, WebUID).Data.SafeRows(0)?.Field(Of String)(Silos.TaxType.Fields.TAXTYPENAME), Nothing), If(ExistingTaxTypeID.HasValue, Helpers.RENNONOR.DataLayer.TaxType.Get(ExistingTaxTypeID, WebUID).Data.SafeRows(0)?.Field(Of String)(Silos.TaxType.Fields.TAXTYPENAME), Nothing), False)
                ' Only Tax Date passes True as the last argument.
                changeLog.Compare("Tax Date", TaxDate, ExistingTaxDate, Nothing, Nothing, True)
                changeLog.Compare("Currency", CurrencyID, ExistingCurrencyID, If(CurrencyID.HasValue, Helpers.RENNONOR.DataLayer.Currency.Get(CurrencyID, False, False, WebUID).Data.SafeRows(0)?.Field(Of String)(Silos.Currency.Fields.CURRENCYCODE), Nothing), If(ExistingCurrencyID.HasValue, Helpers.RENNONOR.DataLayer.Currency.Get(ExistingCurrencyID, False, False, WebUID).Data.SafeRows(0)?.Field(Of String)(Silos.Currency.Fields.CURRENCYCODE), Nothing), False)
                changeLog.Compare("Tax Amt", TaxAmt, ExistingTaxAmt, Nothing, Nothing, False)

            End If

            'Here we will insert/update the database
            Dim conn As New Framework.Connection
            ' Captured before opening the connection and handed to each Finalise in this block.
            Dim begin As Long = Date.Now.Ticks
            Try
                ' A failed open becomes an exception so the general catch below records it in
                ' procRes.
                Dim connBool As Boolean = conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
                If Not connBool Then
                    Throw New Exception(conn.ConnectionError)
                End If
                Dim sqlComm As New SqlClient.SqlCommand
                sqlComm.Connection = conn.Conn
                sqlComm.CommandType = CommandType.StoredProcedure
                ' Timeout is looked up per procedure instead of using the command default.
                sqlComm.CommandTimeout = Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveTaxPayment_NonUS)
                sqlComm.CommandText = procRes.ProcName

                sqlComm.Parameters.AddRange(params.ToArray())

                sqlComm.ExecuteNonQuery()

                ' A procedure that runs but leaves the output ID null is treated as a failure
                ' through the general catch.
                If sqlComm.Parameters("@TaxPaymentID").Value Is DBNull.Value Then
                    Throw New Exception("No value was returned for TaxPaymentID")
                End If

                procRes.ReturnValue = sqlComm.Parameters("@TaxPaymentID").Value

                ' Outside the web host, a cache expiry entry is saved for this procedure.
                If Not Helpers.RENNONOR.IsWeb Then
                    Helpers.RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_SaveTaxPayment_NonUS)
                End If

                procRes.Finalise(err, begin, Nothing, Nothing, Nothing, False)
            Catch sqlError As SqlClient.SqlException
                procRes.Finalise(err, begin, Nothing, Nothing, sqlError, False)
            Catch generalError As Exception
                procRes.Finalise(err, begin, Nothing, generalError, Nothing, False)
            Finally
                ' Runs on success and on failure, so related cache is expired even when the save
                ' throws.
                CacheExpiry.ExpireSaveRelatedCache()
                'change log
                If trackChanges AndAlso procRes.Success AndAlso changeLog.HasChanges Then
                    ' The saved row is re-read by the returned ID to get its full name and current
                    ' TaxReturnID.
                    Dim res As CacheItem = Helpers.RENNONOR.DataLayer.TaxPayment.Get(procRes.ReturnValue, WebUID)

                    _ReturnConcatenated = res.Data.SafeRows(0)?.Field(Of Integer?)(Silos.TaxPayment.Fields.TAXRETURNID)
                    If _ReturnConcatenated IsNot Nothing Then
                        _CompanyName = Helpers.RENNONOR.DataLayer.TaxReturn_Simple.Get(_ReturnConcatenated, WebUID).Data.SafeRows(0)?.Field(Of String)(Silos.TaxReturn_Simple.Fields.TAXRETURNFULLNAME)
                    End If

                    ' Action code 2 marks an update and 1 an insert, following isUpdate. The tax
                    ' return full name is stored with the entry when one is found.
                    Helpers.RENNONOR.DataLayer.ChangeLog.Save(Nothing, If(isUpdate, 2, 1), changeLog.ChangeText, procRes.ReturnValue, res.Data.SafeRows(0)?.Field(Of String)(Silos.TaxPayment.Fields.TAXPAYMENTFULLNAME), _ReturnConcatenated, _CompanyName, Constants.Enums.DBChangeLogKey.TaxPayment_NonUS, WebUID, Nothing, Nothing)
                End If
                ' The connection is closed and then disposed whether or not the command succeeded.
                If conn IsNot Nothing Then
                    conn.CloseConn()
                End If
                conn.Dispose()
            End Try
            Return procRes
        Finally
            ' Pairs with ShowDALHourGlass and runs on every exit path of Save.
            Helpers.RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function
End Class
End Namespace
