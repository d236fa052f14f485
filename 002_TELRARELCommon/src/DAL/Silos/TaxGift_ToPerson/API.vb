' Saves one gift-to-person record through the stored procedure usp_SaveTaxGift_ToPerson and
' returns a ProcResult describing the outcome. Save runs in a fixed order: it builds the
' parameters, and when a WebUID is given it applies user, role and row security checks. It then
' snapshots the old values for the change log and executes the procedure. In a Finally it expires
' related caches, writes the change log and closes the connection. Database and connection errors
' are recorded through ProcResult.Finalise rather than thrown, and the hourglass callbacks bracket
' the whole call.
Imports System.Collections.Concurrent
Imports TELRAREL.Common.DAL.Constants.Enums
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxGift_ToPerson
Public Class API

#Region "Properties"
    ''' <summary>
    ''' Per-instance list of CacheItem entries; BlockingCollection allows concurrent adds and reads.
    ''' Save never adds to it, and CacheExists only reads it.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "TaxGift_ToPerson"
    ''' <summary>
    ''' Used only by Save, which opens its own connection on each call.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials
#End Region

#Region "Constructor"
    Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub
#End Region

#Region "Indexers"
    ' Check if an item exists in the Cache Items List
    Default ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True only when exactly one entry has this id. With no match, or with id 5 present
            ' twice, Count is 0 or 2 and the result is False. The Where scans the whole collection
            ' on each call.
            Return (CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1)
        End Get
    End Property
#End Region

    ''' <summary>
    ''' The ids are nullable so NULL can reach the procedure. TaxGiftID is both the key for an edit
    ''' and the channel that carries the new identity back. ClientID is used only for the row
    ''' security check and is not sent to the procedure.
    ''' </summary>
    Public Function Save(TaxGiftID As Integer?,
                         TaxReturnID As Integer?,
                         TSJTypeID As Integer?,
                         CurrencyID As Integer?,
                         GiftAmt As Decimal?,
                         GiftDate As Date?,
                         GiftDesc As String,
                         GiftToFromText As String,
                         TaxRelationshipID As Integer?,
                         OtherRelationshipText As String,
                         GiftReasonText As String,
                         Optional WebUID As Integer? = Nothing,
                         Optional ClientID As Integer? = Nothing) As ProcResult

        Dim params As New List(Of SqlParameter)
        Dim compositeUsername As String = Nothing

        ' A supplied TaxGiftID means update. For example, TaxGiftID = 42 gives isEdit True and
        ' change-log action 2, while Nothing gives a new record and action 1.
        Dim isEdit As Boolean = TaxGiftID.HasValue
        ' This global setting applies when no WebUID is given; the user lookup below replaces it
        ' with the user's own HasChangeLog flag.
        Dim hasChangeLog As Boolean = RENNONOR.HasChangeLog

        ' It is stamped before any check, so even a call that security rejects updates the
        ' activity time.
        RENNONOR.LastActivityDateTime = DateTime.Now

        Try

            ' Assign the values to parameters collection
            params.Add(ParameterHelper.CreateParameter("TaxGiftID", SqlDbType.Int, ParameterDirection.InputOutput, TaxGiftID))
            ' TaxGiftID, added just above as InputOutput, is read back after ExecuteNonQuery to
            ' get the saved record's id.
            params.Add(ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID))
            params.Add(ParameterHelper.CreateParameter("TSJTypeID", SqlDbType.Int, ParameterDirection.Input, TSJTypeID))
            params.Add(ParameterHelper.CreateParameter("CurrencyID", SqlDbType.Int, ParameterDirection.Input, CurrencyID))
            params.Add(ParameterHelper.CreateParameter("GiftAmt", SqlDbType.Decimal, ParameterDirection.Input, GiftAmt))
            params.Add(ParameterHelper.CreateParameter("GiftDate", SqlDbType.Date, ParameterDirection.Input, GiftDate))
            params.Add(ParameterHelper.CreateParameter("GiftDesc", SqlDbType.VarChar, ParameterDirection.Input, GiftDesc))
            params.Add(ParameterHelper.CreateParameter("GiftToFromText", SqlDbType.VarChar, ParameterDirection.Input, GiftToFromText))
            params.Add(ParameterHelper.CreateParameter("TaxRelationshipID", SqlDbType.Int, ParameterDirection.Input, TaxRelationshipID))
            params.Add(ParameterHelper.CreateParameter("OtherRelationshipText", SqlDbType.VarChar, ParameterDirection.Input, OtherRelationshipText))
            params.Add(ParameterHelper.CreateParameter("GiftReasonText", SqlDbType.VarChar, ParameterDirection.Input, GiftReasonText))
            params.Add(ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

            ' Instantiate the SQL Result Object, which exposes the ProcResult, and other information from the query
            Dim procResult As New ProcResult With
                {
                    .ProcName = "usp_SaveTaxGift_ToPerson",
                    .RootName = "TaxGift_ToPerson",
                    .Parameters = params,
                    .ProcType = ProcType.SAVE
                }

            ' With row security on, a call without a WebUID returns at once through Finalise with
            ' its final flag set to True. This happens before any connection is opened and before
            ' the hourglass is shown.
            If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                procResult.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)

                Return procResult
            End If

            ' Check the user Webauthenticates, has role permissions, and has row permissions to Save data
            If WebUID.HasValue Then
                Const CRUD_ACTION As String = "to edit"

                ' Three checks run in sequence, and each returns early with a finalised result:
                ' the user record, full-access permission for the user's role, then row permission
                ' for ClientID. The role check needs the UserRoleID from this first lookup.
                Dim cacheItem As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)

                If Not cacheItem.Success Then
                    procResult.Finalise(compositeUsername, Nothing, cacheItem.ExtendedErrorMessage)

                    Return procResult
                Else
                    ' Row 0 of the user record supplies the name passed to every later Finalise
                    ' call, and it overrides hasChangeLog.
                    compositeUsername = cacheItem.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.CompositeUsername)
                    hasChangeLog = cacheItem.Data.Rows(0).Field(Of Boolean)(DBUser_DALSecurity.Fields.HasChangeLog)
                End If

                ' Check the user has role permission to access Saves
                ' Checking for True on ENTITYFULLACCESS
                cacheItem = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, cacheItem.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.UserRoleID))

                ' A failed lookup and an empty result are different outcomes. A failure reports
                ' the lookup's own error, while an empty table reports missing role permission.
                If Not cacheItem.Success Then
                    procResult.Finalise(compositeUsername, Nothing, cacheItem.ExtendedErrorMessage)

                    Return procResult
                Else
                    If GeneralHelpers.IsEmpty(cacheItem.Data) Then
                        procResult.Finalise(compositeUsername, Nothing,
                                            String.Format("The current user does not have role security permission {0} this data", CRUD_ACTION))

                        Return procResult
                    End If
                End If

                ' Check the user has row permission to access Rows
                cacheItem = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)

                ' Row security follows the same pattern, checked against ClientID and WebUID.
                If Not cacheItem.Success Then
                    procResult.Finalise(compositeUsername, Nothing, cacheItem.ExtendedErrorMessage)

                    Return procResult
                Else
                    If GeneralHelpers.IsEmpty(cacheItem.Data) Then
                        procResult.Finalise(compositeUsername, Nothing,
                                            String.Format("The current user does not have row security permission {0} this data", CRUD_ACTION))

                        Return procResult
                    End If
                End If
            End If

            ' The hourglass is shown only after all the early returns above; the outer Finally
            ' hides it on every exit.
            RENNONOR.ShowDALHourGlass?.Invoke()

            ' isEdit tells the helper whether it is comparing against an existing record.
            Dim changeLog As New ChangeLogHelper(isEdit, False, False)

            Dim myCacheItem As CacheItem = Nothing

            ' The db* locals hold the stored values. They stay Nothing for a new record, or when
            ' the existing row is not found, so every supplied field then counts as a change.
            Dim parentTaxReturnID As Integer? = Nothing
            Dim parentTaxReturnName As String = Nothing
            Dim dbTaxGiftID As Integer? = Nothing
            Dim dbTaxReturnID As Integer? = Nothing
            Dim dbTSJTypeID As Integer? = Nothing
            Dim dbCurrencyID As Integer? = Nothing
            Dim dbGiftAmt As Decimal? = Nothing
            Dim dbGiftDate As Date? = Nothing
            Dim dbGiftDesc As String = Nothing
            Dim dbGiftToFromText As String = Nothing
            Dim dbTaxRelationshipID As Integer? = Nothing
            Dim dbOtherRelationshipText As String = Nothing
            Dim dbGiftReasonText As String = Nothing

            If hasChangeLog Then
                If isEdit Then
                    ' Get the current data for comparison
                    myCacheItem = RENNONOR.DataLayer.TaxGift.Get(TaxGiftID, WebUID)

                    ' A failed read aborts the save before the procedure runs.
                    If Not myCacheItem.Success Then
                        procResult.Finalise(Nothing, Nothing, myCacheItem.ExtendedErrorMessage)

                        Return procResult
                    End If

                    ' Check the Datatable has a row
                    If GeneralHelpers.IsNotEmpty(myCacheItem.Data) Then
                        ' Populate properties to compare in the ChangeLog
                        dbTaxGiftID = myCacheItem.Data.Rows(0).Field(Of Integer?)(TaxGift.Fields.TaxGiftID)
                        dbTaxReturnID = myCacheItem.Data.Rows(0).Field(Of Integer?)(TaxGift.Fields.TaxReturnID)
                        dbTSJTypeID = myCacheItem.Data.Rows(0).Field(Of Integer?)(TaxGift.Fields.TSJTypeID)
                        dbCurrencyID = myCacheItem.Data.Rows(0).Field(Of Integer?)(TaxGift.Fields.CurrencyID)
                        dbGiftAmt = myCacheItem.Data.Rows(0).Field(Of Decimal?)(TaxGift.Fields.GiftAmt)
                        dbGiftDate = myCacheItem.Data.Rows(0).Field(Of Date?)(TaxGift.Fields.GiftDate)
                        dbGiftDesc = myCacheItem.Data.Rows(0).Field(Of String)(TaxGift.Fields.GiftDesc)
                        dbGiftToFromText = myCacheItem.Data.Rows(0).Field(Of String)(TaxGift.Fields.GiftToFromText)
                        dbTaxRelationshipID = myCacheItem.Data.Rows(0).Field(Of Integer?)(TaxGift.Fields.TaxRelationshipID)
                        dbOtherRelationshipText = myCacheItem.Data.Rows(0).Field(Of String)(TaxGift.Fields.OtherRelationshipText)
                        dbGiftReasonText = myCacheItem.Data.Rows(0).Field(Of String)(TaxGift.Fields.GiftReasonText)
                    End If
                End If

                ' Populate the ChangeLog class
                With changeLog
                    ' Each Compare takes a label, the new and old values, optional display texts
                    ' for each, and a final flag that is True only for Gift Date. Display texts
                    ' are passed only for the lookup fields.
                    .Compare(Of Integer?)(NameOf(TaxGiftID), TaxGiftID, dbTaxGiftID, , , False)
                    .Compare(Of Integer?)(NameOf(TaxReturnID), TaxReturnID, dbTaxReturnID, , , False)
                    ' Lookup names are fetched for both the new and old ids. No lookup is made for
                    ' a Nothing id, and SafeRows(0)?. yields Nothing when the lookup returns no
                    ' row.
                    .Compare(Of Integer?)("Gift Relates To", TSJTypeID, dbTSJTypeID, If(TSJTypeID.HasValue, RENNONOR.DataLayer.TSJType.Get(TSJTypeID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(TSJType.Fields.TSJTypeName), Nothing), If(dbTSJTypeID.HasValue, RENNONOR.DataLayer.TSJType.Get(dbTSJTypeID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(TSJType.Fields.TSJTypeName), Nothing), False)
                    .Compare(Of Integer?)(NameOf([Currency]), CurrencyID, dbCurrencyID, If(CurrencyID.HasValue, RENNONOR.DataLayer.Currency.Get(CurrencyID, False, False, WebUID).Data.SafeRows(0)?.Field(Of String)(Currency.Fields.CurrencyCode), Nothing), If(dbCurrencyID.HasValue, RENNONOR.DataLayer.Currency.Get(dbCurrencyID, False, False, WebUID).Data.SafeRows(0)?.Field(Of String)(Currency.Fields.CurrencyCode), Nothing), False)
                    .Compare(Of Decimal?)("Gift Amt", GiftAmt, dbGiftAmt, , , False)
                    .Compare(Of Date?)("Gift Date", GiftDate, dbGiftDate, , , True)
                    .Compare(Of String)("Gift Description", GiftDesc, dbGiftDesc, , , False)
                    .Compare(Of String)("Recipient", GiftToFromText, dbGiftToFromText, , , False)
                    .Compare(Of Integer?)("Relationship Type", TaxRelationshipID, dbTaxRelationshipID, If(TaxRelationshipID.HasValue, RENNONOR.DataLayer.TaxRelationship.Get(TaxRelationshipID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(TaxRelationship.Fields.TaxRelationshipName), Nothing), If(dbTaxRelationshipID.HasValue, RENNONOR.DataLayer.TaxRelationship.Get(dbTaxRelationshipID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(TaxRelationship.Fields.TaxRelationshipName), Nothing), False)
                    .Compare(Of String)("Other Relationship", OtherRelationshipText, dbOtherRelationshipText, , , False)
                    .Compare(Of String)("Reason for Gift", GiftReasonText, dbGiftReasonText, , , False)
                End With
            End If

            ' A fresh connection is made on each call; it is closed and disposed in the Finally
            ' below.
            Dim connection = New Connection()
            Dim startTicks As Long = DateTime.Now.Ticks

            Try

                ' A failed open is turned into an exception, so the generic Catch finalises the
                ' result with the connection's error text.
                If Not connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then

                    Throw New Exception(connection.ConnectionError)

                End If

                Dim cmd As New SqlCommand With
                        {
                            .Connection = connection.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveTaxGift_ToPerson),
                            .CommandText = procResult.ProcName
                        }

                ' The parameters are attached only here, after the change-log snapshot has been
                ' taken.
                cmd.Parameters.AddRange(params.ToArray)
                cmd.ExecuteNonQuery()

                ' Return the identity if the save is successful
                If cmd.Parameters("@TaxGiftID").Value Is DBNull.Value Then
                    ' An empty TaxGiftID is treated as failure, because without an id neither the
                    ' result nor the change log can refer to the record.
                    Throw New Exception("No value was returned for TaxGiftID")
                Else
                    ' ReturnValue becomes the new id after an insert, or whatever id the procedure
                    ' returns after an update.
                    procResult.ReturnValue = DirectCast(cmd.Parameters("@TaxGiftID").Value, Integer?)
                End If

                ' Expire the Database Web Cache Master
                If Not RENNONOR.IsWeb Then
                    ' This step is skipped when RENNONOR.IsWeb is set.
                    RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_SaveTaxGift_ToPerson)
                End If

                ' This is the success path. The Catch blocks pass the exception in different
                ' argument slots: a SqlException goes in the fifth and any other exception in the
                ' fourth.
                procResult.Finalise(compositeUsername, startTicks)

            Catch ex As SqlException
                procResult.Finalise(compositeUsername, startTicks, , , ex)
            Catch ex As Exception
                procResult.Finalise(compositeUsername, startTicks, , ex)
            Finally
                ' Delete the cache for related objects
                CacheExpiry.ExpireSaveRelatedCache()

                ' This runs after the cache expiry above, so TaxGift's CacheItemList is already
                ' empty when the saved record is re-read. A change log is written only for a
                ' successful save whose Compare calls recorded a change.
                If hasChangeLog AndAlso procResult.Success AndAlso changeLog.HasChanges Then
                    Dim savedCacheItem As CacheItem = RENNONOR.DataLayer.TaxGift.Get(procResult.ReturnValue, WebUID)
                    parentTaxReturnID = savedCacheItem.Data.SafeRows(0)?.Field(Of Integer?)(TaxGift.Fields.TaxReturnID)

                    ' The parent tax return name is looked up only when the saved row has a
                    ' TaxReturnID.
                    If parentTaxReturnID.HasValue Then
                        Dim dataRow As DataRow = RENNONOR.DataLayer.TaxReturn_Simple.Get(parentTaxReturnID, WebUID).Data.SafeRows(0)

                        parentTaxReturnName = dataRow?.Field(Of String)(TaxReturn_Simple.Fields.TaxReturnFullName)
                    End If

                    Dim parentRecordName As String = savedCacheItem.Data.SafeRows(0)?.Field(Of String)(TaxGift.Fields.GiftFullName)

                    ' The action code is 2 for an edit and 1 for a new record, and ReturnValue is
                    ' passed as the record id.
                    RENNONOR.DataLayer.ChangeLog.Save(Nothing,
                                If(isEdit, 2, 1),
                                changeLog.ChangeText,
                                procResult.ReturnValue,
                                parentRecordName,
                                parentTaxReturnID,
                                parentTaxReturnName,
                                Constants.Enums.DBChangeLogKey.TaxGift_ToPerson,
                                WebUID,
                                Nothing,
                                Nothing)
                End If

                ' This runs even when OpenConn failed, since the connection object is created
                ' before the inner Try.
                If connection IsNot Nothing Then
                    connection.CloseConn()
                End If

                connection.Dispose()
            End Try

            ' This line is reached after either Catch as well, so callers must check procResult
            ' rather than expect an exception.
            Return procResult

        Finally
            ' This runs on every exit, including the early security returns that happen before
            ' ShowDALHourGlass.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function

End Class
End Namespace
