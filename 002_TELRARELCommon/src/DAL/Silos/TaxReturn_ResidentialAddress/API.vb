' Reads and saves a tax return's residential address through two stored procedures, and keeps read
' results in an in-memory cache held by each API instance. Get applies the row-security and user
' checks, purges expired cache entries, and then reuses a matching cached result or runs the read
' procedure and caches the table. It hands the resulting CacheItem to ApplyLinq with the caller's
' WebUID. Save checks user, role and row permissions, can snapshot the current record through the
' data layer's Get to build a change log, runs the save procedure and reads back the record key,
' then expires related caches and writes the log. Both methods report outcomes through Finalise on
' the returned object, and both hide the hourglass in a Finally block.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Constants
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxReturn_ResidentialAddress
    Public Class API
        ''' <summary>
        ''' Connection details used to open a new connection on every Get and Save call; nothing in
        ''' the class changes them after construction.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials
        ''' <summary>
        ''' Cached read results shared by all Get calls on this instance. An entry is added only
        ''' after its MasterData is filled, and expired entries are dropped at the start of each Get
        ''' that gets past the security checks.
        ''' </summary>
        Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "TaxReturn_ResidentialAddress"
        ''' <summary>
        ''' Default indexer that is true only when exactly one cached item carries the given
        ''' CacheItemID, which Get sets from Date.Now.Ticks when it loads data.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item As CacheItem) item.CacheItemID = id).Count = 1
            End Get
        End Property
        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub
        ''' <summary>
        ''' Returns the residential address data for a tax return. It serves a live cached entry
        ''' with the same TaxReturnID when one exists and otherwise reads from the database. A load
        ''' failure comes back as a finalised CacheItem.
        ''' </summary>
        Public Function [Get](Optional TaxReturnID As Integer? = Nothing, Optional WebUID As Integer? = Nothing) As CacheItem
            ' Starts as an empty item for this request. If the cache loop finds a match, this
            ' variable is replaced by the cached item, and the MasterData check further down tells
            ' the two cases apart.
            Dim ci As New CacheItem(TaxReturnID)
            ci.ProcName = "usp_GetTaxReturn_ResidentialAddress"
            ci.RootName = "TaxReturn_ResidentialAddress"
            ci.RootDisplayName = "TDO"

            ' Recorded before any checks, so even rejected calls count as activity.
            RENNONOR.LastActivityDateTime = Date.Now
            Try
                ' With row security on, a call without a WebUID is finalised at once and returned
                ' without touching the cache or the database.
                If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                    ci.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                    Return ci
                End If

                Dim usrEmailAddress As String = Nothing
                ' The user's composite name is needed only so Finalise can record who made the
                ' call. A failed lookup ends the request with the lookup's own error message.
                If WebUID.HasValue Then
                    Dim usrCI = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                    If Not usrCI.Success Then
                        ci.Finalise(usrEmailAddress, Nothing, usrCI.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return ci
                    End If
                    usrEmailAddress = usrCI.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                End If

                ' Purges expired entries. The loop bound is fixed at the starting count, so each
                ' item is taken once and re-added only while its expiry is still ahead. For
                ' example, with three entries of which one has expired, three takes and two adds
                ' leave two entries.
                For n = 1 To CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
                Next

                ' Latest-expiring entries are checked first, so if two items share a TaxReturnID
                ' the most recently loaded one is used. An item flagged IsMaxRows is used on an
                ' exact TaxReturnID match and is otherwise skipped.
                For Each item In CacheItemList.OrderByDescending(Function(x As CacheItem) x.ExpiryDateTime)
                    If item.IsMaxRows Then
                        If GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
                            ci = item
                            Exit For
                        Else
                            Continue For
                        End If
                    End If

                    If GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
                        ci = item
                        Exit For
                    End If
                Next

                ' No MasterData means nothing was taken from the cache, so the procedure's
                ' timeout, cache lifetime and row limit are looked up and the data is read fresh.
                ' The load time in ticks becomes the item's ID, which CacheExists looks up.
                If ci.MasterData Is Nothing Then
                    ci.CacheItemID = Date.Now.Ticks
                    ci.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.ProcID.usp_GetTaxReturn_ResidentialAddress)
                    ci.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Enums.ProcID.usp_GetTaxReturn_ResidentialAddress)
                    ci.MaxRows = RENNONOR.DataLayer.GetMaxRows(Enums.ProcID.usp_GetTaxReturn_ResidentialAddress)

                    Dim db As New Connection
                    Dim cmd As SqlCommand
                    Dim da As New SqlDataAdapter
                    Dim dt = New DataTable
                    Dim started As Long = Date.Now.Ticks
                    ci.Parameters = ci.SQLParameters

                    Try
                        RENNONOR.ShowDALHourGlass?.Invoke()
                        ' A failure to open is rethrown as a general Exception carrying the
                        ' connection error, so it lands in the second Catch below.
                        If Not db.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(db.ConnectionError)
                        End If

                        cmd = New SqlCommand With {
                            .Connection = db.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = ci.QueryTimeout,
                            .CommandText = ci.ProcName
                        }
                        cmd.Parameters.AddRange(ci.SQLParameters.ToArray)
                        da.SelectCommand = cmd
                        ' BeginLoadData and EndLoadData bracket the fill, so the table's
                        ' notifications and constraints are suspended while the rows load.
                        dt.BeginLoadData()
                        da.Fill(dt)
                        dt.EndLoadData()
                        ' Caps the table at MaxRows and flags the item. For example, a limit of
                        ' 500 with 620 returned rows keeps the first 500. If MaxRows has no value,
                        ' the comparison yields Nothing, which If treats as False, so nothing is
                        ' trimmed.
                        If dt.Rows.Count > ci.MaxRows Then
                            ci.IsMaxRows = True
                            dt = dt.AsEnumerable.Take(ci.MaxRows.Value).CopyToDataTable
                        End If
                        ci.MasterData = dt
                        ' Only a successful load is cached; the exception paths below finalise the
                        ' item without adding it.
                        CacheItemList.Add(ci)
                        ci.Finalise(usrEmailAddress, started, Nothing, Nothing, Nothing, False)
                    Catch exSQL As SqlException
                        ci.Finalise(usrEmailAddress, started, Nothing, Nothing, exSQL, False)
                    Catch ex As Exception
                        ci.Finalise(usrEmailAddress, started, Nothing, ex, Nothing, False)
                    Finally
                        ' Runs whether the read succeeded or failed, releasing the connection and
                        ' the adapter.
                        db?.CloseConn()
                        db.Dispose()
                        da.Dispose()
                    End Try
                    ' A failed load returns here and skips both the max-rows handler and
                    ' ApplyLinq.
                    If Not ci.Success Then Return ci
                End If

                ' The max-rows handler also fires for cached items that were trimmed when they
                ' were loaded.
                If ci.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(ci)
                ' Both the cached path and the freshly loaded path end here, where the caller's
                ' WebUID is passed to ApplyLinq to produce the returned item.
                Return ci.ApplyLinq(WebUID)
            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function
        ''' <summary>
        ''' Inserts or updates the residential address for a tax return and returns a ProcResult
        ''' whose ReturnValue holds the record key written back by the procedure. A TaxReturnID with
        ''' a value is treated as an existing record. ClientID is used only by the row-security
        ''' check.
        ''' </summary>
        Public Function Save(TaxReturnID As Integer?, ResidentialTown As String, ResidentialCountryID As Integer?, ResidentialCounty As String, ResidentialUSStateID As Integer?, ResidentialPostCode As String, ResidenceTypeID As Integer?, WebUID As Integer?, ResidentialApartmentNo As String, ResidentialStreetAddress As String, Optional ClientID As Integer? = Nothing) As ProcResult
            Dim parameters As New List(Of SqlParameter)
            ' hasChangeLog starts from the global setting and is replaced by the user's own flag
            ' when a WebUID is supplied.
            Dim usrEmailAddress As String = Nothing, isExistingRecord As Boolean = TaxReturnID.HasValue, hasChangeLog As Boolean = RENNONOR.HasChangeLog

            RENNONOR.LastActivityDateTime = Date.Now
            Try
                ' TaxReturnID is the only InputOutput parameter. The procedure writes the saved
                ' record's key back into it, and that key is read after execution.
                parameters.Add(Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.InputOutput, TaxReturnID))
                parameters.Add(Helpers.ParameterHelper.CreateParameter("ResidentialTown", SqlDbType.VarChar, ParameterDirection.Input, ResidentialTown))
                parameters.Add(Helpers.ParameterHelper.CreateParameter("ResidentialCountryID", SqlDbType.Int, ParameterDirection.Input, ResidentialCountryID))
                parameters.Add(Helpers.ParameterHelper.CreateParameter("ResidentialCounty", SqlDbType.VarChar, ParameterDirection.Input, ResidentialCounty))
                parameters.Add(Helpers.ParameterHelper.CreateParameter("ResidentialUSStateID", SqlDbType.Int, ParameterDirection.Input, ResidentialUSStateID))
                parameters.Add(Helpers.ParameterHelper.CreateParameter("ResidentialPostCode", SqlDbType.VarChar, ParameterDirection.Input, ResidentialPostCode))
                parameters.Add(Helpers.ParameterHelper.CreateParameter("ResidenceTypeID", SqlDbType.Int, ParameterDirection.Input, ResidenceTypeID))
                parameters.Add(Helpers.ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))
                parameters.Add(Helpers.ParameterHelper.CreateParameter("ResidentialApartmentNo", SqlDbType.VarChar, ParameterDirection.Input, ResidentialApartmentNo))
                parameters.Add(Helpers.ParameterHelper.CreateParameter("ResidentialStreetAddress", SqlDbType.VarChar, ParameterDirection.Input, ResidentialStreetAddress))

                Dim result = New ProcResult With {
                    .ProcName = "usp_SaveTaxReturn_ResidentialAddress",
                    .RootName = "TaxReturn_ResidentialAddress",
                    .Parameters = parameters,
                    .ProcType = Enums.ProcType.SAVE
                }

                ' As in Get, row security without a WebUID finalises the result at once; the
                ' parameter list is already attached to it.
                If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                    result.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                    Return result
                End If

                ' Permission checks run in order: user lookup, then the role full-access check,
                ' then row security for the ClientID and WebUID. Any failed lookup or empty result
                ' finalises the result with a message and returns before the database is touched.
                If WebUID.HasValue Then
                    Dim usrCI = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                    If Not usrCI.Success Then
                        result.Finalise(usrEmailAddress, Nothing, usrCI.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return result
                    End If
                    usrEmailAddress = usrCI.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                    hasChangeLog = usrCI.Data.Rows(0).Field(Of Boolean)(DBUser_DALSecurity.Fields.HASCHANGELOG)

                    ' The role check uses USERROLEID from the first row of the user lookup; an
                    ' empty result means the role lacks full access.
                    usrCI = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, usrCI.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))
                    If Not usrCI.Success Then
                        result.Finalise(usrEmailAddress, Nothing, usrCI.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return result
                    End If
                    If GeneralHelpers.IsEmpty(usrCI.Data) Then
                        result.Finalise(usrEmailAddress, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
                        Return result
                    End If

                    usrCI = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
                    If Not usrCI.Success Then
                        result.Finalise(usrEmailAddress, Nothing, usrCI.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return result
                    End If
                    If GeneralHelpers.IsEmpty(usrCI.Data) Then
                        result.Finalise(usrEmailAddress, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
                        Return result
                    End If
                End If

                RENNONOR.ShowDALHourGlass?.Invoke()

                Dim ch As New Helpers.ChangeLogHelper(isExistingRecord, False, False)
                Dim ciOG As CacheItem = Nothing
                Dim parentRecordID As Integer? = Nothing
                Dim parentRecordName As String = Nothing
                Dim TaxReturnIDOG As Integer? = Nothing
                Dim ResidentialTownOG As String = Nothing
                Dim ResidentialCountryIDOG As Integer? = Nothing
                Dim ResidentialCountyOG As String = Nothing
                Dim ResidentialUSStateIDOG As Integer? = Nothing
                Dim ResidentialPostCodeOG As String = Nothing
                Dim ResidenceTypeIDOG As Integer? = Nothing
                Dim ResidentialApartmentNoOG As String = Nothing
                Dim ResidentialStreetAddressOG As String = Nothing

                ' When change logging applies to an existing record, the current values are read
                ' through the data layer's Get before saving, so each Compare call can set the new
                ' value against the old one. For a new record, every old value stays Nothing.
                If hasChangeLog Then
                    If isExistingRecord Then
                        ciOG = RENNONOR.DataLayer.TaxReturn_ResidentialAddress.Get(TaxReturnID, WebUID)
                        If Not ciOG.Success Then
                            result.Finalise(Nothing, Nothing, ciOG.ExtendedErrorMessage, Nothing, Nothing, False)
                            Return result
                        End If
                        If GeneralHelpers.IsNotEmpty(ciOG.Data) Then
                            TaxReturnIDOG = ciOG.Data.Rows(0).Field(Of Integer?)(Fields.TAXRETURNID)
                            ResidentialTownOG = ciOG.Data.Rows(0).Field(Of String)(Fields.RESIDENTIALTOWN)
                            ResidentialCountryIDOG = ciOG.Data.Rows(0).Field(Of Integer?)(Fields.RESIDENTIALCOUNTRYID)
                            ResidentialCountyOG = ciOG.Data.Rows(0).Field(Of String)(Fields.RESIDENTIALCOUNTY)
                            ResidentialUSStateIDOG = ciOG.Data.Rows(0).Field(Of Integer?)(Fields.RESIDENTIALUSSTATEID)
                            ResidentialPostCodeOG = ciOG.Data.Rows(0).Field(Of String)(Fields.RESIDENTIALPOSTCODE)
                            ResidenceTypeIDOG = ciOG.Data.Rows(0).Field(Of Integer?)(Fields.RESIDENCETYPEID)
                            ResidentialApartmentNoOG = ciOG.Data.Rows(0).Field(Of String)(Fields.RESIDENTIALAPARTMENTNO)
                            ResidentialStreetAddressOG = ciOG.Data.Rows(0).Field(Of String)(Fields.RESIDENTIALSTREETADDRESS)
                        End If
                    End If
                    ' Each Compare takes a display label plus the new and old values. For lookup
                    ' IDs it also takes the looked-up names of both, so the log can show names
                    ' rather than numbers.
                    ch.Compare("TaxReturnID", TaxReturnID, TaxReturnIDOG, Nothing, Nothing, False)
                    ch.Compare("Town / City", ResidentialTown, ResidentialTownOG, Nothing, Nothing, False)
                    ch.Compare("Country", ResidentialCountryID, ResidentialCountryIDOG, If(ResidentialCountryID.HasValue, RENNONOR.DataLayer.Country.Get(ResidentialCountryID, False, False, False, WebUID).Data.SafeRows(0)?.Field(Of String)(Country.Fields.COUNTRYNAME), Nothing), If(ResidentialCountryIDOG.HasValue, RENNONOR.DataLayer.Country.Get(ResidentialCountryIDOG, False, False, False, WebUID).Data.SafeRows(0)?.Field(Of String)(Country.Fields.COUNTRYNAME), Nothing), False)
                    ch.Compare("County", ResidentialCounty, ResidentialCountyOG, Nothing, Nothing, False)
                    ch.Compare("US State", ResidentialUSStateID, ResidentialUSStateIDOG, If(ResidentialUSStateID.HasValue, RENNONOR.DataLayer.USState.Get(ResidentialUSStateID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(USState.Fields.USSTATENAME), Nothing), If(ResidentialUSStateIDOG.HasValue, RENNONOR.DataLayer.USState.Get(ResidentialUSStateIDOG, False, WebUID).Data.SafeRows(0)?.Field(Of String)(USState.Fields.USSTATENAME), Nothing), False)
                    ch.Compare("Post / Zip Code", ResidentialPostCode, ResidentialPostCodeOG, Nothing, Nothing, False)
                    ch.Compare("Type of Living Quarters?", ResidenceTypeID, ResidenceTypeIDOG, If(ResidenceTypeID.HasValue, RENNONOR.DataLayer.ResidenceType.Get(ResidenceTypeID, WebUID).Data.SafeRows(0)?.Field(Of String)(ResidenceType.Fields.RESIDENCETYPENAME), Nothing), If(ResidenceTypeIDOG.HasValue, RENNONOR.DataLayer.ResidenceType.Get(ResidenceTypeIDOG, WebUID).Data.SafeRows(0)?.Field(Of String)(ResidenceType.Fields.RESIDENCETYPENAME), Nothing), False)
                    ch.Compare("Apartment No", ResidentialApartmentNo, ResidentialApartmentNoOG, Nothing, Nothing, False)
                    ch.Compare("Street Address", ResidentialStreetAddress, ResidentialStreetAddressOG, Nothing, Nothing, False)
                End If

                Dim db As New Connection
                Dim cmd As SqlCommand
                Dim started As Long = Date.Now.Ticks

                Try
                    ' Save opens its own connection, and its timeout is looked up for the save
                    ' procedure rather than taken from a CacheItem.
                    If Not db.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(db.ConnectionError)
                    End If
                    cmd = New SqlCommand With {
                        .Connection = db.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.ProcID.usp_SaveTaxReturn_ResidentialAddress),
                        .CommandText = result.ProcName
                    }
                    cmd.Parameters.AddRange(parameters.ToArray)
                    cmd.ExecuteNonQuery()
                    ' The key parameter is looked up by its @-prefixed name. A null key after
                    ' execution is rethrown as an Exception, so the result is finalised as failed.
                    If cmd.Parameters("@TaxReturnID").Value Is DBNull.Value Then Throw New Exception("No value was returned for TaxReturnID")
                    result.ReturnValue = DirectCast(cmd.Parameters("@TaxReturnID").Value, Integer?)
                    ' Outside web mode, a cache-expiry record is also saved for this procedure.
                    If Not RENNONOR.IsWeb Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(Enums.DBProcData.usp_SaveTaxReturn_ResidentialAddress)
                    result.Finalise(usrEmailAddress, started, Nothing, Nothing, Nothing, False)
                Catch exSQL As SqlException
                    result.Finalise(usrEmailAddress, started, Nothing, Nothing, exSQL, False)
                Catch ex As Exception
                    result.Finalise(usrEmailAddress, started, Nothing, ex, Nothing, False)
                Finally
                    ' Related caches are expired on every outcome, including failed saves.
                    CacheExpiry.ExpireSaveRelatedCache()

                    ' The change log is written only after a successful save with at least one
                    ' detected change. The record is read again, keyed by ReturnValue, to get its
                    ' full name, which also covers inserts that had no key beforehand. The parent
                    ' record fields stay Nothing.
                    If hasChangeLog AndAlso result.Success AndAlso ch.HasChanges Then
                        Dim ciReturn = RENNONOR.DataLayer.TaxReturn_ResidentialAddress.Get(result.ReturnValue, WebUID)

                        RENNONOR.DataLayer.ChangeLog.Save(Nothing, If(isExistingRecord, Enums.SaveMode.UPDATE, Enums.SaveMode.INSERT), ch.ChangeText, result.ReturnValue, ciReturn.Data.SafeRows(0)?.Field(Of String)(Fields.TAXRETURNFULLNAME), parentRecordID, parentRecordName, Enums.DBChangeLogKey.TaxReturn_ResidentialAddress, WebUID, Nothing, Nothing)
                    End If

                    db?.CloseConn()
                    db.Dispose()
                End Try

                Return result
            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function
    End Class
End Namespace
