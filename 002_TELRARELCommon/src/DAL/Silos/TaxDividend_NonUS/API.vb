' Saves one non-US tax dividend record through a stored procedure, returning a ProcResult that
' carries the record ID or the error. When a WebUID is given, Save first checks the user's role
' and row security, and returns early on any failure. If change logging is on, it reads the stored
' values, compares them with the new ones and resolves IDs to display names. After the procedure
' runs, related caches are cleared, and a change log entry is written only when the save succeeded
' and something changed.
Imports System.Collections.Concurrent
Imports System.Diagnostics.CodeAnalysis
Imports TELRAREL.Common.DAL.Constants
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxDividend_NonUS
  Public Class API
    ''' <summary>
    ''' Used only to open the database connection for the save procedure.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Thread-safe list of cached items searched by the CacheExists indexer.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "TaxDividend_NonUS"

#Region " Constructors "
    Public Sub New(appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub
#End Region

    ''' <summary>
    ''' Default indexer; it is True only when exactly one cached item has the given ID, so no match
    ''' or several matches both give False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
      Get
        Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
      End Get
    End Property

#Region " Save Functions "

    ''' <summary>
    ''' TaxDividendID chooses the mode: Nothing inserts a new record and a value updates that
    ''' record. The procedure returns the ID through the same parameter in both cases.
    ''' </summary>
    Public Function Save(TaxDividendID As Integer?,
                         TaxReturnID As Integer?,
                         PayerName As String,
                         TSJTypeID As Integer?,
                         CountryID As Integer?,
                         CurrencyID As Integer?,
                         DividendAmt As Decimal?,
                         TaxAmt As Decimal?,
                         WebUID As Integer?,
                         Optional ClientID As Integer? = Nothing) As ProcResult
      Dim result As ProcResult

      ' This one list is handed to the ProcResult and later added to the SqlCommand, so both refer
      ' to the same parameter objects.
      Dim SPParams = New List(Of SqlParameter)
      Dim lastUserName As String = Nothing

      Dim isEdit As Boolean = TaxDividendID.HasValue 'This means its an Update
      ' The global setting is only a default here; it is replaced per user further down when a
      ' WebUID is supplied.
      Dim hasChangeLog As Boolean = RENNONOR.HasChangeLog
      ' Stamped on every call, before any check, so it also updates when the save is rejected.
      RENNONOR.LastActivityDateTime = DateTime.Now

      Try
        'Add Params
        SPParams.Add(ParameterHelper.CreateParameter("TaxDividendID", SqlDbType.Int, ParameterDirection.InputOutput, TaxDividendID))
        SPParams.Add(ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID))
        SPParams.Add(ParameterHelper.CreateParameter("PayerName", SqlDbType.VarChar, ParameterDirection.Input, PayerName))
        SPParams.Add(ParameterHelper.CreateParameter("TSJTypeID", SqlDbType.Int, ParameterDirection.Input, TSJTypeID))
        SPParams.Add(ParameterHelper.CreateParameter("CountryID", SqlDbType.Int, ParameterDirection.Input, CountryID))
        SPParams.Add(ParameterHelper.CreateParameter("CurrencyID", SqlDbType.Int, ParameterDirection.Input, CurrencyID))
        SPParams.Add(ParameterHelper.CreateParameter("DividendAmt", SqlDbType.Decimal, ParameterDirection.Input, DividendAmt))
        SPParams.Add(ParameterHelper.CreateParameter("TaxAmt", SqlDbType.Decimal, ParameterDirection.Input, TaxAmt))
        SPParams.Add(ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

        ' ProcName also serves as the CommandText when the command is built below.
        result = New ProcResult With {.ProcName = "usp_SaveTaxDividend_NonUS",
                                      .RootName = "TaxDividend_NonUS",
                                      .Parameters = SPParams,
                                      .ProcType = Constants.Enums.ProcType.SAVE}
        ' With row security on and no WebUID, the result is finalised with updateCache True and
        ' returned before anything is written to the database.
        If RENNONOR.IsRowSecurity AndAlso WebUID Is Nothing Then
          result.Finalise(Nothing, updateCache:=True)
          Return result
        End If

        If Not WebUID Is Nothing Then
          'Check that the security user has rights to edit data under the specified role
          Dim suResult = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
          If Not suResult.Success Then
            result.Finalise(lastUserName, extendedErrorMessage:=suResult.ExtendedErrorMessage, updateCache:=False)
            Return result
          Else
            ' The first row of the security lookup supplies the user name that is passed to every
            ' later Finalise call.
            lastUserName = suResult.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
            ' When a WebUID is given, the user's own change log setting replaces RENNONOR.HasChangeLog
            ' for this save.
            hasChangeLog = suResult.Data.Rows(0).Field(Of Boolean)(DBUser_DALSecurity.Fields.HASCHANGELOG)
            ' The user's role ID from the same row is checked for full access; an empty result
            ' means no permission, which is handled separately from a failed lookup.
            Dim frsResult = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, suResult.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))
            If Not frsResult.Success Then
              result.Finalise(lastUserName, extendedErrorMessage:=frsResult.ExtendedErrorMessage, updateCache:=False)
              Return result
            End If
            If GeneralHelpers.IsEmpty(frsResult.Data) Then
              result.Finalise(lastUserName, extendedErrorMessage:="The current user does not have role security permission to edit this data", updateCache:=False)
              Return result
            End If
          End If

          'Check that the security user has rights to edit data under the specified client
          Dim rsResult = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
          If Not rsResult.Success Then
            result.Finalise(lastUserName, extendedErrorMessage:=rsResult.ExtendedErrorMessage, updateCache:=False)
            Return result
          End If
          ' A successful lookup that returns no rows means the user cannot edit data for this
          ' client.
          If GeneralHelpers.IsEmpty(rsResult.Data) Then
            result.Finalise(lastUserName, extendedErrorMessage:="The current user does not have row security permission to edit this data", updateCache:=False)
            Return result
          End If
        End If

        'Get stuff before the change
        RENNONOR.ShowDALHourGlass?.Invoke()
        ' The helper gathers field comparisons; its HasChanges and ChangeText decide whether a
        ' change log entry is written after the save.
        Dim cl = New Helpers.ChangeLogHelper(isEdit, False, False)

        'Only get the previous values if the current user model has changelog on
        Dim beforeData As CacheItem = Nothing
        Dim afterTaxReturnID As Integer? = Nothing
        Dim afterTaxReturnFullName As String = Nothing
        Dim beforeTaxDividendID As Integer? = Nothing
        Dim beforeTaxReturnID As Integer? = Nothing
        Dim beforePayerName As String = Nothing
        Dim beforeTSJTypeID As Integer? = Nothing
        Dim beforeCountryID As Integer? = Nothing
        Dim beforeCurrencyID As Integer? = Nothing
        Dim beforeDividendAmt As Decimal? = Nothing
        Dim beforeTaxAmt As Decimal? = Nothing

        ' The record is read again and names are looked up only when change logging is on, which
        ' saves these database calls otherwise.
        If hasChangeLog Then

          If isEdit Then
            beforeData = RENNONOR.DataLayer.TaxDividend.Get(TaxDividendID, WebUID)
            If Not beforeData.Success Then
              result.Finalise(Nothing, extendedErrorMessage:=beforeData.ExtendedErrorMessage, updateCache:=False)
              Return result
            End If

            'The record may have been deleted by someone else by now
            If GeneralHelpers.IsNotEmpty(beforeData.Data) Then
              beforeTaxDividendID = beforeData.Data.Rows(0).Field(Of Integer?)(TaxDividend.Fields.TAXDIVIDENDID)
              beforeTaxReturnID = beforeData.Data.Rows(0).Field(Of Integer?)(TaxDividend.Fields.TAXRETURNID)
              beforePayerName = beforeData.Data.Rows(0).Field(Of String)(TaxDividend.Fields.PAYERNAME)
              beforeTSJTypeID = beforeData.Data.Rows(0).Field(Of Integer?)(TaxDividend.Fields.TSJTYPEID)
              beforeCountryID = beforeData.Data.Rows(0).Field(Of Integer?)(TaxDividend.Fields.COUNTRYID)
              beforeCurrencyID = beforeData.Data.Rows(0).Field(Of Integer?)(TaxDividend.Fields.CURRENCYID)
              beforeDividendAmt = beforeData.Data.Rows(0).Field(Of Decimal?)(TaxDividend.Fields.DIVIDENDAMT)
              beforeTaxAmt = beforeData.Data.Rows(0).Field(Of Decimal?)(TaxDividend.Fields.TAXAMT)
            End If
          End If

          cl.Compare("TaxDividendID", TaxDividendID, beforeTaxDividendID)
          cl.Compare("TaxReturnID", TaxReturnID, beforeTaxReturnID)
          cl.Compare("Payer Name", PayerName, beforePayerName)
          ' For each ID that has a value, the matching type, country or currency row is fetched
          ' for a readable name; SafeRows(0)?. gives Nothing when no row comes back.
          cl.Compare("Recipent", TSJTypeID, beforeTSJTypeID,
                     If(TSJTypeID Is Nothing, Nothing, RENNONOR.DataLayer.TSJType.Get(TSJTypeID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(TSJType.Fields.TSJTYPENAME)),
                     If(beforeTSJTypeID Is Nothing, Nothing, RENNONOR.DataLayer.TSJType.Get(beforeTSJTypeID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(TSJType.Fields.TSJTYPENAME)))
          cl.Compare("Country", CountryID, beforeCountryID,
                     If(CountryID Is Nothing, Nothing, RENNONOR.DataLayer.Country.Get(CountryID, False, False, False, WebUID).Data.SafeRows(0)?.Field(Of String)(Country.Fields.COUNTRYNAME)),
                     If(beforeCountryID Is Nothing, Nothing, RENNONOR.DataLayer.Country.Get(beforeCountryID, False, False, False, WebUID).Data.SafeRows(0)?.Field(Of String)(Country.Fields.COUNTRYNAME)))
          cl.Compare("Currency", CurrencyID, beforeCurrencyID,
                     If(CurrencyID Is Nothing, Nothing, RENNONOR.DataLayer.Currency.Get(CurrencyID, False, False, WebUID).Data.SafeRows(0)?.Field(Of String)(Currency.Fields.CURRENCYCODE)),
                     If(beforeCurrencyID Is Nothing, Nothing, RENNONOR.DataLayer.Currency.Get(beforeCurrencyID, False, False, WebUID).Data.SafeRows(0)?.Field(Of String)(Currency.Fields.CURRENCYCODE)))
          cl.Compare("Dividend Amt", DividendAmt, beforeDividendAmt)
          cl.Compare("Tax Withheld", TaxAmt, beforeTaxAmt)
        End If

        Dim conn As New Framework.Connection()
        ' This start tick count is passed to every Finalise call in the block below.
        Dim exStartTicks As Long = Date.Now.Ticks
        Try
          ' A failed open is turned into an exception so the general Catch below records it in the
          ' result.
          If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

          Dim cmd As New SqlCommand() With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure,
            .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_SaveTaxDividend_NonUS), .CommandText = result.ProcName}
          cmd.Parameters.AddRange(SPParams.ToArray)
          cmd.ExecuteNonQuery()

          ' A DBNull output throws into the Catch below, so the save is reported as failed instead
          ' of returning an empty ID.
          If cmd.Parameters("@TaxDividendID").Value Is DBNull.Value Then Throw New Exception("No value was returned for TaxDividendID")
          result.ReturnValue = cmd.Parameters("@TaxDividendID").Value

          ' The web cache expiry record is written only when not in web mode.
          If RENNONOR.IsWeb = False Then
            RENNONOR.DataLayer.DBWebCacheExpiry.Save(Enums.DBProcData.usp_SaveTaxDividend_NonUS)
          End If
          result.Finalise(lastUserName, exStartTicks, updateCache:=False)
        Catch ex As SqlException
          result.Finalise(lastUserName, exStartTicks, sqlException:=ex, updateCache:=False)
        Catch ex As Exception
          result.Finalise(lastUserName, exStartTicks, exception:=ex, updateCache:=False)
        Finally
          ' Related caches are cleared on every path through this block, success or failure, and
          ' before the after data is read below.
          CacheExpiry.ExpireSaveRelatedCache()
          'Create a ChangeLog record describing the field level changes
          If hasChangeLog AndAlso result.Success AndAlso cl.HasChanges Then

            'Gather after stuff to compare
            Dim afterData As CacheItem = RENNONOR.DataLayer.TaxDividend.Get(result.ReturnValue, WebUID)
            afterTaxReturnID = afterData.Data.SafeRows(0)?.Field(Of Integer?)(TaxDividend.Fields.TAXRETURNID)
            If afterTaxReturnID.HasValue Then
              afterTaxReturnFullName = RENNONOR.DataLayer.TaxReturn_Simple.Get(afterTaxReturnID, WebUID).Data.SafeRows(0)?.Field(Of String)(TaxReturn_Simple.Fields.TAXRETURNFULLNAME)
            End If

            ' Passes 2 as the action for an edit and 1 for a new record, together with the change
            ' text and the tax return the dividend belongs to.
            RENNONOR.DataLayer.ChangeLog.Save(Nothing, If(isEdit, 2, 1), cl.ChangeText, result.ReturnValue, afterData.Data.SafeRows(0)?.Field(Of String)(TaxDividend.Fields.TAXDIVIDENDFULLNAME),
                                          afterTaxReturnID, afterTaxReturnFullName,
                                          Enums.DBChangeLogKey.TaxDividend_NonUS, WebUID, Nothing, Nothing)
          End If
          ' Closing happens in Finally, so the connection is released even when the procedure or
          ' the change log steps throw.
          If Not conn Is Nothing Then conn.CloseConn()
          conn.Dispose()
        End Try

        Return result
      Finally
        ' Runs on every exit, including the early security returns that happen before the
        ' hourglass is shown.
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try
    End Function

#End Region

  End Class

  ''' <summary>
  ''' Clears the fifteen DataLayer cache lists listed below; Save calls it after each attempt to run
  ''' the procedure.
  ''' </summary>
  Public Class CacheExpiry
    Public Shared Sub ExpireSaveRelatedCache()
      RENNONOR.DataLayer.TaxDividend.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxDividend_CodeGen.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxDividend_NonUSList.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxDividend_NonUSSimpleList.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxDividend_USList.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxDividend_USSimpleList.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_NonUSDividend.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_QuestionScreen.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_QuestionScreenCount.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_QuestionSet.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_USDividend.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_ValidQuestionSet.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_WinScreenList.CacheItemList.Clear()
      RENNONOR.DataLayer.TopData_TaxReturn.CacheItemList.Clear()
      RENNONOR.DataLayer.TSJType_Usage.CacheItemList.Clear()
    End Sub
  End Class
End Namespace
