' Saves one paid-alimony record for a tax return through the usp_SaveTaxAlimony_Paid stored
' procedure and reports the outcome in a ProcResult. Save builds the SQL parameters first. When a
' web user ID is given, it then checks the user record, role access and row access, stopping with
' an error result at the first failure. If change logging applies, it reads the stored row before
' the save, compares old and new values, and after a successful save writes one change-log entry.
' Related caches are cleared after every attempt to run the procedure, whether it succeeds or not.
Imports System.Collections.Concurrent
Imports TELRAREL.Common.DAL.Constants.Enums
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Helpers.GeneralHelpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxAlimony_Paid
    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials
        ''' <summary>
        ''' Cached items for this silo, held in a thread-safe collection so concurrent callers can
        ''' add and read entries.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "TaxAlimony_Paid"

        ''' <summary>
        ''' Default indexer: it is True only when exactly one cached item carries the given ID, so
        ''' zero matches or duplicate entries both give False.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Public Function Save(
                TaxAlimonyID As Integer?,
                TaxReturnID As Integer?,
                TSJTypeID As Integer?,
                CurrencyID As Integer?,
                AlimonyAmt As Decimal?,
                AgreementDate As Date?,
                SocialSecurityNo As String,
                WebUID As Integer?,
                Optional ClientID As Integer? = Nothing
        ) As ProcResult

            Dim paramList As New List(Of SqlParameter)
            Dim compositeUserName As String = Nothing
            ' An incoming ID means the row already exists; for example, TaxAlimonyID = Nothing is
            ' an insert and TaxAlimonyID = 42 is an update.
            Dim isUpdate As Boolean = TaxAlimonyID.HasValue
            ' Starts from the global change-log setting, but the user record read below overrides
            ' it whenever a WebUID is supplied.
            Dim hasChangeLog = RENNONOR.HasChangeLog

            ' The activity time is stamped before any check, so even a rejected save counts as
            ' activity.
            RENNONOR.LastActivityDateTime = Date.Now
            Try
                ' InputOutput lets the procedure write back the row ID; on an insert a null goes
                ' in and the new ID comes out.
                paramList.Add(ParameterHelper.CreateParameter("TaxAlimonyID", SqlDbType.Int, ParameterDirection.InputOutput, TaxAlimonyID))
                paramList.Add(ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID))
                paramList.Add(ParameterHelper.CreateParameter("TSJTypeID", SqlDbType.Int, ParameterDirection.Input, TSJTypeID))
                paramList.Add(ParameterHelper.CreateParameter("CurrencyID", SqlDbType.Int, ParameterDirection.Input, CurrencyID))
                paramList.Add(ParameterHelper.CreateParameter("AlimonyAmt", SqlDbType.Decimal, ParameterDirection.Input, AlimonyAmt))
                paramList.Add(ParameterHelper.CreateParameter("AgreementDate", SqlDbType.Date, ParameterDirection.Input, AgreementDate))
                paramList.Add(ParameterHelper.CreateParameter("SocialSecurityNo", SqlDbType.VarChar, ParameterDirection.Input, SocialSecurityNo))
                paramList.Add(ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

                Dim procResult As New ProcResult With {
                    .ProcName = "usp_SaveTaxAlimony_Paid",
                    .RootName = "TaxAlimony_Paid",
                    .Parameters = paramList,
                    .ProcType = ProcType.SAVE
                }

                ' With row security on, a save without a user ID is refused before the procedure
                ' runs; the final True argument carries that outcome into Finalise.
                If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                    procResult.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                    Return procResult
                End If

                If WebUID IsNot Nothing Then
                    ' Reads the user's security record; row 0 supplies the composite user name
                    ' used in every later result and the user's own change-log flag.
                    Dim Cache = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                    If Not Cache.Success Then
                        procResult.Finalise(compositeUserName, Nothing, Cache.ExtendedErrorMessage)
                        Return procResult
                    End If
                    compositeUserName = Cache.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                    hasChangeLog = Cache.Data.Rows(0).Field(Of Boolean)(DBUser_DALSecurity.Fields.HASCHANGELOG)

                    ' The second check uses the user's role ID from the same row; an empty result
                    ' means the role lacks full access and the save is refused.
                    Cache = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, Cache.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))
                    If Not Cache.Success Then
                        procResult.Finalise(compositeUserName, Nothing, Cache.ExtendedErrorMessage)
                        Return procResult
                    End If
                    If Cache.Data.IsEmpty Then
                        procResult.Finalise(compositeUserName, Nothing, "The current user does not have role security permission to edit this data")
                        Return procResult
                    End If

                    ' The third check requires row-level access for the given client and user; an
                    ' empty result also refuses the save.
                    Cache = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
                    If Not Cache.Success Then
                        procResult.Finalise(compositeUserName, Nothing, Cache.ExtendedErrorMessage)
                        Return procResult
                    End If
                    If Cache.Data.IsEmpty Then
                        procResult.Finalise(compositeUserName, Nothing, "The current user does not have row security permission to edit this data")
                        Return procResult
                    End If
                End If

                ' The hourglass is shown only once every permission check has passed.
                RENNONOR.ShowDALHourGlass?.Invoke()
                ' Collects field-by-field differences; its isUpdate flag matches whether original
                ' values were loaded.
                Dim cLog As New ChangeLogHelper(isUpdate, False, False)

                Dim origCache As CacheItem = Nothing

                Dim newTaxReturnID As Integer? = Nothing
                Dim taxReturnFullName As String = Nothing

                Dim TaxAlimonyIDOrig As Integer? = Nothing
                Dim TaxReturnIDOrig As Integer? = Nothing

                Dim TSJTypeIDOrig As Integer? = Nothing
                Dim CurrencyIDOrig As Integer? = Nothing
                Dim AlimonyAmtOrig As Decimal? = Nothing
                Dim AgreementDateOrig As Date? = Nothing
                Dim SocialSecurityNoOrig As String = Nothing

                ' The original values stay Nothing on an insert or when the row is not found, so
                ' each comparison then runs against empty values.
                If hasChangeLog Then
                    If isUpdate Then
                        origCache = RENNONOR.DataLayer.TaxAlimony.Get(TaxAlimonyID, WebUID)
                        If Not origCache.Success Then
                            procResult.Finalise(Nothing, Nothing, origCache.ExtendedErrorMessage)
                            Return procResult
                        End If
                        If origCache.Data.IsNotEmpty Then
                            TaxAlimonyIDOrig = origCache.Data.Rows(0).Field(Of Integer?)(TaxAlimony.Fields.TAXALIMONYID)
                            TaxReturnIDOrig = origCache.Data.Rows(0).Field(Of Integer?)(TaxAlimony.Fields.TAXRETURNID)
                            TSJTypeIDOrig = origCache.Data.Rows(0).Field(Of Integer?)(TaxAlimony.Fields.TSJTYPEID)
                            CurrencyIDOrig = origCache.Data.Rows(0).Field(Of Integer?)(TaxAlimony.Fields.CURRENCYID)
                            AlimonyAmtOrig = origCache.Data.Rows(0).Field(Of Decimal?)(TaxAlimony.Fields.ALIMONYAMT)
                            AgreementDateOrig = origCache.Data.Rows(0).Field(Of Date?)(TaxAlimony.Fields.AGREEMENTDATE)
                            SocialSecurityNoOrig = origCache.Data.Rows(0).Field(Of String)(TaxAlimony.Fields.SOCIALSECURITYNO)
                        End If
                    End If

                    cLog.Compare(NameOf(TaxAlimonyID), TaxAlimonyID, TaxAlimonyIDOrig)
                    cLog.Compare(NameOf(TaxReturnID), TaxReturnID, TaxReturnIDOrig)
                    ' Besides the raw IDs, each lookup passes readable names (the TSJ type name or
                    ' the currency code), so the log shows names rather than numbers; a missing
                    ' lookup row yields Nothing through SafeRows.
                    cLog.Compare("Paid By", TSJTypeID, TSJTypeIDOrig,
                                 If(TSJTypeID.HasValue, RENNONOR.DataLayer.TSJType.Get(TSJTypeID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(TSJType.Fields.TSJTYPENAME), Nothing),
                                 If(TSJTypeIDOrig.HasValue, RENNONOR.DataLayer.TSJType.Get(TSJTypeIDOrig, False, WebUID).Data.SafeRows(0)?.Field(Of String)(TSJType.Fields.TSJTYPENAME), Nothing))
                    cLog.Compare("Currency", CurrencyID, CurrencyIDOrig,
                                 If(CurrencyID.HasValue, RENNONOR.DataLayer.Currency.Get(CurrencyID, False, False, WebUID).Data.SafeRows(0)?.Field(Of String)(Currency.Fields.CURRENCYCODE), Nothing),
                                 If(CurrencyIDOrig.HasValue, RENNONOR.DataLayer.Currency.Get(CurrencyIDOrig, False, False, WebUID).Data.SafeRows(0)?.Field(Of String)(Currency.Fields.CURRENCYCODE), Nothing))
                    cLog.Compare("Alimony Amt", AlimonyAmt, AlimonyAmtOrig)
                    cLog.Compare("Agreement Date", AgreementDate, AgreementDateOrig, , , True)
                    cLog.Compare("Recipent SSN", SocialSecurityNo, SocialSecurityNoOrig)

                End If

                ' A failed open throws, which sends the error to the general exception handler and
                ' still reaches the Finally cleanup.
                Dim conn As New Connection
                Dim startTick = Date.Now.Ticks

                Try
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
                    ' The timeout comes from per-procedure settings, and the command text is taken
                    ' from the ProcResult so both stay in step.
                    Dim Command As New SqlCommand With {
                        .Connection = conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveTaxAlimony_Paid),
                        .CommandText = procResult.ProcName
                    }
                    Command.Parameters.AddRange(paramList.ToArray)
                    Command.ExecuteNonQuery()
                    ' A successful call must return an ID; a DBNull is turned into an exception so
                    ' the result is marked as failed instead of carrying an empty ID.
                    If Command.Parameters("@TaxAlimonyID").Value Is DBNull.Value Then Throw New Exception("No value was returned for TaxAlimonyID")
                    procResult.ReturnValue = DirectCast(Command.Parameters("@TaxAlimonyID").Value, Integer?)
                    ' Outside the web host, the save also records a web cache expiry for this
                    ' procedure so web-side caches can be refreshed.
                    If Not RENNONOR.IsWeb Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_SaveTaxAlimony_Paid)
                    procResult.Finalise(compositeUserName, startTick)
                Catch ex As SqlException
                    ' SQL errors are handed to Finalise in a separate slot from other exceptions.
                    procResult.Finalise(compositeUserName, startTick, Nothing, Nothing, ex)
                Catch ex As Exception
                    procResult.Finalise(compositeUserName, startTick, Nothing, ex)
                Finally
                    ' Runs on success and failure alike, so no stale lists survive an attempted
                    ' save.
                    CacheExpiry.ExpireSaveRelatedCache()

                    ' The change log is written only after a successful save that changed
                    ' something; the saved row is re-read so the entry uses the ID and names as
                    ' now stored.
                    If hasChangeLog AndAlso procResult.Success Then
                        If cLog.HasChanges Then

                            Dim newTaxAlimonyCache = RENNONOR.DataLayer.TaxAlimony.Get(procResult.ReturnValue, WebUID)

                            newTaxReturnID = newTaxAlimonyCache.Data.SafeRows(0)?.Field(Of Integer?)(TaxAlimony.Fields.TAXRETURNID)
                            If newTaxReturnID IsNot Nothing Then
                                taxReturnFullName = RENNONOR.DataLayer.TaxReturn_Simple.Get(newTaxReturnID, WebUID).Data.SafeRows(0)?.Field(Of String)(TaxReturn_Simple.Fields.TAXRETURNFULLNAME)
                            End If

                            ' The action code is 2 for an update and 1 for an insert; the record
                            ' ID is the returned ID, which on an insert is the new row's ID.
                            RENNONOR.DataLayer.ChangeLog.Save(
                                Nothing,
                                If(isUpdate, 2, 1),
                                cLog.ChangeText,
                                procResult.ReturnValue,
                                newTaxAlimonyCache.Data.SafeRows(0)?.Field(Of String)(TaxAlimony.Fields.ALIMONYFULLNAME),
                                newTaxReturnID,
                                taxReturnFullName,
                                Constants.Enums.DBChangeLogKey.TaxAlimony_Paid,
                                WebUID,
                                Nothing,
                                Nothing
                            )
                        End If
                    End If

                    ' The connection is closed and disposed on every exit path from the inner
                    ' block.
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()

                End Try
                Return procResult
            Finally
                ' This outer Finally runs on every exit, including the early security returns made
                ' before the hourglass was shown.
                RENNONOR.HideDALHourGlass?.Invoke()

            End Try
        End Function


    End Class
End Namespace
