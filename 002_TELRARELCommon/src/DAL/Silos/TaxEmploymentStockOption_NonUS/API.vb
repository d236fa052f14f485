Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxEmploymentStockOption_NonUS

    ''' <summary>
    ''' Data-access entry point for the TaxEmploymentStockOption_NonUS silo; it holds the
    ''' credentials that Save uses to open its own connection.
    ''' </summary>
    Public Class API

        ''' <summary>
        ''' Passed in through the constructor and read only when Save opens its connection, so a
        ''' server, database or login change takes effect per instance.
        ''' </summary>
        Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

        ''' <summary>
        ''' Items are only read here, by CacheExists.
        ''' </summary>
        Friend Property CacheItemList As New Collections.Concurrent.BlockingCollection(Of DAL.Framework.CacheItem)
        Friend Property CacheName As String = "TaxEmploymentStockOption_NonUS"


#Region " Properties "

        ''' <summary>
        ''' True only when exactly one cached item has this id; no match or a duplicate id both give
        ''' False.
        ''' </summary>
        Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return (
                    From item In Me.CacheItemList
                    Where item.CacheItemID = id
                    ).Count = 1
            End Get
        End Property


#End Region '


#Region " Constructors "

        Public Sub New(appDbCredentials As Framework.AppDBCredentials)
            MyBase.New()

            _appDbCredentials = appDbCredentials

        End Sub

#End Region '


#Region " Standard "

        ''' <summary>
        ''' Saves one stock-option row through usp_SaveTaxEmploymentStockOption_NonUS and returns a
        ''' ProcResult. With a WebUID it first checks the user, then role security, then row
        ''' security. It snapshots the stored values for the change log, runs the procedure, and
        ''' reads the saved ID back into ReturnValue. On success with changes it writes a change-log
        ''' entry. Every early exit calls Finalise on Result before returning it.
        ''' </summary>
        Public Function Save(
                            TaxEmploymentStockOptionID As Integer?,
                            TaxEmployerID As Integer?,
                            CompensationTypeID As Integer?,
                            OtherCompensationTypeName As String,
                            GrantDate As Date?,
                            ExerciseDate As Date?,
                            CurrencyID As Integer?,
                            GrantPrice As Decimal?,
                            ExercisePrice As Decimal?,
                            WebUID As Integer?,
                            NoOfShares As Decimal?,
                            VestDate As Date?,
                            Optional ClientID As Integer? = Nothing
                            ) As DAL.Framework.ProcResult

            Dim Result As Framework.ProcResult
            Dim Params As New List(Of SqlParameter)
            Dim RV As String = Nothing
            ' A present ID means an update of that row; Nothing means an insert, with the new ID
            ' coming back through the InputOutput parameter.
            Dim SaveIsEdit As Boolean = TaxEmploymentStockOptionID.HasValue
            ' Starts from the global setting but is replaced by the user's own flag when a WebUID
            ' is supplied.
            Dim HasChangeLog As Boolean = RENNONOR.HasChangeLog
            Dim TaxReturnID As Integer?

            ' Stamped before any check, so even a save refused by security counts as activity.
            RENNONOR.LastActivityDateTime = Date.Now

            Try

                ' InputOutput so the procedure can hand back the ID of the inserted or updated
                ' row; it is read after ExecuteNonQuery.
                Params.Add(Helpers.ParameterHelper.CreateParameter("TaxEmploymentStockOptionID", SqlDbType.Int, ParameterDirection.InputOutput, TaxEmploymentStockOptionID))
                Params.Add(Helpers.ParameterHelper.CreateParameter("TaxEmployerID", SqlDbType.Int, ParameterDirection.Input, TaxEmployerID))
                Params.Add(Helpers.ParameterHelper.CreateParameter("CompensationTypeID", SqlDbType.Int, ParameterDirection.Input, CompensationTypeID))
                ' ClientID is not sent to the procedure; it is only used for the row-security
                ' lookup.
                Params.Add(Helpers.ParameterHelper.CreateParameter("OtherCompensationTypeName", SqlDbType.VarChar, ParameterDirection.Input, OtherCompensationTypeName))
                Params.Add(Helpers.ParameterHelper.CreateParameter("GrantDate", SqlDbType.Date, ParameterDirection.Input, GrantDate))
                Params.Add(Helpers.ParameterHelper.CreateParameter("ExerciseDate", SqlDbType.Date, ParameterDirection.Input, ExerciseDate))
                Params.Add(Helpers.ParameterHelper.CreateParameter("CurrencyID", SqlDbType.Int, ParameterDirection.Input, CurrencyID))
                Params.Add(Helpers.ParameterHelper.CreateParameter("GrantPrice", SqlDbType.Decimal, ParameterDirection.Input, GrantPrice))
                Params.Add(Helpers.ParameterHelper.CreateParameter("ExercisePrice", SqlDbType.Decimal, ParameterDirection.Input, ExercisePrice))
                Params.Add(Helpers.ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))
                Params.Add(Helpers.ParameterHelper.CreateParameter("NoOfShares", SqlDbType.Decimal, ParameterDirection.Input, NoOfShares))
                Params.Add(Helpers.ParameterHelper.CreateParameter("VestDate", SqlDbType.Date, ParameterDirection.Input, VestDate))

                ' Created before the security checks so each early exit can Finalise and return
                ' it.
                Result = New DAL.Framework.ProcResult With {
                    .ProcName = "usp_SaveTaxEmploymentStockOption_NonUS",
                    .RootName = "TaxEmploymentStockOption_NonUS",
                    .Parameters = Params,
                    .ProcType = Constants.Enums.ProcType.SAVE
                }

                'RS
                If RENNONOR.IsRowSecurity Then
                    ' With row security on, a save without a WebUID ends here with no database
                    ' call; its final Finalise argument is True, unlike the other exits.
                    If Not WebUID.HasValue Then
                        Result.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                        Return Result
                    End If
                End If


                'web/desktop
                If WebUID.HasValue Then
                    ' Loads the user record; if the lookup fails, the save stops.
                    Dim cresult = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                    If Not cresult.Success Then
                        Result.Finalise(RV, Nothing, cresult.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return Result
                    End If
                    ' RV is passed to every later Finalise on this path, so the result records
                    ' which user did the save.
                    RV = cresult.Data.Rows(0).Field(Of String)(Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                    HasChangeLog = cresult.Data.Rows(0).Field(Of Boolean)(Silos.DBUser_DALSecurity.Fields.HASCHANGELOG)

                    'ensure user has ROLE permission to edit this data
                    cresult = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, cresult.Data.Rows(0).Field(Of Integer)(Silos.DBUser_DALSecurity.Fields.USERROLEID))
                    ' The role check uses the fixed id 561 with the user's role id; a failed call
                    ' and an empty result both refuse the save, each with its own message.
                    If Not cresult.Success Then
                        Result.Finalise(RV, Nothing, cresult.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return Result
                    End If
                    If GeneralHelpers.IsEmpty(cresult.Data) Then
                        Result.Finalise(RV, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
                        Return Result
                    End If

                    ' Checks row security for this client and user; ClientID may be Nothing, and
                    ' an empty result refuses the save.
                    cresult = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
                    If Not cresult.Success Then
                        Result.Finalise(RV, Nothing, cresult.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return Result
                    End If
                    If GeneralHelpers.IsEmpty(cresult.Data) Then
                        Result.Finalise(RV, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
                        Return Result
                    End If

                End If


                'prelim
                RENNONOR.ShowDALHourGlass?.Invoke()

                'changelog
                Dim cLog As New Helpers.ChangeLogHelper(SaveIsEdit, False, False)
                ' These locals stay Nothing for an insert, or when the stored row is not found, so
                ' every supplied field is compared against Nothing.
                Dim cresultChild As DAL.Framework.CacheItem
                Dim dRowChild As String
                Dim OCTaxEmploymentStockOptionID As Integer?
                Dim OCTaxEmployerID As Integer?
                Dim OCCompensationTypeID As Integer?
                Dim OCOtherCompensationTypeName As String
                Dim OCGrantDate As Date?
                Dim OCExerciseDate As Date?
                Dim OCCurrencyID As Integer?
                Dim OCGrantPrice As Decimal?
                Dim OCExercisePrice As Decimal?
                Dim OCNoOfShares As Decimal?
                Dim OCVestDate As Date?

                ' The old values are read before the procedure runs; once it has run, the stored
                ' row would already hold the new values.
                If HasChangeLog Then

                    If SaveIsEdit Then

                        cresultChild = RENNONOR.DataLayer.TaxEmploymentStockOption.Get(TaxEmploymentStockOptionID, WebUID)
                        If Not cresultChild.Success Then
                            Result.Finalise(Nothing, Nothing, cresultChild.ExtendedErrorMessage, Nothing, Nothing, False)
                            Return Result
                        End If
                        ' If the row is missing, the old values stay Nothing rather than the save
                        ' failing.
                        If GeneralHelpers.IsNotEmpty(cresultChild.Data) Then

                            OCTaxEmploymentStockOptionID = cresultChild.Data.Rows(0).Field(Of Integer?)(Silos.TaxEmploymentStockOption.Fields.TAXEMPLOYMENTSTOCKOPTIONID)
                            OCTaxEmployerID = cresultChild.Data.Rows(0).Field(Of Integer?)(Silos.TaxEmploymentStockOption.Fields.TAXEMPLOYERID)
                            OCCompensationTypeID = cresultChild.Data.Rows(0).Field(Of Integer?)(Silos.TaxEmploymentStockOption.Fields.COMPENSATIONTYPEID)
                            OCOtherCompensationTypeName = cresultChild.Data.Rows(0).Field(Of String)(Silos.TaxEmploymentStockOption.Fields.OTHERCOMPENSATIONTYPENAME)
                            OCGrantDate = cresultChild.Data.Rows(0).Field(Of Date?)(Silos.TaxEmploymentStockOption.Fields.GRANTDATE)
                            OCExerciseDate = cresultChild.Data.Rows(0).Field(Of Date?)(Silos.TaxEmploymentStockOption.Fields.EXERCISEDATE)
                            OCCurrencyID = cresultChild.Data.Rows(0).Field(Of Integer?)(Silos.TaxEmploymentStockOption.Fields.CURRENCYID)
                            OCGrantPrice = cresultChild.Data.Rows(0).Field(Of Decimal?)(Silos.TaxEmploymentStockOption.Fields.GRANTPRICE)
                            OCExercisePrice = cresultChild.Data.Rows(0).Field(Of Decimal?)(Silos.TaxEmploymentStockOption.Fields.EXERCISEPRICE)
                            OCNoOfShares = cresultChild.Data.Rows(0).Field(Of Decimal?)(Silos.TaxEmploymentStockOption.Fields.NOOFSHARES)
                            OCVestDate = cresultChild.Data.Rows(0).Field(Of Date?)(Silos.TaxEmploymentStockOption.Fields.VESTDATE)
                        End If
                    End If
                    ' The ID is compared first; the remaining fields use readable labels, and only
                    ' the date comparisons pass True as the final argument.
                    cLog.Compare("TaxEmploymentStockOptionID", TaxEmploymentStockOptionID, OCTaxEmploymentStockOptionID, Nothing, Nothing, False)
                    ' Both the new and the old employer IDs are resolved to names by separate
                    ' lookups; SafeRows with ?. gives Nothing when no row comes back, so a missing
                    ' employer records no name.
                    cLog.Compare("Employer", TaxEmployerID, OCTaxEmployerID, If(TaxEmployerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.TaxEmployer.Get(TaxEmployerID, WebUID).Data, 0)?.Field(Of String)(Silos.TaxEmployer.Fields.EMPLOYERNAME), Nothing), If(OCTaxEmployerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.TaxEmployer.Get(OCTaxEmployerID, WebUID).Data, 0)?.Field(Of String)(Silos.TaxEmployer.Fields.EMPLOYERNAME), Nothing), False)
                    cLog.Compare("Compensation Type", CompensationTypeID, OCCompensationTypeID, If(CompensationTypeID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.CompensationType.Get(CompensationTypeID, WebUID).Data, 0)?.Field(Of String)(Silos.CompensationType.Fields.COMPENSATIONTYPENAME), Nothing), If(OCCompensationTypeID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.CompensationType.Get(OCCompensationTypeID, WebUID).Data, 0)?.Field(Of String)(Silos.CompensationType.Fields.COMPENSATIONTYPENAME), Nothing), False)
                    cLog.Compare("Other Description", OtherCompensationTypeName, OCOtherCompensationTypeName, Nothing, Nothing, False)
                    cLog.Compare("Grant Date", GrantDate, OCGrantDate, Nothing, Nothing, True)
                    cLog.Compare("Exercise Date", ExerciseDate, OCExerciseDate, Nothing, Nothing, True)
                    ' Currency is shown by its code rather than its ID, looked up once for the new
                    ' value and once for the old.
                    cLog.Compare("Currency", CurrencyID, OCCurrencyID, If(CurrencyID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.Currency.Get(CurrencyID, False, False, WebUID).Data, 0)?.Field(Of String)(Silos.Currency.Fields.CURRENCYCODE), Nothing), If(OCCurrencyID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.Currency.Get(OCCurrencyID, False, False, WebUID).Data, 0)?.Field(Of String)(Silos.Currency.Fields.CURRENCYCODE), Nothing), False)
                    cLog.Compare("Grant Price", GrantPrice, OCGrantPrice, Nothing, Nothing, False)
                    cLog.Compare("Exercise Price", ExercisePrice, OCExercisePrice, Nothing, Nothing, False)
                    cLog.Compare("No of Shares", NoOfShares, OCNoOfShares, Nothing, Nothing, False)
                    cLog.Compare("Vest Date", VestDate, OCVestDate, Nothing, Nothing, True)
                End If

                'save
                Dim Conn As New DAL.Framework.Connection()
                ' The start tick count goes to every Finalise below, whether the save succeeds or
                ' fails.
                Dim t As Long = Date.Now.Ticks

                Try

                    ' A failed open is turned into an exception so the generic catch finalises it
                    ' as a failure.
                    If Not Conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(Conn.ConnectionError)
                    End If

                    ' The timeout is looked up per procedure, not taken from a fixed value.
                    Dim SQL As New SqlCommand() With {
                        .Connection = Conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveTaxEmploymentStockOption_NonUS),
                        .CommandText = Result.ProcName
                    }
                    ' The same parameter objects are added to the command, so the output value of
                    ' the ID can be read from it after execution.
                    SQL.Parameters.AddRange(Params.ToArray)

                    SQL.ExecuteNonQuery()

                    ' A null ID after execution is treated as a failed save, even if the procedure
                    ' raised no error.
                    If SQL.Parameters("@TaxEmploymentStockOptionID").Value Is DBNull.Value Then
                        Throw New Exception("No value was returned for TaxEmploymentStockOptionID")
                    Else
                        ' For an edit this is normally the same ID that was passed in; for an
                        ' insert it is the new row's ID.
                        Result.ReturnValue = CType(SQL.Parameters("@TaxEmploymentStockOptionID").Value, Integer?)
                    End If

                    'expire related items
                    If Not RENNONOR.IsWeb Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_SaveTaxEmploymentStockOption_NonUS)
                    ' Success is finalised only after the ID is read and the cache expiry is
                    ' recorded, so a throw in either step lands in the catch instead.
                    Result.Finalise(RV, t, Nothing, Nothing, Nothing, False)


                Catch ex As SqlException
                    ' SQL errors go in a different Finalise argument than other exceptions.
                    Result.Finalise(RV, t, Nothing, Nothing, ex, False)

                Catch ex As Exception
                    Result.Finalise(RV, t, Nothing, ex, Nothing, False)

                Finally
                    ' Runs after both success and failure.
                    CacheExpiry.ExpireSaveRelatedCache()  'cache

                    'changelog
                    If HasChangeLog Then
                        ' A log entry is written only when the save succeeded and the comparison
                        ' found changes; the row is read again by its returned ID to get its tax
                        ' return and display name.
                        If Result.Success Then
                            If cLog.HasChanges Then
                                cresultChild = RENNONOR.DataLayer.TaxEmploymentStockOption.Get(Result.ReturnValue, WebUID)
                                TaxReturnID = GeneralHelpers.SafeRows(cresultChild.Data, 0)?.Field(Of Integer?)(Silos.TaxEmploymentStockOption.Fields.TAXRETURNID)
                                ' dRowChild stays Nothing when the row has no TaxReturnID.
                                If TaxReturnID.HasValue Then dRowChild = GeneralHelpers.SafeRows(RENNONOR.DataLayer.TaxReturn_Simple.Get(TaxReturnID, WebUID).Data, 0)?.Field(Of String)(Silos.TaxReturn_Simple.Fields.TAXRETURNFULLNAME)
                                ' The second argument is 2 for an edit and 1 for an insert.
                                RENNONOR.DataLayer.ChangeLog.Save(Nothing, If(SaveIsEdit, 2, 1), cLog.ChangeText, Result.ReturnValue, GeneralHelpers.SafeRows(cresultChild.Data, 0)?.Field(Of String)(Silos.TaxEmploymentStockOption.Fields.TAXEMPLOYMENTSTOCKOPTIONFULLNAME), TaxReturnID, dRowChild, Constants.Enums.DBChangeLogKey.TaxEmploymentStockOption_NonUS, WebUID, Nothing, Nothing)
                            End If
                        End If
                    End If

                    ' The connection opened above is closed here whether the save succeeded or
                    ' threw.
                    If Conn IsNot Nothing Then
                        Conn.CloseConn()
                    End If
                    Conn.Dispose()
                End Try


            Finally
                ' The outer Finally hides the hourglass on every exit, including the security
                ' returns that happen before it was shown.
                RENNONOR.HideDALHourGlass?.Invoke()

            End Try


            Return Result
        End Function

#End Region '

    End Class

End Namespace
