' Saves one US tax dividend record through the usp_SaveTaxDividend_US stored procedure and returns
' a ProcResult describing the outcome. When a WebUID is supplied, Save first checks the user's
' record, role access and row access, and stops at the first check that fails. When change logging
' is on, it reads the old row, compares each field with the new value, and writes a change-log
' entry after a successful save. Whatever the outcome, the cache items of related data sets are
' cleared through CacheExpiry, and the database connection is closed.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.DAL.Constants.Enums
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxDividend_US
    Public Class API
        ''' <summary>
        ''' Server, database and login details used to open the connection for the save.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials

        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "TaxDividend_US"

        ''' <summary>
        ''' True only when exactly one cached item has this ID; no match, or a duplicate ID, gives
        ''' False.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return (From item As CacheItem In Me.CacheItemList
                        Where item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub
        Public Function Save(TaxDividendID As Integer?, TaxReturnID As Integer?, PayerName As String,
                  TSJTypeID As Integer?, DividendAmt As Decimal?, TaxAmt As Decimal?, Optional WebUID As Integer? = Nothing, Optional ClientID As Integer? = Nothing) As ProcResult
            ' Declare a ProcResult
            Dim sqlParameters As New List(Of SqlParameter)
            Dim procResult As ProcResult

            ' Stays Nothing unless a WebUID is supplied and its user lookup succeeds; it is passed
            ' to every Finalise call after that point.
            Dim UserCompositeName As String = Nothing

            ' A supplied ID means an update; Nothing means an insert, and the procedure fills the
            ' ID through the InputOutput parameter.
            Dim isExisting As Boolean = TaxDividendID IsNot Nothing
            ' Default change-log switch; when a WebUID is given it is replaced by that user's own
            ' HASCHANGELOG flag.
            Dim diaryEvent As Boolean = RENNONOR.HasChangeLog

            RENNONOR.LastActivityDateTime = Now

            Try
                '********************************
                '   Build the Parameter List
                '********************************
                sqlParameters.Add(ParameterHelper.CreateParameter("TaxDividendID", SqlDbType.Int, ParameterDirection.InputOutput, TaxDividendID))
                sqlParameters.Add(ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID))
                sqlParameters.Add(ParameterHelper.CreateParameter("PayerName", SqlDbType.VarChar, ParameterDirection.Input, PayerName))
                sqlParameters.Add(ParameterHelper.CreateParameter("TSJTypeID", SqlDbType.Int, ParameterDirection.Input, TSJTypeID))
                sqlParameters.Add(ParameterHelper.CreateParameter("DividendAmt", SqlDbType.Decimal, ParameterDirection.Input, DividendAmt))
                sqlParameters.Add(ParameterHelper.CreateParameter("TaxAmt", SqlDbType.Decimal, ParameterDirection.Input, TaxAmt))
                sqlParameters.Add(ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))


                ' Tell the procedure result the name of the Stored Procedure
                procResult = New ProcResult With {
                    .ProcName = "usp_SaveTaxDividend_US",
                    .RootName = "TaxDividend_US",
                    .Parameters = sqlParameters,
                    .ProcType = ProcType.SAVE
                }

                ' With row security on and no user to check, Save returns before touching the
                ' database; this is the only Finalise call that passes True as its last argument.
                If RENNONOR.IsRowSecurity AndAlso WebUID Is Nothing Then
                    procResult.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                    Return procResult
                End If

                ' Three checks in a fixed order: the user must exist, the user's role must return
                ' full-access data, and row security must return data for ClientID. A failed call
                ' returns its error message, and an empty result returns a permission message.
                If WebUID IsNot Nothing Then
                    Dim DBUserResult As CacheItem

                    DBUserResult = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                    If Not DBUserResult.Success Then
                        procResult.Finalise(UserCompositeName, Nothing, DBUserResult.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return procResult
                    End If

                    UserCompositeName = DBUserResult.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                    diaryEvent = DBUserResult.Data.Rows(0).Field(Of Boolean)(DBUser_DALSecurity.Fields.HASCHANGELOG) ' override the API setting with the User setting

                    DBUserResult = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, DBUserResult.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))
                    If Not DBUserResult.Success Then
                        procResult.Finalise(UserCompositeName, Nothing, DBUserResult.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return procResult
                    End If

                    If GeneralHelpers.IsEmpty(DBUserResult.Data) Then
                        procResult.Finalise(UserCompositeName, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
                        Return procResult
                    End If

                    DBUserResult = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
                    If Not DBUserResult.Success Then
                        procResult.Finalise(UserCompositeName, Nothing, DBUserResult.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return procResult
                    End If

                    If GeneralHelpers.IsEmpty(DBUserResult.Data) Then
                        procResult.Finalise(UserCompositeName, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
                        Return procResult
                    End If
                End If

                ' Shown only after the permission checks, but the outer Finally hides it on every
                ' exit, including the early returns above.
                RENNONOR.ShowDALHourGlass?.Invoke()

                ' might as well set loggingObject here. not like it's more code or anything.
                Dim logging As New ChangeLogHelper(isExisting, False, False)

                '***************************************
                '   Get All the old data to compare
                '***************************************

                Dim dataResult As CacheItem = Nothing

                ' Old values start as Nothing, so a new record, or a row deleted since the caller
                ' read it, is compared against Nothing and every supplied value counts as a
                ' change.
                Dim LogTaxReturnID As System.Nullable(Of Integer) = Nothing
                Dim LogTaxReturnFullName As String = Nothing
                Dim OldTaxDividendID As System.Nullable(Of Integer) = Nothing
                Dim OldTaxReturnID As System.Nullable(Of Integer) = Nothing
                Dim OldPayerName As String = Nothing
                Dim OldTSJTypeID As System.Nullable(Of Integer) = Nothing
                Dim OldDividendAmt As System.Nullable(Of Decimal) = Nothing
                Dim OldTaxAmt As System.Nullable(Of Decimal) = Nothing


                If diaryEvent Then
                    '   do we need to get the old data for the record
                    If isExisting Then

                        ' The current row is read before the save so the comparison uses the
                        ' values the save will replace.
                        dataResult = RENNONOR.DataLayer.TaxDividend.Get(TaxDividendID, WebUID)
                        ' remember just because the Success flag is set doesn't mean we got a row!

                        If Not dataResult.Success Then
                            procResult.Finalise(Nothing, Nothing, dataResult.ExtendedErrorMessage, Nothing, Nothing, False)
                            Return procResult
                        End If

                        If GeneralHelpers.IsNotEmpty(dataResult.Data) Then
                            ' the other option is that the data could have been deleted in between, we got no data and everything is OK
                            ' so we only do this if the logging is on AND we actually TAKE A LOG! 
                            OldTaxDividendID = dataResult.Data.Rows(0).Field(Of System.Nullable(Of Integer))(TaxDividend.Fields.TAXDIVIDENDID)
                            OldTaxReturnID = dataResult.Data.Rows(0).Field(Of System.Nullable(Of Integer))(TaxDividend.Fields.TAXRETURNID)
                            OldPayerName = dataResult.Data.Rows(0).Field(Of String)(TaxDividend.Fields.PAYERNAME)
                            OldTSJTypeID = dataResult.Data.Rows(0).Field(Of System.Nullable(Of Integer))(TaxDividend.Fields.TSJTYPEID)
                            OldDividendAmt = dataResult.Data.Rows(0).Field(Of System.Nullable(Of Decimal))(TaxDividend.Fields.DIVIDENDAMT)
                            OldTaxAmt = dataResult.Data.Rows(0).Field(Of System.Nullable(Of Decimal))(TaxDividend.Fields.TAXAMT)
                        End If
                    End If

                    ' just log the changes instead of the core change
                    '   if its an addnew we put in the new values else we put in the changes
                    logging.Compare("TaxDividendID", TaxDividendID, OldTaxDividendID, Nothing, Nothing, False)
                    logging.Compare("TaxReturnID", TaxReturnID, OldTaxReturnID, Nothing, Nothing, False)
                    logging.Compare("Payer Name", PayerName, OldPayerName, Nothing, Nothing, False)
                    ' Besides the IDs, the TSJ type names are looked up for display; SafeRows with
                    ' ?. yields Nothing when no type row comes back.
                    logging.Compare("Recipent", TSJTypeID, OldTSJTypeID,
                                    If(TSJTypeID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.TSJType.Get(TSJTypeID, False, WebUID).Data, 0)?.Field(Of String)(TSJType.Fields.TSJTYPENAME), Nothing),
                                    If(OldTSJTypeID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.TSJType.Get(OldTSJTypeID, False, WebUID).Data, 0)?.Field(Of String)(TSJType.Fields.TSJTYPENAME), Nothing),
                                    False)
                    logging.Compare("Dividend Amt", DividendAmt, OldDividendAmt, Nothing, Nothing, False)
                    logging.Compare("Tax Withheld", TaxAmt, OldTaxAmt, Nothing, Nothing, False)
                End If

                '*************************
                '   Run the Save Process
                '*************************
                Dim dbConnection As New Connection
                ' Start time in ticks, passed to Finalise on every outcome of the save.
                Dim procResultStart As Long = Date.Now.Ticks

                Try
                    ' A failed open becomes an exception carrying the connection error, which the
                    ' general handler below records in the result.
                    If Not dbConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(dbConnection.ConnectionError)
                    End If

                    Dim dbCommand As New SqlCommand With {
                        .Connection = dbConnection.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveTaxDividend_US),
                        .CommandText = procResult.ProcName
                    }

                    ' These are the same parameter objects held in procResult.Parameters, so the
                    ' output value of TaxDividendID can be read back from the command after
                    ' execution.
                    dbCommand.Parameters.AddRange(sqlParameters.ToArray)

                    dbCommand.ExecuteNonQuery()

                    ' Get the Out Parameter value for the ID of the new record. Our main new record return is always this or the exception
                    If dbCommand.Parameters("@TaxDividendID").Value Is DBNull.Value Then
                        ' A DBNull output ID is treated as a failed save, even when the procedure
                        ' raised no error.
                        Throw New Exception("No value was returned for TaxDividendID")
                    End If

                    ' For an insert this is the newly created ID; for an update it is the ID that
                    ' was passed in.
                    procResult.ReturnValue = CType(dbCommand.Parameters("@TaxDividendID").Value, Integer?)

                    ' trigger off DBWebCacheExpiry.DateExpired for the next 'DataLayer.PollWebCache' run ...
                    If Not RENNONOR.IsWeb Then
                        ' Only non-web processes record the expiry, which a later web cache poll
                        ' picks up.
                        RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_SaveTaxDividend_US)
                    End If

                    procResult.Finalise(UserCompositeName, procResultStart, Nothing, Nothing, Nothing, False)
                    ' END OF MAIN SAVE METHOD LOGIC ============================================================

                Catch ex1 As SqlException
                    ' SQL errors and all other errors go to different argument positions of
                    ' Finalise.
                    procResult.Finalise(UserCompositeName, procResultStart, Nothing, Nothing, ex1, False)
                Catch ex2 As System.Exception
                    procResult.Finalise(UserCompositeName, procResultStart, Nothing, ex2, Nothing, False)
                Finally
                    ' Runs in Finally, so the related caches are cleared after a failed save as
                    ' well as a successful one.
                    CacheExpiry.ExpireSaveRelatedCache()


                    ' A log entry is written only if logging is on, the save succeeded and at
                    ' least one compared field changed. The saved row is read again by its
                    ' returned ID to get its full name and parent tax return.
                    If diaryEvent AndAlso procResult.Success AndAlso logging.HasChanges Then
                        Dim newDataResult As CacheItem = RENNONOR.DataLayer.TaxDividend.Get(procResult.ReturnValue, WebUID)

                        LogTaxReturnID = GeneralHelpers.SafeRows(newDataResult.Data, 0)?.Field(Of System.Nullable(Of Integer))(TaxDividend.Fields.TAXRETURNID)

                        If LogTaxReturnID IsNot Nothing Then
                            LogTaxReturnFullName = GeneralHelpers.SafeRows(RENNONOR.DataLayer.TaxReturn_Simple.Get(LogTaxReturnID, WebUID).Data, 0)?.Field(Of String)(TaxReturn_Simple.Fields.TAXRETURNFULLNAME)
                        End If

                        ' The action code is 2 for an update and 1 for an insert, taken from
                        ' isExisting.
                        RENNONOR.DataLayer.ChangeLog.Save(Nothing, If(isExisting, 2, 1), logging.ChangeText, procResult.ReturnValue, GeneralHelpers.SafeRows(newDataResult.Data, 0)?.Field(Of String)(TaxDividend.Fields.TAXDIVIDENDFULLNAME), LogTaxReturnID, LogTaxReturnFullName, Constants.Enums.DBChangeLogKey.TaxDividend_US, WebUID, Nothing, Nothing)
                    End If

                    ' The connection is closed and then disposed on every path through the save.
                    If dbConnection IsNot Nothing Then dbConnection.CloseConn()
                    ' dispose to match open
                    dbConnection.Dispose()
                End Try
            Finally
                ' Runs on every exit from the outer Try.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

            ' The result state was set by whichever Finalise call ran last.
            Return procResult
        End Function

    End Class
End Namespace
