' Saves one US state tax payment row through the stored procedure usp_SaveTaxPayment_USState and
' reports the outcome in a ProcResult. A null TaxPaymentID means insert, and a value means update.
' When a WebUID is given, the caller must pass a user check, a role full-access check and a row
' check for the client before anything is written. When change logging is on, the current row is
' read and the lookup IDs are turned into names so ChangeLogHelper can compare old and new values.
' After a successful write, that diff is saved to the change log. On every outcome, related caches
' are emptied through CacheExpiry, the connection is closed and the busy indicator is hidden.
Imports TELRAREL.Common.DAL.Constants.Enums
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data


Namespace DAL.Silos.TaxPayment_USState

Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' Thread-safe collection of cached results for this silo, exposed to the rest of the data
    ''' layer.
    ''' </summary>
    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "TaxPayment_USState"

    ''' <summary>
    ''' Default (indexer) property, so api(id) works. It is true only when exactly one cached item
    ''' has this ID; zero matches or duplicates both give False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property


    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub


    ''' <summary>
    ''' Every exit path calls result.Finalise before returning, so callers always get a finalised
    ''' ProcResult rather than an exception. For an insert, ReturnValue holds the new ID.
    ''' </summary>
    Public Function Save(
      ByVal TaxPaymentID As Integer?,
      ByVal TaxReturnID As Integer?,
      ByVal TSJTypeID As Integer?,
      ByVal PaymentBasisTypeID As Integer?,
      ByVal TaxPaymentTypeID As Integer?,
      ByVal USStateID As Integer?,
      ByVal TaxDate As Date?,
      ByVal TaxAmt As Decimal?,
      Optional ByVal WebUID As Integer? = Nothing,
      Optional ByVal ClientID As Integer? = Nothing) As ProcResult

      ' ClientID is never added here; it is used only for the row-security lookup further down.
      Dim prms As New List(Of SqlClient.SqlParameter)
      Dim result As ProcResult
      ' Decides insert versus edit, both for the change-log activity type and for whether old
      ' values are read back.
      Dim IsUpdate As Boolean = TaxPaymentID.HasValue
      Dim ChangeLog As Boolean = RENNONOR.HasChangeLog

      ' Stamped before any validation, so even a rejected save counts as activity.
      RENNONOR.LastActivityDateTime = DateTime.Now

      Try

        ' InputOutput lets the procedure write the new ID back on insert; it is read after
        ' ExecuteNonQuery.
        prms.Add(ParameterHelper.CreateParameter("TaxPaymentID", SqlDbType.Int, ParameterDirection.InputOutput, TaxPaymentID))
        prms.Add(ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID))
        prms.Add(ParameterHelper.CreateParameter("TSJTypeID", SqlDbType.Int, ParameterDirection.Input, TSJTypeID))
        prms.Add(ParameterHelper.CreateParameter("PaymentBasisTypeID", SqlDbType.Int, ParameterDirection.Input, PaymentBasisTypeID))
        prms.Add(ParameterHelper.CreateParameter("TaxPaymentTypeID", SqlDbType.Int, ParameterDirection.Input, TaxPaymentTypeID))
        prms.Add(ParameterHelper.CreateParameter("USStateID", SqlDbType.Int, ParameterDirection.Input, USStateID))
        prms.Add(ParameterHelper.CreateParameter("TaxDate", SqlDbType.Date, ParameterDirection.Input, TaxDate))
        prms.Add(ParameterHelper.CreateParameter("TaxAmt", SqlDbType.Decimal, ParameterDirection.Input, TaxAmt))
        prms.Add(ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

        ' ProcName doubles as the SqlCommand's CommandText further down.
        result = New ProcResult With {
          .ProcName = "usp_SaveTaxPayment_USState",
          .RootName = "TaxPayment_USState",
          .Parameters = prms,
          .ProcType = ProcType.SAVE
        }

        'If this is a row-secured table, then the WebUID parameter is REQUIRED.
        If RENNONOR.IsRowSecurity AndAlso WebUID Is Nothing Then
          ' A row-secured setup with no WebUID returns before the hourglass is shown or the
          ' database is touched.
          result.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
          Return result
        End If

        'Needed for logging in change log & retrieving the full name of the record for change log
        Dim UserFullName As String = Nothing
        ' Without a WebUID (and without row security), every user, role and row check is skipped.
        If WebUID IsNot Nothing Then

          'Security ---------------------------------------------------------------------------

          'If we are calling the software without a UI example from a windows service
          'Then we bypass full role/row security

          'Check user is not deactivated...
          Dim cacheUser = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
          ' A failed user lookup stops the save, passing that lookup's error message into the
          ' result.
          If Not cacheUser.Success Then
            result.Finalise(UserFullName, Nothing, cacheUser.ExtendedErrorMessage, Nothing, Nothing, False)
            Return result
          End If

          'Set User Name
          UserFullName = cacheUser.Data.Rows(0).Field(Of String)(Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
          ' Per-user setting: a user with change logging switched off suppresses all old-value
          ' reads and comparisons below.
          ChangeLog = cacheUser.Data.Rows(0).Field(Of Boolean)(Silos.DBUser_DALSecurity.Fields.HASCHANGELOG)

          'Check user has access to full save ------------------------------------------------------------

          'Make sure user has permission to edit
          Dim cacheRoleSecurity = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, cacheUser.Data.Rows(0).Field(Of Integer)(Silos.DBUser_DALSecurity.Fields.USERROLEID))
          ' A lookup failure is kept apart from a lookup that succeeds but finds no permission
          ' (the next check).
          If Not cacheRoleSecurity.Success Then
            result.Finalise(UserFullName, Nothing, cacheRoleSecurity.ExtendedErrorMessage, Nothing, Nothing, False)
            Return result
          End If

          'If no permission found return warning
          If cacheRoleSecurity.Data.IsEmpty Then
            ' An empty result from the full-access lookup is treated as no edit permission for
            ' this user role.
            result.Finalise(UserFullName, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
            Return result
          End If

          'Check user has access to this client ------------------------------------------------------------------
          Dim cacheRowSecurity = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
          ' Passes ClientID and WebUID so access is checked for this client specifically.
          If Not cacheRowSecurity.Success Then
            result.Finalise(UserFullName, Nothing, cacheRowSecurity.ExtendedErrorMessage, Nothing, Nothing, False)
            Return result
          End If

          'If row security configured & a row is found it means the user has access
          If cacheRowSecurity.Data.IsEmpty Then
            ' No row returned means the user has no access to this client's data.
            result.Finalise(UserFullName, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
            Return result
          End If

        End If

        'END Security ---------------------------------------------------------------------

        'Find if anything changed for the change log...
        RENNONOR.ShowDALHourGlass?.Invoke

        ' Created even when change logging is off; its HasChanges result is only consulted when
        ' ChangeLog is True.
        Dim ChangeLogHelper As New ChangeLogHelper(IsUpdate, False, False)

        '--------------------------------------------------------------------------------------------
        'Get various text for change log
        '--------------------------------------------------------------------------------------------
        Dim cacheTaxPayment_USState As CacheItem = Nothing
        Dim SavedTaxReturnID As Integer? = Nothing
        Dim OLDTaxReturnFullName As String = Nothing

        'Read back the old record so that we can compare changes for the ChangeLog
        Dim OLDTaxPaymentID As Integer? = Nothing
        Dim OLDTaxReturnID As Integer? = Nothing
        Dim OLDTSJTypeID As Integer? = Nothing
        Dim OLDPaymentBasisTypeID As Integer? = Nothing
        Dim OLDTaxPaymentTypeID As Integer? = Nothing
        Dim OLDUSStateID As Integer? = Nothing
        Dim OLDTaxDate As Date? = Nothing
        Dim OLDTaxAmt As Decimal? = Nothing

        ' Reading old values and resolving lookup names both cost extra queries, so they run only
        ' when a change log will be written.
        If ChangeLog Then

          'If we are updating then get the pre-saved values...
          If IsUpdate Then
            ' Must run before the save, because afterwards the row holds the new values and no
            ' diff would appear.
            cacheTaxPayment_USState = RENNONOR.DataLayer.TaxPayment.Get(TaxPaymentID, WebUID)
            If Not cacheTaxPayment_USState.Success Then
              ' The old-record read failing aborts the whole save before anything is written.
              result.Finalise(Nothing, Nothing, cacheTaxPayment_USState.ExtendedErrorMessage, Nothing, Nothing, False)
              Return result
            End If

            'If record valid then gather old values...
            If cacheTaxPayment_USState.Data.IsNotEmpty Then
              OLDTaxPaymentID = cacheTaxPayment_USState.Data.Rows(0).Field(Of Integer?)(Silos.TaxPayment.Fields.TAXPAYMENTID)
              OLDTaxReturnID = cacheTaxPayment_USState.Data.Rows(0).Field(Of Integer?)(Silos.TaxPayment.Fields.TAXRETURNID)
              OLDTSJTypeID = cacheTaxPayment_USState.Data.Rows(0).Field(Of Integer?)(Silos.TaxPayment.Fields.TSJTYPEID)
              OLDPaymentBasisTypeID = cacheTaxPayment_USState.Data.Rows(0).Field(Of Integer?)(Silos.TaxPayment.Fields.PAYMENTBASISTYPEID)
              OLDTaxPaymentTypeID = cacheTaxPayment_USState.Data.Rows(0).Field(Of Integer?)(Silos.TaxPayment.Fields.TAXPAYMENTTYPEID)
              OLDUSStateID = cacheTaxPayment_USState.Data.Rows(0).Field(Of Integer?)(Silos.TaxPayment.Fields.USSTATEID)
              OLDTaxDate = cacheTaxPayment_USState.Data.Rows(0).Field(Of Date?)(Silos.TaxPayment.Fields.TAXDATE)
              OLDTaxAmt = cacheTaxPayment_USState.Data.Rows(0).Field(Of Decimal?)(Silos.TaxPayment.Fields.TAXAMT)

            End If

          End If

          'Compare fields for changes...
          ChangeLogHelper.Compare(Of Integer?)("TaxPaymentID", TaxPaymentID, OLDTaxPaymentID)
          ChangeLogHelper.Compare(Of Integer?)("TaxReturnID", TaxReturnID, OLDTaxReturnID)
          ' The new and old IDs are each turned into display names for the log; the ?. operator
          ' makes a missing lookup row give Nothing instead of throwing.
          ChangeLogHelper.Compare(Of Integer?)("Gift Relates To", TSJTypeID, OLDTSJTypeID, If(TSJTypeID.HasValue, RENNONOR.DataLayer.TSJType.Get(TSJTypeID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(Silos.TSJType.Fields.TSJTYPENAME), Nothing), If(OLDTSJTypeID.HasValue, RENNONOR.DataLayer.TSJType.Get(OLDTSJTypeID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(Silos.TSJType.Fields.TSJTYPENAME), Nothing))
          ChangeLogHelper.Compare(Of Integer?)("Payment Basis", PaymentBasisTypeID, OLDPaymentBasisTypeID, If(PaymentBasisTypeID.HasValue, RENNONOR.DataLayer.PaymentBasisType.Get(PaymentBasisTypeID, Nothing, WebUID).Data.SafeRows(0)?.Field(Of String)(Silos.PaymentBasisType.Fields.PAYMENTBASISTYPENAME), Nothing), If(OLDPaymentBasisTypeID.HasValue, RENNONOR.DataLayer.PaymentBasisType.Get(OLDPaymentBasisTypeID, Nothing, WebUID).Data.SafeRows(0)?.Field(Of String)(Silos.PaymentBasisType.Fields.PAYMENTBASISTYPENAME), Nothing))
          ChangeLogHelper.Compare(Of Integer?)("Payment Type", TaxPaymentTypeID, OLDTaxPaymentTypeID, If(TaxPaymentTypeID.HasValue, RENNONOR.DataLayer.TaxPaymentType.Get(TaxPaymentTypeID, WebUID).Data.SafeRows(0)?.Field(Of String)(Silos.TaxPaymentType.Fields.TAXPAYMENTTYPENAME), Nothing), If(OLDTaxPaymentTypeID.HasValue, RENNONOR.DataLayer.TaxPaymentType.Get(OLDTaxPaymentTypeID, WebUID).Data.SafeRows(0)?.Field(Of String)(Silos.TaxPaymentType.Fields.TAXPAYMENTTYPENAME), Nothing))
          ChangeLogHelper.Compare(Of Integer?)("US State", USStateID, OLDUSStateID, If(USStateID.HasValue, RENNONOR.DataLayer.USState.Get(USStateID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(Silos.USState.Fields.USSTATENAME), Nothing), If(OLDUSStateID.HasValue, RENNONOR.DataLayer.USState.Get(OLDUSStateID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(Silos.USState.Fields.USSTATENAME), Nothing))
          ChangeLogHelper.Compare(Of Date?)("Tax Date", TaxDate, OLDTaxDate, Nothing, Nothing, True)
          ChangeLogHelper.Compare(Of Decimal?)("Tax Amt", TaxAmt, OLDTaxAmt)

        End If

        '**********************************************************************************************
        'Ready for save

        'Do the work...
        '%%-----------------------------------------------------------------

        Dim conn As New Connection()

        'Simple timer for performance
        Dim ExecutionTicks As Long = DateTime.Now.Ticks

        Dim dbCmd As SqlClient.SqlCommand
        Try

          ' A failed open is turned into an exception so the general Catch below finalises the
          ' result with the connection error.
          If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
            Throw New Exception(conn.ConnectionError)
          End If

          'Commit work into database...
          dbCmd = New SqlClient.SqlCommand With {
            .Connection = conn.Conn,
            .CommandType = CommandType.StoredProcedure,
            .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveTaxPayment_USState),
            .CommandText = result.ProcName
          }

          'Add the parameters for the SQL
          dbCmd.Parameters.AddRange(prms.ToArray())

          ' The output parameter is only readable after execution, so the ID check must follow
          ' this call.
          dbCmd.ExecuteNonQuery()

          'Get the id
          If dbCmd.Parameters("@TaxPaymentID").Value Is DBNull.Value Then
            ' A DBNull ID means the procedure reported no row ID; throwing routes this to the
            ' general Catch as a failure.
            Throw New Exception("No value was returned for TaxPaymentID")
          Else
            result.ReturnValue = DirectCast(dbCmd.Parameters("@TaxPaymentID").Value, Integer?)
          End If

          ' Only non-web processes record a cache-expiry entry for this procedure in the database.
          If Not RENNONOR.IsWeb Then
            RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_SaveTaxPayment_USState)
          End If

          result.Finalise(UserFullName, ExecutionTicks, Nothing, Nothing, Nothing, False)

        Catch ex As SqlClient.SqlException

          ' Must come before the general Catch, since SqlException also derives from Exception;
          ' SQL errors go in a separate argument of Finalise.
          result.Finalise(UserFullName, ExecutionTicks, Nothing, Nothing, ex, False)

        Catch ex As Exception

          result.Finalise(UserFullName, ExecutionTicks, Nothing, ex, Nothing, False)

        Finally

          ' Runs in Finally, so related caches are emptied even when the save failed.
          CacheExpiry.ExpireSaveRelatedCache()

          ' Runs after the caches were emptied, so the re-read below does not come from the
          ' TaxPayment cache list that was just cleared.
          If ChangeLog AndAlso result.Success AndAlso ChangeLogHelper.HasChanges() Then
            ' Re-reads by the returned ID to get the saved record's full name and parent tax
            ' return for the log entry.
            Dim cacheSavedTaxPayment = RENNONOR.DataLayer.TaxPayment.Get(result.ReturnValue, WebUID)
            SavedTaxReturnID = cacheSavedTaxPayment.Data.SafeRows(0)?.Field(Of Integer?)(Silos.TaxPayment.Fields.TAXRETURNID)
            If SavedTaxReturnID.HasValue Then
              ' Despite the OLD prefix, this holds the full name of the tax return the saved
              ' payment now belongs to.
              OLDTaxReturnFullName = RENNONOR.DataLayer.TaxReturn_Simple.Get(SavedTaxReturnID, WebUID).Data.SafeRows(0)?.Field(Of String)(Silos.TaxReturn_Simple.Fields.TAXRETURNFULLNAME)
            End If
            ' Logs Add or Edit with the accumulated change text, keyed to this silo and attributed
            ' to the WebUID.
            RENNONOR.DataLayer.ChangeLog.Save(Nothing, If(IsUpdate, ChangeLogActivityType.Edit, ChangeLogActivityType.Add), ChangeLogHelper.ChangeText, result.ReturnValue, cacheSavedTaxPayment.Data.SafeRows(0)?.Field(Of String)(Silos.TaxPayment.Fields.TAXPAYMENTFULLNAME), SavedTaxReturnID, OLDTaxReturnFullName, Constants.Enums.DBChangeLogKey.TaxPayment_USState, WebUID, Nothing, Nothing)
          End If

          ' Closes the connection on success and on failure alike.
          If conn IsNot Nothing Then conn.CloseConn()

          conn.Dispose()

        End Try

        Return result

      Finally
        ' The outer Finally hides the hourglass on every exit, including the early security
        ' returns made before it was shown.
        RENNONOR.HideDALHourGlass?.Invoke

      End Try

    End Function


End Class

End Namespace
