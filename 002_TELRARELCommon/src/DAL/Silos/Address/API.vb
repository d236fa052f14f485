' Reads and saves address records through the usp_GetAddress and usp_SaveAddress stored
' procedures, keeping read results in an in-memory cache of CacheItem objects held by each API
' instance. Get applies the row-security check and resolves the user, drops expired cache items
' and reuses a cached item whose AddressID matches. On a miss it runs the query, trims the result
' to the configured row limit, caches it and returns it through ApplyLinq. Save checks row
' security, role access and row access, builds change-log text by comparing against the current
' record read through Get, runs the save, expires related caches and records a change-log entry.
' Both methods invoke HideDALHourGlass in an outer Finally, so it runs on every return path,
' including early refusals.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports System.ComponentModel
Imports TELRAREL.Common.DAL.Constants
Imports System.Collections.Concurrent
Imports TELRAREL.Common.DAL.Silos.ChangeLog
Imports TELRAREL.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.Address
    Public Class API
        ''' <summary>
        ''' Connection details used to open a new connection on every Get and Save call; they are
        ''' fixed for the life of the instance by the constructor.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials

        Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Cache shared by every Get call on this instance; Get both reads it and rebuilds it, and
        ''' BlockingCollection allows its TryTake and Add calls to run concurrently.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

        Friend Property CacheName As String = "Address"

        Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True only when exactly one cached item carries the ID; zero matches or duplicate
                ' IDs both give False.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1 'Only count the number of matching items ***** DO NOT USE OTHER ACCESSORS HERE *****
            End Get
        End Property
        'AddressID, Town, County, USStateID, PostCode, CountryID, WebUID, ApartmentNo, StreetAddress
        ''' <summary>
        ''' Returns all Address records or by AddressID
        ''' </summary>
        ''' <param name="AddressID"></param>
        ''' <returns></returns>
        Public Function [Get](Optional AddressID As Integer? = Nothing,
                              Optional WebUID As Integer? = Nothing) As CacheItem
            ' Built before the cache lookup and replaced if a cached match is found, so its
            ' settings only matter on a miss or on an early refusal.
            Dim addressItem As New CacheItem(AddressID) With {
                    .ProcName = "usp_GetAddress",
                    .RootName = "Address",
                    .RootDisplayName = "Address"
                }
            ' Stays Nothing unless a WebUID is supplied and resolves to a user, so Finalise
            ' receives Nothing for anonymous calls.
            Dim currentUsername As String = Nothing
            RENNONOR.LastActivityDateTime = Date.Now
            ' Outer Try exists so HideDALHourGlass runs after every exit, including the early
            ' security returns that never show the hourglass.
            Try
                'REM Row Security
                If RENNONOR.IsRowSecurity AndAlso WebUID Is Nothing Then
                    'Log the failure for SysAdmin purposes
                    addressItem.Finalise(currentUsername, , , , , True)
                    Return addressItem
                Else
                    If WebUID IsNot Nothing Then
                        ' Resolves WebUID to the composite username; a failed lookup returns the
                        ' item carrying that lookup's error message, and a successful one is read
                        ' from its first row.
                        With RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                            If Not .Success Then
                                addressItem.Finalise(currentUsername, , .ExtendedErrorMessage)
                                Return addressItem
                            End If
                            currentUsername = .Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                        End With
                    End If
                End If

                ' Runs once per item counted at the start: each TryTake removes one item and it is
                ' re-added only if it has not expired. With the default queue ordering, each
                ' original item is visited once; for example, three items with one expired leave
                ' two.
                For n = 1 To CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
                Next
                ' Newest expiry first, so when several cached items match, the one with the most
                ' time left is reused.
                For Each existingItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                    If existingItem.IsMaxRows Then
                        If ExactMatch(existingItem.AddressID, AddressID) Then
                            addressItem = existingItem
                            Exit For
                        End If
                    Else
                        If ExactMatch(existingItem.AddressID, AddressID) Then
                            addressItem = existingItem
                            Exit For
                        End If
                    End If
                Next
                ' Cached items always have MasterData, because items enter the cache only after it
                ' is assigned below, so Nothing here means no cached match was found.
                If addressItem.MasterData Is Nothing Then
                    ' Current ticks serve as the cache ID that CacheExists looks up.
                    addressItem.CacheItemID = Date.Now.Ticks
                    ' Timeout, cache lifetime and row limit all come from per-procedure settings
                    ' in the data layer, keyed by usp_GetAddress.
                    addressItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_GetAddress)
                    addressItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Enums.DBProcData.usp_GetAddress)
                    addressItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Enums.DBProcData.usp_GetAddress)
                    Dim conn As New Connection
                    Dim cmd As SqlCommand
                    Dim adapter As New SqlDataAdapter
                    Dim tbl As New DataTable
                    Dim qstart As Long = Date.Now.Ticks
                    ' The parameter list comes from the AddressID given to the CacheItem
                    ' constructor, so the query is filtered by that ID or returns all rows.
                    addressItem.Parameters = addressItem.SQLParameters
                    Try
                        ' The hourglass is shown only when the database is actually queried; cache
                        ' hits skip it.
                        RENNONOR.ShowDALHourGlass?.Invoke()
                        ' OpenConn reports failure by returning False; its ConnectionError is then
                        ' thrown so the general Catch records it on the item.
                        If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            cmd = New SqlCommand With {
                            .Connection = conn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = addressItem.QueryTimeout,
                            .CommandText = addressItem.ProcName
                        }
                            cmd.Parameters.AddRange(addressItem.SQLParameters.ToArray)
                            adapter.SelectCommand = cmd
                            ' BeginLoadData suspends notifications and constraint checking while
                            ' Fill loads the rows; EndLoadData restores them.
                            tbl.BeginLoadData()
                            adapter.Fill(tbl)
                            tbl.EndLoadData()

                            'IsMaxRows
                            Dim totalRows As Integer = tbl.Rows.Count
                            ' Example: with MaxRows 500 and 620 rows returned, IsMaxRows becomes
                            ' True and only the first 500 rows are kept; exactly 500 rows are not
                            ' flagged. A MaxRows of 0 would make CopyToDataTable throw on the
                            ' empty sequence, and the general Catch records that as a failure.
                            If totalRows > addressItem.MaxRows Then
                                addressItem.IsMaxRows = True
                                tbl = tbl.AsEnumerable.Take(addressItem.MaxRows).CopyToDataTable
                            End If

                            addressItem.MasterData = tbl
                            ' Only items whose query completed are cached; failed queries never
                            ' enter the cache, so the next call retries the database.
                            CacheItemList.Add(addressItem)
                            addressItem.Finalise(currentUsername, qstart)
                        Else
                            Dim potentialError As String = conn.ConnectionError
                            Throw New Exception(potentialError)
                        End If
                    Catch ex As SqlException
                        ' SqlException is caught first and passed to Finalise in its own argument
                        ' slot, separate from other exceptions.
                        addressItem.Finalise(currentUsername, qstart, , , ex)
                    Catch ex As Exception
                        addressItem.Finalise(currentUsername, qstart, , ex)
                    Finally
                        ' Runs whether or not the query succeeded, so the connection and adapter
                        ' are released on every path.
                        If conn IsNot Nothing Then
                            conn.CloseConn()
                        End If
                        conn.Dispose()
                        adapter.Dispose()
                    End Try
                    ' A failed item goes back without ApplyLinq and without the max-rows callback.
                    If Not addressItem.Success Then
                        'Query returned an exception, so return it instead of subsequent processing
                        Return addressItem
                    End If
                End If
                ' IsMaxRows stays set on the cached item, so the callback fires on every cache hit
                ' of a truncated result, not only on the first query.
                If addressItem.IsMaxRows Then
                    RENNONOR.HandleDALIsMaxRows?.Invoke(addressItem)
                End If
                Return addressItem.ApplyLinq(WebUID) 'DONT return ELSE the query was erroneous and will not enter here
            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function
        'ChangeLog Save
        Public Function Save(AddressID As Integer?, Town As String, County As String, USStateID As Integer?, PostCode As String, CountryID As Integer?, WebUID As Integer?, ApartmentNo As String, StreetAddress As String, Optional ClientID As Integer? = Nothing) As ProcResult
            'Object declaration and initialisation
            Dim params As New List(Of SqlParameter)
            Dim currentUsername As String = Nothing
            ' A supplied AddressID means an update; Nothing means an insert, with the procedure
            ' returning the new ID through the InputOutput parameter.
            Dim isModify As Boolean = AddressID IsNot Nothing
            ' Defaults to the global setting and is replaced by the user's own HASCHANGELOG flag
            ' when a WebUID resolves.
            Dim hasChangeLog As Boolean = RENNONOR.HasChangeLog
            RENNONOR.LastActivityDateTime = Date.Now
            Try
                ' InputOutput lets the procedure hand back the saved ID, which is read after
                ' execution under the name @AddressID.
                params.Add(ParameterHelper.CreateParameter("AddressID", SqlDbType.Int, ParameterDirection.InputOutput, AddressID))
                params.Add(ParameterHelper.CreateParameter("Town", SqlDbType.VarChar, ParameterDirection.Input, Town))
                params.Add(ParameterHelper.CreateParameter("County", SqlDbType.VarChar, ParameterDirection.Input, County))
                params.Add(ParameterHelper.CreateParameter("USStateID", SqlDbType.Int, ParameterDirection.Input, USStateID))
                params.Add(ParameterHelper.CreateParameter("PostCode", SqlDbType.VarChar, ParameterDirection.Input, PostCode))
                params.Add(ParameterHelper.CreateParameter("CountryID", SqlDbType.Int, ParameterDirection.Input, CountryID))
                params.Add(ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))
                params.Add(ParameterHelper.CreateParameter("ApartmentNo", SqlDbType.VarChar, ParameterDirection.Input, ApartmentNo))
                params.Add(ParameterHelper.CreateParameter("StreetAddress", SqlDbType.VarChar, ParameterDirection.Input, StreetAddress))

                Dim result As New ProcResult With {
                    .ProcName = "usp_SaveAddress",
                    .RootName = "Address",
                    .Parameters = params,
                    .ProcType = Enums.ProcType.SAVE
                }

                'If row security ON then ensure exists a valid context userID; otherwise reject
                If RENNONOR.IsRowSecurity AndAlso WebUID Is Nothing Then
                    'Log the failure for SysAdmin purposes
                    result.Finalise(, , , , , True)
                    Return result
                Else
                    'Get the current user's details
                    'RoleSecurity
                    'RowSecurity
                    If WebUID IsNot Nothing Then
                        With RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                            If Not .Success Then
                                result.Finalise(currentUsername, , .ExtendedErrorMessage)
                                Return result
                            End If
                            currentUsername = .Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                            hasChangeLog = .Data.Rows(0).Field(Of Boolean)(DBUser_DALSecurity.Fields.HASCHANGELOG)
                            'ROLE SECURITY
                            With RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, .Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))
                                If Not .Success Then
                                    result.Finalise(currentUsername, , .ExtendedErrorMessage)
                                    Return result
                                End If
                                If IsEmpty(.Data) Then
                                    result.Finalise(currentUsername, , "The current user does not have role security permission to edit this data")
                                    Return result
                                End If
                            End With
                            'ROW SECURITY
                            With RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True)
                                If Not .Success Then
                                    result.Finalise(currentUsername, , .ExtendedErrorMessage)
                                    Return result
                                End If
                                If IsEmpty(.Data) Then
                                    result.Finalise(currentUsername, , "The current user does not have row security permission to edit this data")
                                    Return result
                                End If
                            End With
                        End With
                    End If
                End If

                RENNONOR.ShowDALHourGlass?.Invoke()

                ' Collects field differences for the change log; isModify tells it whether this is
                ' an insert or an update.
                Dim clHelper As New ChangeLogHelper(isModify)
                'Changelog variables
                Dim existing As CacheItem = Nothing
                ' On an insert, or when the current record is not found, these stay Nothing, so
                ' each supplied value is compared against Nothing.
                Dim existingAddressID As Integer?
                Dim existingTown As String
                Dim existingCounty As String
                Dim existingUSStateID As Integer?
                Dim existingPostCode As String
                Dim existingCountryID As Integer?
                Dim existingApartmentNo As String
                Dim existingStreetAddress As String

                If hasChangeLog Then
                    If isModify Then
                        'JIT reconciliation
                        existing = RENNONOR.DataLayer.Address.Get(AddressID, WebUID)
                        If Not existing.Success Then
                            result.Finalise(,, existing.ExtendedErrorMessage)
                            Return result
                        End If
                        If IsNotEmpty(existing.Data) Then
                            existingAddressID = existing.Data.Rows(0).Field(Of Integer?)(Fields.ADDRESSID)
                            existingTown = existing.Data.Rows(0).Field(Of String)(Fields.TOWN)
                            existingCounty = existing.Data.Rows(0).Field(Of String)(Fields.COUNTY)
                            existingUSStateID = existing.Data.Rows(0).Field(Of Integer?)(Fields.USSTATEID)
                            existingPostCode = existing.Data.Rows(0).Field(Of String)(Fields.POSTCODE)
                            existingCountryID = existing.Data.Rows(0).Field(Of Integer?)(Fields.COUNTRYID)
                            existingApartmentNo = existing.Data.Rows(0).Field(Of String)(Fields.APARTMENTNO)
                            existingStreetAddress = existing.Data.Rows(0).Field(Of String)(Fields.STREETADDRESS)
                        End If
                    End If
                    'Insert/Update
                    clHelper.Compare("AddressID", AddressID, existingAddressID)
                    clHelper.Compare("Town", Town, existingTown)
                    clHelper.Compare("County / State", County, existingCounty)
                    ' For ID fields, display names for both the new ID and the old ID are looked
                    ' up so the change text can show names; SafeRows(0)?. yields Nothing when no
                    ' row is found.
                    clHelper.Compare("US State", USStateID, existingUSStateID, RENNONOR.DataLayer.USState.Get(USStateID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(USState.Fields.USSTATENAME), RENNONOR.DataLayer.USState.Get(existingUSStateID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(USState.Fields.USSTATENAME))
                    clHelper.Compare("Post / Zip Code", PostCode, existingPostCode)
                    clHelper.Compare("Country", CountryID, existingCountryID, RENNONOR.DataLayer.Country.Get(CountryID, False, False, False, WebUID).Data.SafeRows(0)?.Field(Of String)(Country.Fields.COUNTRYNAME), RENNONOR.DataLayer.Country.Get(existingCountryID, False, False, False, WebUID).Data.SafeRows(0)?.Field(Of String)(Country.Fields.COUNTRYNAME))
                    clHelper.Compare("Apartment No", ApartmentNo, existingApartmentNo)
                    clHelper.Compare("Street Address", StreetAddress, existingStreetAddress)
                End If

                Dim conn As New Connection
                Dim cmd As SqlCommand
                ' Start ticks are passed to Finalise so the call can be timed.
                Dim qstart As Long = Date.Now.Ticks
                Try
                    If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        cmd = New SqlCommand With {
                            .Connection = conn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_SaveAddress),
                            .CommandText = result.ProcName
                        }
                        cmd.Parameters.AddRange(params.ToArray)
                        cmd.ExecuteNonQuery()

                        ' A DBNull ID after execution is treated as a failed save and recorded
                        ' through the general Catch.
                        If cmd.Parameters("@AddressID").Value Is DBNull.Value Then
                            Throw New Exception("No value was returned for AddressID")
                        Else
                            result.ReturnValue = cmd.Parameters("@AddressID").Value 'return the value from the SP.  e.g. the new ID
                        End If
                        ' Only non-web callers record a cache expiry for usp_SaveAddress through
                        ' DBWebCacheExpiry.
                        If Not RENNONOR.IsWeb Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(Enums.DBProcData.usp_SaveAddress)
                        result.Finalise(currentUsername, qstart)
                    Else
                        Dim potentialError As String = conn.ConnectionError
                        Throw New Exception(potentialError)
                    End If
                Catch ex As SqlException
                    result.Finalise(currentUsername, qstart, , , ex)
                Catch ex As Exception
                    result.Finalise(currentUsername, qstart, , ex)
                Finally
                    ' Related caches are expired even when the save failed.
                    CacheExpiry.ExpireSaveRelatedCache()
                    ' A change-log entry is written only for a successful save with detected
                    ' differences. The saved record is re-read by its returned ID to obtain the
                    ' short address and tax return link, and 2 is passed for an update and 1 for
                    ' an insert.
                    If hasChangeLog AndAlso result.Success AndAlso clHelper.HasChanges Then
                        With RENNONOR.DataLayer.Address.Get(result.ReturnValue, WebUID)
                            Dim taxreturnfullname As String
                            ' Nothing when no row comes back or the column is null; in that case
                            ' the tax return name lookup is skipped.
                            Dim taxreturnid As Integer? = .Data.SafeRows(0)?.Field(Of Integer?)(Fields.TAXRETURNID)
                            If taxreturnid IsNot Nothing Then
                                taxreturnfullname = RENNONOR.DataLayer.TaxReturn_Simple.Get(taxreturnid, WebUID).Data.SafeRows(0)?.Field(Of String)(TaxReturn_Simple.Fields.TAXRETURNFULLNAME)
                            End If
                            RENNONOR.DataLayer.ChangeLog.Save(Nothing, If(isModify, 2, 1), clHelper.ChangeText, result.ReturnValue, .Data.SafeRows(0)?.Field(Of String)(Fields.SHORTADDRESS), taxreturnid, taxreturnfullname, Enums.DBChangeLogKey.Address, WebUID)
                        End With
                    End If
                    ' The connection is closed and disposed after the change-log work, on every
                    ' path.
                    If conn IsNot Nothing Then
                        conn.CloseConn()
                    End If
                    conn.Dispose()
                End Try

                'THE END
                Return result
            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

    End Class
End Namespace
