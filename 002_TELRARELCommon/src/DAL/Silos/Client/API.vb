Imports System.Collections.Concurrent
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Constants

Namespace DAL.Silos.Client
''' <summary>
''' Reads, saves and deletes client records through stored procedures, keeping the results of reads
''' in an in-memory cache. Each call opens its own connection with the credentials given to the
''' constructor, and Save and Delete trigger cache expiry in their Finally blocks.
''' </summary>
Public Class API

    ''' <summary>
    ''' Supplies the server, database, user name and password for every connection that Get, Save
    ''' and Delete open.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Holds the cached read results. Get drops expired entries from it, reuses a matching entry,
    ''' and adds new entries only after a successful query. Because it is a BlockingCollection, Get
    ''' can take and re-add items while other callers use it.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "Client"

    ''' <summary>
    ''' No connection is opened here; each public method opens and closes its own.
    ''' </summary>
    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Returns a cached result when an unexpired entry matches ClientID; otherwise it runs
    ''' usp_GetClient, caches the rows and returns the item after ApplyLinq. Failures are not
    ''' thrown: they are recorded on the returned item through Finalise.
    ''' </summary>
    Public Function [Get](
        Optional ClientID As Integer? = Nothing,
        Optional WebUID As Integer? = Nothing
    ) As CacheItem

        ' A new item has no MasterData, so if the cache search below finds nothing, the database
        ' branch runs.
        Dim item As New CacheItem(ClientID)
        item.ProcName = "usp_GetClient"
        item.RootName = "Client"
        item.RootDisplayName = "Client"
        Dim userName As String = Nothing
        ' Records activity before any early return, so even rejected calls count as activity.
        RENNONOR.LastActivityDateTime = DateTime.Now

        Try

            ' With row security on, a call without WebUID stops here, before any cache or database
            ' access, and Finalise gets True as its last argument.
            If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                item.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return item
            End If

            If WebUID.HasValue Then
                Dim userItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                If Not userItem.Success Then
                    item.Finalise(userName, Nothing, userItem.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return item
                End If
                ' The first row of the user lookup supplies the composite user name, which is
                ' passed to every later Finalise call.
                userName = userItem.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
            End If

            ' Runs once for each item present at the start. Each item is taken and re-added only
            ' if still unexpired, so expired entries are dropped. For example, with three items of
            ' which one has expired, two remain. If TryTake fails, that pass is skipped.
            For n = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
            Next

            ' Ordering by descending expiry means the newest matching entry is the one reused.
            ' Entries marked IsMaxRows and unmarked ones are both accepted only when ExactMatch
            ' holds for their ClientID and the requested one.
            For Each cachedItem In CacheItemList.OrderByDescending( _
                Function(entry) entry.ExpiryDateTime)
                If cachedItem.IsMaxRows Then
                    If Not ExactMatch(cachedItem.ClientID, ClientID) Then
                        Continue For
                    Else
                        item = cachedItem
                        Exit For
                    End If
                Else
                    If ExactMatch(cachedItem.ClientID, ClientID) Then
                        item = cachedItem
                        Exit For
                    End If
                End If
            Next

            ' Entries are added to the cache only after MasterData is set, so a reused entry
            ' always skips this block.
            If item.MasterData Is Nothing Then
                ' Did not find the base record in the cache so we need to query the database
                item.CacheItemID = DateTime.Now.Ticks
                ' Timeout, expiry minutes and row limit are read per call from the data layer's
                ' settings for usp_GetClient, so changing those settings affects the next uncached
                ' read.
                item.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_GetClient)
                item.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Enums.DBProcData.usp_GetClient)
                item.MaxRows = RENNONOR.DataLayer.GetMaxRows(Enums.DBProcData.usp_GetClient)
                Dim db As New Connection
                Dim sqlCmd As SqlCommand
                Dim sqlDa As New SqlDataAdapter
                Dim dt As New DataTable
                Dim start As Long = DateTime.Now.Ticks

                ' Keeps a copy of the parameter list on the item alongside the values used to
                ' build the command.
                item.Parameters = item.SQLParameters

                Try
                    ' The hourglass is shown only on the database path; the outer Finally hides it
                    ' on every path.
                    RENNONOR.ShowDALHourGlass?.Invoke()
                    ' A failed open is turned into an exception so the general catch below records
                    ' the connection error on the item.
                    If Not db.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(db.ConnectionError)
                    End If

                    ' create the Command object
                    sqlCmd = New SqlCommand With {
                        .Connection = db.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = item.QueryTimeout,
                        .CommandText = item.ProcName
                    }

                    ' add the collection of parameters
                    sqlCmd.Parameters.AddRange(item.SQLParameters.ToArray)
                    sqlDa.SelectCommand = sqlCmd

                    ' BeginLoadData and EndLoadData turn off notifications and constraint checks
                    ' while Fill loads the rows.
                    dt.BeginLoadData()
                    sqlDa.Fill(dt)
                    dt.EndLoadData()

                    ' Now check the row count is less than the MaxRows
                    Dim rowCount As Integer = dt.Rows.Count
                    ' A null MaxRows means no limit. With MaxRows 500 and 620 rows returned,
                    ' IsMaxRows becomes True and only the first 500 rows are kept and cached.
                    If item.MaxRows IsNot Nothing AndAlso rowCount > item.MaxRows Then
                        item.IsMaxRows = True
                        dt = dt.AsEnumerable.Take(item.MaxRows).CopyToDataTable
                    End If

                    item.MasterData = dt
                    ' Reached only when the query succeeded, so failed reads never enter the
                    ' cache.
                    CacheItemList.Add(item)
                    ' Finalise receives the start ticks taken before the connection opened, so any
                    ' timing includes the connect time.
                    item.Finalise(userName, start, Nothing, Nothing, Nothing, False)

                Catch error1 As SqlException
                    item.Finalise(userName, start, Nothing, Nothing, error1, False)
                Catch ex As Exception
                    item.Finalise(userName, start, Nothing, ex, Nothing, False)
                Finally
                    ' Closing and disposing in Finally releases the connection and adapter whether
                    ' the query succeeded or not.
                    If db IsNot Nothing Then db.CloseConn()
                    db.Dispose()
                    sqlDa.Dispose()
                End Try

                ' A failed read returns here, so neither the max-rows event nor ApplyLinq runs for
                ' it.
                If item.Success = False Then
                    Return item
                End If

            End If

            ' Raise the event to let the user know if IsMaxRows
            If item.IsMaxRows Then
                ' Raised for cached hits as well as fresh queries, because IsMaxRows stays on the
                ' cached entry.
                RENNONOR.HandleDALIsMaxRows?.Invoke(item)
            End If

            ' The cached item itself is what ApplyLinq is applied to, with WebUID passed along.
            Return item.ApplyLinq(WebUID)

        Finally
            ' Runs on every return path, including the early returns before the hourglass was
            ' shown.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

    ''' <summary>
    ''' True only when exactly one cached entry has this ID. Zero entries or duplicates both give
    ''' False. Expired entries still count until the next Get purges them.
    ''' </summary>
    Default ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    ''' <summary>
    ''' Runs usp_SaveClient and returns the new or existing ClientID in ReturnValue. When WebUID is
    ''' given, the user must pass a role check and a row check for this ClientID first. Errors are
    ''' recorded on the result, not thrown.
    ''' </summary>
    Public Function Save(
       ByVal AdminUID As Integer?,
       ByVal AffiliationID As Integer?,
       ByVal ClientID As Integer?,
       ByVal ClientRef As String,
       ByVal CurrentCountryID As Integer?,
       ByVal FirstName As String,
       ByVal IsActive As Boolean,
       ByVal LastName As String,
       ByVal MiddleName As String,
       ByVal OfficeID As Integer?,
       ByVal PhoneNo As String,
       ByVal SalesPersonUID As Integer?,
       ByVal TaxContactUID As Integer?,
       ByVal HasUser As Boolean,
       ByVal WebUID As Integer?,
       ByVal PhoneCodeCountryID As Integer?,
       ByVal HasTaxReturnReminder As Boolean,
       ByVal CompositeEmailAddress As String,
       ByVal CompositeSocialSecurityNo As String,
       ByVal HasTwoFactor As Boolean
   ) As ProcResult

        Dim SQLParameters As New List(Of SqlParameter)
        Dim userName As String = Nothing
        RENNONOR.LastActivityDateTime = DateTime.Now

        Try

            SQLParameters.Add(Helpers.ParameterHelper.CreateParameter("AdminUID", SqlDbType.Int, ParameterDirection.Input, AdminUID))
            SQLParameters.Add(Helpers.ParameterHelper.CreateParameter("AffiliationID", SqlDbType.Int, ParameterDirection.Input, AffiliationID))
            ' ClientID is InputOutput, so the procedure can hand back the key it saved under; a
            ' null ClientID is still sent as input.
            SQLParameters.Add(Helpers.ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.InputOutput, ClientID))
            SQLParameters.Add(Helpers.ParameterHelper.CreateParameter("ClientRef", SqlDbType.VarChar, ParameterDirection.Input, ClientRef))
            SQLParameters.Add(Helpers.ParameterHelper.CreateParameter("CurrentCountryID", SqlDbType.Int, ParameterDirection.Input, CurrentCountryID))
            SQLParameters.Add(Helpers.ParameterHelper.CreateParameter("FirstName", SqlDbType.VarChar, ParameterDirection.Input, FirstName))
            SQLParameters.Add(Helpers.ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive))
            SQLParameters.Add(Helpers.ParameterHelper.CreateParameter("LastName", SqlDbType.VarChar, ParameterDirection.Input, LastName))
            SQLParameters.Add(Helpers.ParameterHelper.CreateParameter("MiddleName", SqlDbType.VarChar, ParameterDirection.Input, MiddleName))
            SQLParameters.Add(Helpers.ParameterHelper.CreateParameter("OfficeID", SqlDbType.Int, ParameterDirection.Input, OfficeID))
            SQLParameters.Add(Helpers.ParameterHelper.CreateParameter("PhoneNo", SqlDbType.VarChar, ParameterDirection.Input, PhoneNo))
            SQLParameters.Add(Helpers.ParameterHelper.CreateParameter("SalesPersonUID", SqlDbType.Int, ParameterDirection.Input, SalesPersonUID))
            SQLParameters.Add(Helpers.ParameterHelper.CreateParameter("TaxContactUID", SqlDbType.Int, ParameterDirection.Input, TaxContactUID))
            SQLParameters.Add(Helpers.ParameterHelper.CreateParameter("HasUser", SqlDbType.Bit, ParameterDirection.Input, HasUser))
            SQLParameters.Add(Helpers.ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))
            SQLParameters.Add(Helpers.ParameterHelper.CreateParameter("PhoneCodeCountryID", SqlDbType.Int, ParameterDirection.Input, PhoneCodeCountryID))
            SQLParameters.Add(Helpers.ParameterHelper.CreateParameter("HasTaxReturnReminder", SqlDbType.Bit, ParameterDirection.Input, HasTaxReturnReminder))
            SQLParameters.Add(Helpers.ParameterHelper.CreateParameter("CompositeEmailAddress", SqlDbType.VarChar, ParameterDirection.Input, CompositeEmailAddress))
            SQLParameters.Add(Helpers.ParameterHelper.CreateParameter("CompositeSocialSecurityNo", SqlDbType.VarChar, ParameterDirection.Input, CompositeSocialSecurityNo))
            SQLParameters.Add(Helpers.ParameterHelper.CreateParameter("HasTwoFactor", SqlDbType.Bit, ParameterDirection.Input, HasTwoFactor))

            ' The result is built before any security check, so even a rejected call returns the
            ' procedure name, parameters and type.
            Dim result As New ProcResult With {
                .ProcName = "usp_SaveClient",
                .RootName = "Client",
                .Parameters = SQLParameters,
                .ProcType = Enums.ProcType.SAVE
            }

            ' With row security on, a call without WebUID is finalised with True as its last
            ' argument and nothing is executed.
            If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                result.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return result
            End If

            If WebUID.HasValue Then
                Dim userItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)

                If Not userItem.Success Then
                    result.Finalise(userName, Nothing, userItem.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return result
                End If

                userName = userItem.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                ' Looks up full-access role security for the user's role ID taken from the user
                ' row. An empty result is treated as no permission below.
                Dim userRoleSecurityItem = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get((536), userItem.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))

                If Not userRoleSecurityItem.Success Then
                    result.Finalise(userName, Nothing, userRoleSecurityItem.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return result
                End If

                If userRoleSecurityItem.Success AndAlso IsEmpty(userRoleSecurityItem.Data) Then
                    result.Finalise(userName, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
                    Return result
                End If

                ' After the role check passes, the row-level check for this specific ClientID and
                ' WebUID must also return data.
                userRoleSecurityItem = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)

                If Not userRoleSecurityItem.Success Then
                    result.Finalise(userName, Nothing, userRoleSecurityItem.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return result
                End If

                If userRoleSecurityItem.Success AndAlso IsEmpty(userRoleSecurityItem.Data) Then
                    result.Finalise(userName, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
                    Return result
                End If
            End If

            ' Shown only after the security checks pass, while the outer Finally always hides it.
            RENNONOR.ShowDALHourGlass?.Invoke()
            Dim db As New Connection
            Dim sqlCmd As SqlCommand
            Dim start As Long = DateTime.Now.Ticks

            Try

                If Not db.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(db.ConnectionError)

                ' create the Command object
                sqlCmd = New SqlCommand With {
                    .Connection = db.Conn,
                    .CommandType = CommandType.StoredProcedure,
                    .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_SaveClient),
                    .CommandText = result.ProcName
                }

                ' add the collection of parameters
                sqlCmd.Parameters.AddRange(SQLParameters.ToArray)

                ' execute the save statement
                sqlCmd.ExecuteNonQuery()

                ' get the return parameters
                If sqlCmd.Parameters("@ClientID").Value Is DBNull.Value Then
                    ' Raised when the procedure returns no key. The general catch below turns it
                    ' into a failed result, not an exception for the caller.
                    Throw New Exception("No value was returned for ClientID")
                Else
                    result.ReturnValue = sqlCmd.Parameters("@ClientID").Value
                End If

                ' The web-cache expiry record is saved only when not running as web, and only
                ' after a successful execute.
                If Not RENNONOR.IsWeb Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(Enums.DBProcData.usp_SaveClient)
                result.Finalise(userName, start, Nothing, Nothing, Nothing, False)
                Return result

            Catch error1 As SqlException
                result.Finalise(userName, start, Nothing, Nothing, error1, False)
                Return result
            Catch ex As Exception
                result.Finalise(userName, start, Nothing, ex, Nothing, False)
                Return result
            Finally
                ' Runs after success and failure alike, because Finally runs before any Return in
                ' the Try or Catch blocks takes effect.
                CacheExpiry.ExpireSaveRelatedCache()
                If db IsNot Nothing Then db.CloseConn()
                db.Dispose()
            End Try

        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

    ''' <summary>
    ''' Runs usp_DeleteClient for one ClientID. There is no WebUID, so no user-based security check
    ''' is made.
    ''' </summary>
    Public Function Delete(ByVal ClientID As Integer?) As ProcResult

        Dim SQLParameters As New List(Of SqlParameter)
        Dim userName As String = Nothing
        RENNONOR.LastActivityDateTime = DateTime.Now

        Try

            SQLParameters.Add(Helpers.ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))

            Dim result As New ProcResult With {
                .ProcName = "usp_DeleteClient",
                .RootName = "Client",
                .Parameters = SQLParameters,
                .ProcType = Enums.ProcType.DELETE
            }

            ' With row security on, every delete stops here with True passed to Finalise, whatever
            ' ClientID is given.
            If RENNONOR.IsRowSecurity Then
                result.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return result
            End If

            RENNONOR.ShowDALHourGlass?.Invoke()
            Dim db As New Connection
            Dim sqlCmd As SqlCommand
            Dim start As Long = DateTime.Now.Ticks

            Try

                If Not db.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(db.ConnectionError)

                ' create the Command object
                sqlCmd = New SqlCommand With {
                    .Connection = db.Conn,
                    .CommandType = CommandType.StoredProcedure,
                    .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_DeleteClient),
                    .CommandText = result.ProcName
                }

                ' add the collection of parameters
                sqlCmd.Parameters.AddRange(SQLParameters.ToArray)

                ' execute the delete statement
                sqlCmd.ExecuteNonQuery()
                ' As in Save, this only runs when not running as web and only when the delete
                ' statement completed.
                If Not RENNONOR.IsWeb Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(Enums.DBProcData.usp_DeleteClient)
                ' userName is never set in this method, so Finalise always receives Nothing for
                ' it.
                result.Finalise(userName, start, Nothing, Nothing, Nothing, False)
                Return result

            Catch error1 As SqlException
                result.Finalise(userName, start, Nothing, Nothing, error1, False)
                Return result
            Catch ex As Exception
                result.Finalise(userName, start, Nothing, ex, Nothing, False)
                Return result
            Finally
                ' Runs whether the delete succeeded or failed, before the connection is closed.
                CacheExpiry.ExpireDeleteRelatedCache()
                If db IsNot Nothing Then db.CloseConn()
                db.Dispose()
            End Try

        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

End Class
End Namespace
