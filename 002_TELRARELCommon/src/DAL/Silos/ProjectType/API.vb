' Reads, saves and deletes project type records through three stored procedures, using the
' credentials given at construction to open a new connection for each call. Get answers from an
' in-memory list of CacheItem results when a live entry covers the requested filters. Otherwise it
' runs the query, caps the rows, stores the result in that list and narrows it with ApplyLinq.
' Save and Delete run their procedures and report the outcome in a ProcResult. Their Finally
' blocks call CacheExpiry, so related cached results are expired whether the call succeeded or
' failed. Every public method stamps RENNONOR.LastActivityDateTime and hides the hourglass in an
' outer Finally.
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers

#Region "Namespace: TELRAREL.Common.DAL.Silos.ProjectType"
Namespace DAL.Silos.ProjectType

  Public Class API

#Region "Variables"

    ''' <summary>
    ''' Held for the life of the instance; every method opens its own Connection with these four
    ''' values rather than keeping one open.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials

#End Region

#Region "Enable Caching"

    ''' <summary>
    ''' Cache of Get results for this instance, held in a thread-safe collection so concurrent calls
    ''' can take and add items; Get adds an entry only after its MasterData is filled.
    ''' </summary>
    Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "ProjectType"
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        ' True only when exactly one cached item has this CacheItemID, which Get sets from
        ' Date.Now.Ticks; zero or several matches both give False.
        Return ((From item In CacheItemList Where item.CacheItemID = id).Count = 1)
      End Get
    End Property

#End Region

#Region "Constructor"

    Sub New(appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

#End Region

#Region "Get Functions"

    ''' <summary>Gets ProjectType</summary>
    Public Function [Get](Optional ByVal IsActive As Boolean = False, Optional ByVal ProjectTypeID As Integer? = Nothing, Optional ByVal TaxAuthorityID As Integer? = Nothing, Optional FilterExtensionTypeID As Integer? = Nothing) As CacheItem
      ' Starts as a new CacheItem holding the requested filters; unless a cached entry replaces
      ' it, the MasterData Is Nothing check below treats the call as a miss.
      Dim result As New CacheItem(IsActive, ProjectTypeID, TaxAuthorityID, FilterExtensionTypeID)
      result.ProcName = "usp_GetProjectType"
      result.RootName = "ProjectType"
      result.RootDisplayName = "ProjectType"
      Dim UserThemeCode As String = Nothing

      RENNONOR.LastActivityDateTime = Date.Now

      Try

        ' Removes expired entries by taking one item per pass, Count times, and adding back only
        ' those whose ExpiryDateTime is still in the future. A failed TryTake just skips a pass.
        ' Re-added items go to the back, so with no other thread adding, each original item is
        ' visited once.
        For n = 1 To CacheItemList.Count
          Dim taken As CacheItem = Nothing
          If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
        Next

        ' Entries that expire latest are tried first, so the most recently fetched covering result
        ' wins.
        For Each item In CacheItemList.OrderByDescending(Function(ci) (ci.ExpiryDateTime))
          If item.IsMaxRows Then 'IsMaxRows only applies when all records were not fetched
            ' A truncated result reflects only its own exact query, so all four filters must match
            ' before it can be reused.
            If Not GeneralHelpers.ExactMatch(item.IsActive, IsActive) Then Continue For
            If Not GeneralHelpers.ExactMatch(item.ProjectTypeID, ProjectTypeID) Then Continue For
            If Not GeneralHelpers.ExactMatch(item.TaxAuthorityID, TaxAuthorityID) Then Continue For
            If Not GeneralHelpers.ExactMatch(item.FilterExtensionTypeID, FilterExtensionTypeID) Then Continue For
            result = item
            Exit For
          Else 'Since IsMaxRows is False, this cache item contains all items for the parameters specified, so we can filter them in-memory a bit more before getting from database
            ' A complete result can serve narrower requests. An entry fetched with IsActive False
            ' covers either value, and one with no ProjectTypeID or TaxAuthorityID covers any
            ' requested ID. For example, an entry (False, Nothing, Nothing) serves a request
            ' (True, 5, Nothing), and ApplyLinq then keeps active rows with ID 5.
            ' FilterExtensionTypeID must always match.
            If item.IsActive AndAlso item.IsActive <> IsActive Then Continue For
            If item.ProjectTypeID.HasValue AndAlso Not GeneralHelpers.ExactMatch(item.ProjectTypeID, ProjectTypeID) Then Continue For
            If item.TaxAuthorityID.HasValue AndAlso Not GeneralHelpers.ExactMatch(item.TaxAuthorityID, TaxAuthorityID) Then Continue For
            If Not GeneralHelpers.ExactMatch(item.FilterExtensionTypeID, FilterExtensionTypeID) Then Continue For
            result = item
            Exit For
          End If
        Next

        ' Cache miss: fetch from the database and fill this new entry.
        If result.MasterData Is Nothing Then

          ' The tick value identifies this entry for CacheExists.
          result.CacheItemID = Date.Now.Ticks
          ' Timeout, expiry minutes and row cap all come from per-procedure settings on
          ' RENNONOR.DataLayer.
          result.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetProjectType)
          result.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetProjectType)
          result.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetProjectType)

          Using dbConnection As New Connection, sqlDA As New SqlDataAdapter
            Dim SQLCommand As SqlCommand
            Dim dt As New DataTable
            Dim begin As Long = Date.Now.Ticks
            result.Parameters = result.SQLParameters

            Try

              RENNONOR.ShowDALHourGlass?.Invoke()

              ' A failed open is turned into an exception so the generic Catch below records
              ' ConnectionError on the result.
              If Not dbConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                Throw New Exception(dbConnection.ConnectionError)
              End If

              SQLCommand = New SqlCommand With {.Connection = dbConnection.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = result.QueryTimeout, .CommandText = result.ProcName}
              SQLCommand.Parameters.AddRange(result.SQLParameters.ToArray)
              sqlDA.SelectCommand = SQLCommand
              ' BeginLoadData suspends notifications and constraint checks during Fill;
              ' EndLoadData restores them.
              dt.BeginLoadData()
              sqlDA.Fill(dt)
              dt.EndLoadData()

              'IsMaxRows would indicate that the results returned were maxed out and user should be prompted to refine the query to return more specific results
              If dt.Rows.Count > result.MaxRows Then
                ' For example, with MaxRows 500 and 620 rows returned, the first 500 are kept and
                ' the entry is flagged, which limits later reuse to exact filter matches.
                result.IsMaxRows = True
                dt = dt.AsEnumerable.Take(result.MaxRows).CopyToDataTable
              End If

              result.MasterData = dt
              ' Added only after a successful fill, so a failed query is never cached; Finalise
              ' runs after the Add.
              CacheItemList.Add(result)
              result.Finalise(UserThemeCode, begin)

            Catch ex As SqlException
              ' SqlException must be caught before Exception because it derives from it; each is
              ' passed in a different Finalise argument slot.
              result.Finalise(UserThemeCode, begin, , , ex)
            Catch ex As Exception
              result.Finalise(UserThemeCode, begin, , ex)
            Finally
              'We are finished with the database so release connection back into pool
              dbConnection.CloseConn()
            End Try

          End Using

          'Check for errors and exit if error encountered querying database before searching result!
          If Not result.Success Then Return result

        End If

        ' Runs for both fresh and cached truncated results, so the handler is invoked on every
        ' call that returns capped data.
        If result.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(result)

        ' Narrows the possibly broader entry to the three requested filters; FilterExtensionTypeID
        ' is not passed because the entry already matched it exactly.
        Return result.ApplyLinq(IsActive, ProjectTypeID, TaxAuthorityID)

      Finally
        ' Runs on every exit, including the early return on failure and cache hits where the
        ' hourglass was never shown.
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try

    End Function

#End Region

#Region "Save and Delete Functions"

    ''' <summary>Inserts or updates ProjectType</summary>
    Public Function Save(DefaultDueDay As Integer?, DefaultDueMonthID As Integer?, DefaultFilingMethodID As Integer?, HasParentProject As Boolean, IsActive As Boolean, IsMultiYear As Boolean, ProjectTypeCode As String, ProjectTypeID As Integer?, ProjectTypeName As String, TaxAuthorityID As Integer?, DefaultDueYearOffset As Integer?) As ProcResult
      Dim parameters As New List(Of SqlParameter)
      Dim UserThemeCode As String = Nothing

      RENNONOR.LastActivityDateTime = Date.Now

      Try
        ' Parameters are built outside the inner Try, so an exception here reaches the caller
        ' without a ProcResult; only the outer Finally runs.
        parameters.Add(Helpers.ParameterHelper.CreateParameter("DefaultDueDay", SqlDbType.Int, ParameterDirection.Input, DefaultDueDay))
        parameters.Add(Helpers.ParameterHelper.CreateParameter("DefaultDueMonthID", SqlDbType.Int, ParameterDirection.Input, DefaultDueMonthID))
        parameters.Add(Helpers.ParameterHelper.CreateParameter("DefaultFilingMethodID", SqlDbType.Int, ParameterDirection.Input, DefaultFilingMethodID))
        parameters.Add(Helpers.ParameterHelper.CreateParameter("HasParentProject", SqlDbType.Bit, ParameterDirection.Input, HasParentProject))
        parameters.Add(Helpers.ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive))
        parameters.Add(Helpers.ParameterHelper.CreateParameter("IsMultiYear", SqlDbType.Bit, ParameterDirection.Input, IsMultiYear))
        parameters.Add(Helpers.ParameterHelper.CreateParameter("ProjectTypeCode", SqlDbType.VarChar, ParameterDirection.Input, ProjectTypeCode))
        ' InputOutput, so the caller's value goes in and the value the procedure writes back is
        ' read after execution as the saved ID.
        parameters.Add(Helpers.ParameterHelper.CreateParameter("ProjectTypeID", SqlDbType.Int, ParameterDirection.InputOutput, ProjectTypeID))
        parameters.Add(Helpers.ParameterHelper.CreateParameter("ProjectTypeName", SqlDbType.VarChar, ParameterDirection.Input, ProjectTypeName))
        parameters.Add(Helpers.ParameterHelper.CreateParameter("TaxAuthorityID", SqlDbType.Int, ParameterDirection.Input, TaxAuthorityID))
        parameters.Add(Helpers.ParameterHelper.CreateParameter("DefaultDueYearOffset", SqlDbType.Int, ParameterDirection.Input, DefaultDueYearOffset))

        Dim result As ProcResult = New ProcResult With {.ProcName = "usp_SaveProjectType", .RootName = "ProjectType", .Parameters = parameters, .ProcType = DAL.Constants.Enums.ProcType.SAVE}

        RENNONOR.ShowDALHourGlass?.Invoke()

        Using dbConnection As New Connection
          Dim SQLCommand As SqlCommand
          Dim begin As Long = Date.Now.Ticks

          Try

            If Not dbConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
              Throw New Exception(dbConnection.ConnectionError)
            End If

            SQLCommand = New SqlCommand With {.Connection = dbConnection.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveProjectType), .CommandText = result.ProcName}
            SQLCommand.Parameters.AddRange(parameters.ToArray)
            SQLCommand.ExecuteNonQuery()

            ' A DBNull output is turned into an exception so the result is finalised as a failure
            ' rather than returned with an empty ID.
            If SQLCommand.Parameters("@ProjectTypeID").Value Is DBNull.Value Then Throw New Exception("No value was returned for ProjectTypeID")

            ' The ID from the output parameter is what callers receive as the result's
            ' ReturnValue.
            result.ReturnValue = SQLCommand.Parameters("@ProjectTypeID").Value

            ' Non-web callers record this procedure's change through DBWebCacheExpiry; web callers
            ' skip it.
            If Not RENNONOR.IsWeb Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_SaveProjectType)
            result.Finalise(UserThemeCode, begin)

          Catch ex As SqlException
            result.Finalise(UserThemeCode, begin, , , ex)
          Catch ex As Exception
            result.Finalise(UserThemeCode, begin, , ex)
          Finally
            ' Runs even when the save failed, so related cached results are expired on every
            ' attempt.
            CacheExpiry.ExpireSaveRelatedCache()

            'We are finished with the database so release connection back into pool
            dbConnection.CloseConn()
          End Try

        End Using

        Return result

      Finally
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try

    End Function

    ''' <summary>Deletes ProjectType</summary>
    Public Function Delete(ProjectTypeID As Integer?) As ProcResult
      Dim parameters As New List(Of SqlParameter)
      Dim UserThemeCode As String = Nothing

      RENNONOR.LastActivityDateTime = Date.Now

      Try
        ' Input only, and no output is checked afterwards, so success means only that the
        ' procedure ran without error.
        parameters.Add(Helpers.ParameterHelper.CreateParameter("ProjectTypeID", SqlDbType.Int, ParameterDirection.Input, ProjectTypeID))
        Dim result As ProcResult = New ProcResult With {.ProcName = "usp_DeleteProjectType", .RootName = "ProjectType", .Parameters = parameters, .ProcType = DAL.Constants.Enums.ProcType.DELETE}

        RENNONOR.ShowDALHourGlass?.Invoke()

        Using dbConnection As New Connection
          Dim begin As Long = Date.Now.Ticks

          Try

            If Not dbConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
              Throw New Exception(dbConnection.ConnectionError)
            End If

            Dim SQLCommand As New SqlCommand With {.Connection = dbConnection.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteProjectType), .CommandText = result.ProcName}
            SQLCommand.Parameters.AddRange(parameters.ToArray)
            SQLCommand.ExecuteNonQuery()

            If Not RENNONOR.IsWeb Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_DeleteProjectType)
            result.Finalise(UserThemeCode, begin)

          Catch ex As SqlException
            result.Finalise(UserThemeCode, begin, , , ex)
          Catch ex As Exception
            result.Finalise(UserThemeCode, begin, , ex)
          Finally
            ' Runs even when the delete failed, so related cached results are expired on every
            ' attempt.
            CacheExpiry.ExpireDeleteRelatedCache()

            'We are finished with the database so release connection back into pool
            dbConnection.CloseConn()
          End Try

        End Using

        ' Exceptions caught above were passed to Finalise rather than rethrown, so callers inspect
        ' this result to learn the outcome.
        Return result

      Finally
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try

    End Function

#End Region

  End Class

End Namespace
#End Region
