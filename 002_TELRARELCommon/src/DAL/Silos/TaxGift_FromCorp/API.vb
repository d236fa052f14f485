' Saves one corporate gift record through the usp_SaveTaxGift_FromCorp stored procedure, wrapping
' the call with permission checks, change logging and cache clearing. Save builds the SQL
' parameter list first. When a WebUID is given, it then checks the user record, role access and
' row security in that order, stopping with a finalised ProcResult at the first failure. When
' change logging is on, it loads the stored row before the save and compares each field. It then
' runs the procedure and reads the record id back from the TaxGiftID parameter. Afterwards it
' clears related caches through CacheExpiry, writes the change log entry on success, and hides the
' hourglass on every exit.
Imports System.Collections.Concurrent
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient
Imports Microsoft.VisualBasic.CompilerServices

Namespace DAL.Silos.TaxGift_FromCorp
Public Class API

#Region " Constructor(s)"
    ''' <summary>
    ''' Server, database, user name and password used to open a fresh connection on each Save; set
    ''' once by the constructor and never changed.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' Thread-safe store of cached items for this silo; CacheExists scans it by CacheItemID.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "TaxGift_FromCorp"

    ''' <summary>
    ''' True only when exactly one cached item has the given id, so no match and a duplicate id both
    ''' give False. Being Default, it can be read as api(id).
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub
#End Region

#Region " Save "

    ''' <summary>
    '''   It is wrapped to allow a hourglass to be shown when the Save is being done
    ''' </summary>
    Public Function Save(TaxGiftID As Integer?,
                         TaxReturnID As Integer?,
                         TSJTypeID As Integer?,
                         CurrencyID As Integer?,
                         GiftAmt As Decimal?,
                         GiftDate As Date?,
                         GiftDesc As String,
                         GiftToFromText As String,
                         GiftReasonText As String,
                         WebUID As Integer?,
                         GiftCorpTypeID As Integer?,
                         Optional ClientID As Integer? = Nothing) As ProcResult
        ' The same list is handed to the ProcResult and to the SqlCommand, so the TaxGiftID value
        ' written back by the procedure is seen through the same parameter objects in both.
        Dim parameterList As New List(Of SqlParameter)
        Dim CompositeUserName As String = Nothing
        ' A TaxGiftID means update and none means insert. Save(42, ...) loads row 42 for the
        ' change log and logs an Update, while Save(Nothing, ...) lets the procedure create the
        ' row and logs an Insert.
        Dim IsUpdate As Boolean = TaxGiftID.HasValue
        ' Starts from the global setting; when a WebUID is given it is replaced by that user's own
        ' HASCHANGELOG flag.
        Dim HasChangeLog As Boolean = RENNONOR.HasChangeLog

        RENNONOR.LastActivityDateTime = Date.Now
        Try
            ' Populate the parameter list
            parameterList.Add(ParameterHelper.CreateParameter("TaxGiftID", SqlDbType.Int, ParameterDirection.InputOutput, TaxGiftID))
            parameterList.Add(ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID))
            parameterList.Add(ParameterHelper.CreateParameter("TSJTypeID", SqlDbType.Int, ParameterDirection.Input, TSJTypeID))
            parameterList.Add(ParameterHelper.CreateParameter("CurrencyID", SqlDbType.Int, ParameterDirection.Input, CurrencyID))
            parameterList.Add(ParameterHelper.CreateParameter("GiftAmt", SqlDbType.Decimal, ParameterDirection.Input, GiftAmt))
            parameterList.Add(ParameterHelper.CreateParameter("GiftDate", SqlDbType.Date, ParameterDirection.Input, GiftDate))
            parameterList.Add(ParameterHelper.CreateParameter("GiftDesc", SqlDbType.VarChar, ParameterDirection.Input, GiftDesc))
            parameterList.Add(ParameterHelper.CreateParameter("GiftToFromText", SqlDbType.VarChar, ParameterDirection.Input, GiftToFromText))
            parameterList.Add(ParameterHelper.CreateParameter("GiftReasonText", SqlDbType.VarChar, ParameterDirection.Input, GiftReasonText))
            parameterList.Add(ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))
            parameterList.Add(ParameterHelper.CreateParameter("GiftCorpTypeID", SqlDbType.Int, ParameterDirection.Input, GiftCorpTypeID))

            Dim result As New ProcResult With {.ProcName = "usp_SaveTaxGift_FromCorp", .RootName = "TaxGift_FromCorp", .Parameters = parameterList, .ProcType = Constants.Enums.ProcType.SAVE}

            ' Under row security, a caller without a WebUID is refused before any database work is
            ' done.
            If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then  'if the user has no uid, and we need one for security, then stop
                result.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return result
            End If

            ' The checks run in order: user, role, then row security. Each failure finalises the
            ' result with its message and returns, so the procedure never runs.
            If WebUID.HasValue Then
                ' Need to verify that the user has permission to execute this proc
                Dim userItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)  'this will get the webuser record
                If Not userItem.Success Then
                    result.Finalise(CompositeUserName, Nothing, userItem.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return result
                End If

                ' Only the first row of the user lookup is read; its composite name tags the
                ' result and every later Finalise call.
                CompositeUserName = userItem.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                HasChangeLog = userItem.Data.Rows(0).Field(Of Boolean)(DBUser_DALSecurity.Fields.HASCHANGELOG)

                ' The role check passes a fixed key together with the user's role id; an empty
                ' result is treated as no edit permission.
                userItem = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, userItem.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))
                If Not userItem.Success Then
                    result.Finalise(CompositeUserName, Nothing, userItem.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return result
                End If
                If GeneralHelpers.IsEmpty(userItem.Data) Then
                    result.Finalise(CompositeUserName, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
                    Return result
                End If

                ' Row security is checked against ClientID, which is Nothing when the caller
                ' leaves it out.
                userItem = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
                If Not userItem.Success Then
                    result.Finalise(CompositeUserName, Nothing, userItem.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return result
                End If
                If GeneralHelpers.IsEmpty(userItem.Data) Then
                    result.Finalise(CompositeUserName, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
                    Return result

                End If
            End If

            ' Shown only after the checks pass; the outer Finally hides it on every exit,
            ' including the early returns above.
            RENNONOR.ShowDALHourGlass?.Invoke()
            Dim changeLogHelper As New ChangeLogHelper(IsUpdate, False, False)
            Dim oldData As CacheItem = Nothing
            Dim _TaxReturnID As Integer?
            Dim _TaxReturnName As String = Nothing
            Dim old_TaxGiftID As Integer? = Nothing
            Dim _TaxReturnID0 As Integer? = Nothing
            Dim _TSJTypeID As Integer? = Nothing
            Dim _CurrencyID As Integer? = Nothing
            Dim _GiftAmt As Decimal? = Nothing
            Dim _GiftDate As Date? = Nothing
            Dim _GiftDesc As String = Nothing
            Dim _GiftToFromText As String = Nothing
            Dim _GiftReasonText As String = Nothing
            Dim _GiftCorpTypeID As Integer? = Nothing

            ' The old values stay Nothing on an insert, or when the stored row is not found. In
            ' both cases every compared field counts as newly set.
            If HasChangeLog Then
                If IsUpdate Then
                    oldData = RENNONOR.DataLayer.TaxGift.Get(TaxGiftID, WebUID)
                    If Not oldData.Success Then
                        result.Finalise(Nothing, Nothing, oldData.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return result
                    End If
                    If GeneralHelpers.IsNotEmpty(oldData.Data) Then
                        old_TaxGiftID = oldData.Data.Rows(0).Field(Of Integer?)(TaxGift.Fields.TAXGIFTID)
                        _TaxReturnID0 = oldData.Data.Rows(0).Field(Of Integer?)(TaxGift.Fields.TAXRETURNID)
                        _TSJTypeID = oldData.Data.Rows(0).Field(Of Integer?)(TaxGift.Fields.TSJTYPEID)
                        _CurrencyID = oldData.Data.Rows(0).Field(Of Integer?)(TaxGift.Fields.CURRENCYID)
                        _GiftAmt = oldData.Data.Rows(0).Field(Of Decimal?)(TaxGift.Fields.GIFTAMT)
                        _GiftDate = oldData.Data.Rows(0).Field(Of Date?)(TaxGift.Fields.GIFTDATE)
                        _GiftDesc = oldData.Data.Rows(0).Field(Of String)(TaxGift.Fields.GIFTDESC)
                        _GiftToFromText = oldData.Data.Rows(0).Field(Of String)(TaxGift.Fields.GIFTTOFROMTEXT)
                        _GiftReasonText = oldData.Data.Rows(0).Field(Of String)(TaxGift.Fields.GIFTREASONTEXT)
                        _GiftCorpTypeID = oldData.Data.Rows(0).Field(Of Integer?)(TaxGift.Fields.GIFTCORPTYPEID)
                    End If
                End If

                ' Each Compare takes a label and the new and old values. For lookup ids it also
                ' takes the display names fetched for each side, and each lookup runs only when
                ' that side has a value.
                changeLogHelper.Compare("TaxGiftID", TaxGiftID, old_TaxGiftID, Nothing, Nothing, False)
                changeLogHelper.Compare("TaxReturnID", TaxReturnID, _TaxReturnID0, Nothing, Nothing, False)
                changeLogHelper.Compare("Gift Relates To", TSJTypeID, _TSJTypeID, If(TSJTypeID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.TSJType.Get(TSJTypeID, False, WebUID).Data, 0)?.Field(Of String)(TSJType.Fields.TSJTYPENAME), Nothing), If(_TSJTypeID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.TSJType.Get(_TSJTypeID, False, WebUID).Data, 0)?.Field(Of String)(TSJType.Fields.TSJTYPENAME), Nothing), False)
                changeLogHelper.Compare("Currency", CurrencyID, _CurrencyID, If(CurrencyID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.Currency.Get(CurrencyID, False, False, WebUID).Data, 0)?.Field(Of String)(Currency.Fields.CURRENCYCODE), Nothing), If(_CurrencyID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.Currency.Get(_CurrencyID, False, False, WebUID).Data, 0)?.Field(Of String)(Currency.Fields.CURRENCYCODE), Nothing), False)
                changeLogHelper.Compare("Gift Amt", GiftAmt, _GiftAmt, Nothing, Nothing, False)
                changeLogHelper.Compare("Gift Date", GiftDate, _GiftDate, Nothing, Nothing, True)
                changeLogHelper.Compare("Gift Description", GiftDesc, _GiftDesc, Nothing, Nothing, False)
                changeLogHelper.Compare("From Corporatoin", GiftToFromText, _GiftToFromText, Nothing, Nothing, False)
                changeLogHelper.Compare("Reason for Gift", GiftReasonText, _GiftReasonText, Nothing, Nothing, False)
                changeLogHelper.Compare("Corporation or Partnership?", GiftCorpTypeID, _GiftCorpTypeID, If(GiftCorpTypeID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.GiftCorpType.Get(GiftCorpTypeID, WebUID).Data, 0)?.Field(Of String)(GiftCorpType.Fields.GIFTCORPTYPENAME), Nothing), If(_GiftCorpTypeID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.GiftCorpType.Get(_GiftCorpTypeID, WebUID).Data, 0)?.Field(Of String)(GiftCorpType.Fields.GIFTCORPTYPENAME), Nothing), False)
            End If
            ' Opened for this call only and closed in the inner Finally whatever the outcome.
            Dim connX As New Connection
            ' Start time in ticks, passed to Finalise on success and on both error paths.
            Dim startdate As Long = Date.Now.Ticks

            Try
                If Not connX.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(connX.ConnectionError)
                End If
                ' The timeout is read per procedure from the data layer rather than fixed here.
                Dim command = New SqlCommand With {.Connection = connX.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveTaxGift_FromCorp), .CommandText = result.ProcName}

                command.Parameters.AddRange(parameterList.ToArray)
                command.ExecuteNonQuery()

                ' A null id after the call counts as a failure. The thrown exception falls to the
                ' general catch below and is finalised into the result.
                If command.Parameters("@TaxGiftID").Value Is DBNull.Value Then
                    Throw New Exception("No value was returned for TaxGiftID")
                Else
                    result.ReturnValue = DirectCast(command.Parameters("@TaxGiftID").Value, Integer?)
                End If
                ' Outside web mode, the save is also recorded through DBWebCacheExpiry under this
                ' procedure's key.
                If Not RENNONOR.IsWeb Then
                    RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_SaveTaxGift_FromCorp)
                End If
                result.Finalise(CompositeUserName, startdate, Nothing, Nothing, Nothing, False)
            Catch ex As SqlException
                result.Finalise(CompositeUserName, startdate, Nothing, Nothing, ex, False)
            Catch ex As Exception
                result.Finalise(CompositeUserName, startdate, Nothing, ex, Nothing, False)
            Finally
                ' Runs even when the save failed, so related caches are emptied after every
                ' attempt that reaches the database step.
                CacheExpiry.ExpireSaveRelatedCache()
                ' A log entry needs logging enabled, a successful save and at least one changed
                ' field.
                If HasChangeLog AndAlso result.Success AndAlso changeLogHelper.HasChanges Then
                    ' Reloads the saved row by its returned id, reusing oldData, to get the gift's
                    ' full name and its tax return for the log entry.
                    oldData = RENNONOR.DataLayer.TaxGift.Get(result.ReturnValue, WebUID)
                    _TaxReturnID = GeneralHelpers.SafeRows(oldData.Data, 0)?.Field(Of Integer?)(TaxGift.Fields.TAXRETURNID)
                    ' The tax return name is looked up only when the saved row has a tax return
                    ' id.
                    If _TaxReturnID.HasValue Then _TaxReturnName = GeneralHelpers.SafeRows(RENNONOR.DataLayer.TaxReturn_Simple.Get(_TaxReturnID, WebUID).Data, 0)?.Field(Of String)(TaxReturn_Simple.Fields.TAXRETURNFULLNAME)
                    RENNONOR.DataLayer.ChangeLog.Save(Nothing, If(IsUpdate, Constants.Enums.ChangeType.Update, Constants.Enums.ChangeType.Insert), changeLogHelper.ChangeText, result.ReturnValue, GeneralHelpers.SafeRows(oldData.Data, 0)?.Field(Of String)(TaxGift.Fields.GIFTFULLNAME), _TaxReturnID, _TaxReturnName, Constants.Enums.DBChangeLogKey.TaxGift_FromCorp, WebUID, Nothing, Nothing)
                End If
                connX?.CloseConn()
                connX.Dispose()
            End Try
            Return result
        Finally
            ' Pairs with the hourglass shown before the save, including when a check returned
            ' early or an error escaped.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function
#End Region

End Class
End Namespace
