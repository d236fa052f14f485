' Reads and saves the FATCA asset details of a tax return through stored procedures, keeping read
' results in an in-memory cache held by each API instance. Get checks the caller's WebUID, drops
' expired cache entries, and reuses a matching cached item or loads one from
' usp_GetTaxReturn_FATCAAsset. It then passes the result through ApplyLinq. Save checks user, role
' and row security, gathers before and after values for the change log, runs
' usp_SaveTaxReturn_FATCAAsset, and logs the changes on success. Both methods hide the hourglass
' in an outer Finally, so every exit, including early returns, runs that step.
Option Strict On

Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos.TaxReturn_FATCAAsset
Imports SqlClient = Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxReturn_FATCAAsset

  Public Class API

    ''' <summary>
    ''' Server, database and login that Get and Save use to open a fresh connection on each call.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Read results kept between Get calls. Within this class, an item is added only after a
    ''' successful fill and removed only by the expiry pass in Get.
    ''' </summary>
    Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "TaxReturn_FATCAAsset"

    Public Sub New(appDbCredentials As AppDBCredentials)
      Me._appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' True only when exactly one cached item has this id. Ids are set from DateTime ticks when Get
    ''' loads data.
    ''' </summary>
    Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        Return CacheItemList.Where(Function(item As CacheItem) item.CacheItemID = id).Count = 1
      End Get
    End Property

    ''' <summary>
    ''' Returns a cached or freshly loaded item, filtered for WebUID. With row security on and no
    ''' WebUID, it ends early without touching the cache or the database. A failed user lookup is
    ''' reported through Finalise with that lookup's error message.
    ''' </summary>
    Public Function [Get](Optional TaxReturnID As Integer? = Nothing,
                          Optional WebUID As Integer? = Nothing) As CacheItem


      ' This is the candidate result, replaced by a cached item on a hit. Only stored items carry
      ' data, so an unset MasterData below means a cache miss and triggers the database load.
      Dim newCacheItem As New CacheItem(TaxReturnID) With
      {
          .ProcName = "usp_GetTaxReturn_FATCAAsset",
          .RootName = "TaxReturn_FATCAAsset",
          .RootDisplayName = "TDO"
      }

      'Used to audit the transaction as to which user requested this data
      Dim userName As String = Nothing

      'DB Cache Expiry handling
      TELRAREL.Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now

      Try

        'If RowSecurity is turned on and WebUID is NULL, return an empty dataset
        If TELRAREL.Common.Helpers.RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
          newCacheItem.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
          Return newCacheItem
        End If

        If WebUID.HasValue Then

          Dim userCacheresult As Framework.CacheItem = TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
          If Not userCacheresult.Success Then
            newCacheItem.Finalise(userName, Nothing, userCacheresult.ExtendedErrorMessage,
                               Nothing, Nothing, False)
            Return newCacheItem
          End If

          ' Only the first row of the user lookup supplies the name passed to every later Finalise
          ' call.
          userName = userCacheresult.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)

        End If

        'The user has access so now see if the data exists in the cache already
        'First expire any old items in the cache
        For n = 1 To CacheItemList.Count
          ' Rotates the collection once: each of the Count items counted at loop start is taken
          ' and put back only if it has not expired. For example, three items with one expired
          ' leaves two. The default backing store is a FIFO queue, so the surviving items keep
          ' their order.
          Dim taken As CacheItem = Nothing
          If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
        Next
        ' Searches from the latest expiry first, so when several items match, the one that lives
        ' longest is reused. An item is reused when ExactMatch holds for its TaxReturnID and the
        ' requested one; max-rows items go through the same test.
        For Each item As CacheItem In CacheItemList.OrderByDescending(Function(i As CacheItem) i.ExpiryDateTime)

          If item.IsMaxRows Then
            If Not TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
              Continue For
            End If
            newCacheItem = item
            Exit For

          End If

          If TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
            newCacheItem = item
            Exit For

          End If
        Next

        ' On a cache miss, the new item gets a ticks-based id plus the per-procedure timeout,
        ' cache expiry and row limit from DataLayer before the query runs.
        If newCacheItem.MasterData Is Nothing Then
          newCacheItem.CacheItemID = Date.Now.Ticks
          newCacheItem.QueryTimeout = TELRAREL.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxReturn_FATCAAsset)
          newCacheItem.CacheExpiryMins = TELRAREL.Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxReturn_FATCAAsset)
          newCacheItem.MaxRows = TELRAREL.Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxReturn_FATCAAsset)

          Dim dbc As New Connection
          Dim sc As SqlClient.SqlCommand
          Dim sda As New SqlClient.SqlDataAdapter
          Dim dt As New DataTable
          Dim initTime As Long = DateTime.Now.Ticks
          newCacheItem.Parameters = newCacheItem.SQLParameters

          Try
            ' The hourglass is shown only on the database path; the outer Finally hides it on
            ' every exit.
            TELRAREL.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

            ' A failed open becomes an exception so the Catch below records the connection error
            ' through Finalise.
            If Not dbc.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
              Throw New Exception(dbc.ConnectionError)
            End If

            sc = New SqlClient.SqlCommand With
                            {
                                .Connection = dbc.Conn,
                                .CommandType = CommandType.StoredProcedure,
                                .CommandTimeout = newCacheItem.QueryTimeout,
                                .CommandText = newCacheItem.ProcName
                            }

            sc.Parameters.AddRange(newCacheItem.SQLParameters.ToArray)

            sda.SelectCommand = sc

            ' BeginLoadData and EndLoadData suspend notifications, index upkeep and constraint
            ' checks during Fill, then restore them.
            dt.BeginLoadData()
            sda.Fill(dt)
            dt.EndLoadData()

            'Now apply any MaxRows logic
            Dim rowCount As Integer = dt.Rows.Count
            ' MaxRows is nullable. When it has no value the comparison yields Nothing, which the
            ' If treats as false, so nothing is cut. For example, 2,500 rows with MaxRows 1000
            ' keeps the first 1000 rows and flags the item IsMaxRows.
            If rowCount > newCacheItem.MaxRows Then
              newCacheItem.IsMaxRows = True
              dt = dt.AsEnumerable.Take(newCacheItem.MaxRows.Value).CopyToDataTable
            End If

            newCacheItem.MasterData = dt
            ' The item is cached before Finalise, and only when Fill and the row cut did not
            ' throw, so a failed load is never stored.
            CacheItemList.Add(newCacheItem)

            newCacheItem.Finalise(userName, initTime, Nothing, Nothing, Nothing, False)

          Catch ex As SqlClient.SqlException
            ' SQL errors and other errors go to different Finalise arguments. When Success is then
            ' false, the item is returned below without ApplyLinq.
            newCacheItem.Finalise(userName, initTime, Nothing, Nothing, ex, False)

          Catch ex As Exception
            newCacheItem.Finalise(userName, initTime, Nothing, ex, Nothing, False)

          Finally
            ' Closes and disposes the connection and the adapter whether or not the load
            ' succeeded.
            If dbc IsNot Nothing Then
              dbc.CloseConn()
            End If
            dbc.Dispose()
            sda.Dispose()
          End Try

          If Not newCacheItem.Success Then
            Return newCacheItem
          End If
        End If

        'Now apply any MaxRows logic
        If newCacheItem.IsMaxRows Then
          ' Cache hits keep their IsMaxRows flag, so this handler runs for them as well as for
          ' freshly truncated loads.
          TELRAREL.Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(newCacheItem)
        End If

        'Now apply any Linq filtering
        Return newCacheItem.ApplyLinq(WebUID)

      Finally
        TELRAREL.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
      End Try

    End Function

    ''' <summary>
    ''' Saves one FATCA asset record and returns a ProcResult whose ReturnValue is the TaxReturnID
    ''' sent back by the procedure. A TaxReturnID with a value marks an update (change-log type 2);
    ''' Nothing marks an insert (type 1). Security checks run in order: user lookup, role access,
    ''' then row access for ClientID. The first failure ends the call with its message.
    ''' </summary>
    Public Function Save(TaxReturnID As Integer?, FATCAAssetYNAnswerID As Integer?, FBARAssetCountryText As String, Optional WebUID As Integer? = Nothing, Optional ClientID As Integer? = Nothing) As ProcResult

      Dim params As New List(Of SqlClient.SqlParameter)
      Dim userName As String = Nothing
      Dim doCRUDLogic As Boolean = TaxReturnID.HasValue
      ' Starts from the global setting; when a WebUID is given, the user's own HASCHANGELOG flag
      ' replaces it.
      Dim doChangeLog As Boolean = TELRAREL.Common.Helpers.RENNONOR.HasChangeLog

      'DB Cache Expiry handling
      TELRAREL.Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now

      Try
        ' InputOutput so the procedure can hand back the saved id, which is read after
        ' ExecuteNonQuery.
        params.Add(Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.InputOutput, TaxReturnID))
        params.Add(Helpers.ParameterHelper.CreateParameter("FATCAAssetYNAnswerID", SqlDbType.Int, ParameterDirection.Input, FATCAAssetYNAnswerID))
        params.Add(Helpers.ParameterHelper.CreateParameter("FBARAssetCountryText", SqlDbType.VarChar, ParameterDirection.Input, FBARAssetCountryText))
        params.Add(Helpers.ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

        'Prepare the proc result for the save
        Dim result As New ProcResult With
        {
            .ProcName = "usp_SaveTaxReturn_FATCAAsset",
            .RootName = "TaxReturn_FATCAAsset",
            .Parameters = params,
            .ProcType = Constants.Enums.ProcType.SAVE
        }

        'If RowSecurity is turned on and WebUID is NULL, return an empty dataset
        If TELRAREL.Common.Helpers.RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
          result.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
          Return result
        End If

        'Is there a WebUID
        If WebUID.HasValue Then
          Dim userCacheresult As Framework.CacheItem = TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
          If Not userCacheresult.Success Then
            result.Finalise(userName, Nothing, userCacheresult.ExtendedErrorMessage,
                               Nothing, Nothing, False)
            Return result
          End If

          userName = userCacheresult.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
          doChangeLog = userCacheresult.Data.Rows(0).Field(Of Boolean)(DBUser_DALSecurity.Fields.HASCHANGELOG)

          'is the user allowed to edit this
          userCacheresult = TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, userCacheresult.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))
          If Not userCacheresult.Success Then
            result.Finalise(userName, Nothing, userCacheresult.ExtendedErrorMessage,
                               Nothing, Nothing, False)
            Return result
          End If
          ' Role access is granted only when the lookup returns rows; an empty result refuses the
          ' edit.
          If TELRAREL.Common.Helpers.GeneralHelpers.IsEmpty(userCacheresult.Data) Then
            result.Finalise(userName, Nothing, "The current user does not have role security permission to edit this data",
                               Nothing, Nothing, False)
            Return result
          End If

          'Are we allowed to edit this Client
          userCacheresult = TELRAREL.Common.Helpers.RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
          If Not userCacheresult.Success Then
            result.Finalise(userName, Nothing, userCacheresult.ExtendedErrorMessage,
                               Nothing, Nothing, False)
            Return result
          End If
          ' Row security is checked for the given ClientID; no rows means the user may not edit
          ' that client.
          If TELRAREL.Common.Helpers.GeneralHelpers.IsEmpty(userCacheresult.Data) Then
            result.Finalise(userName, Nothing, "The current user does not have row security permission to edit this data",
                               Nothing, Nothing, False)
            Return result
          End If

        End If

        TELRAREL.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

        'Is there any CRUD logic
        Dim crudHelper As New Helpers.ChangeLogHelper(doCRUDLogic, False, False)
        Dim currentData As CacheItem = Nothing

        Dim TaxReturnIDOriginal As Integer?
        Dim FATCAAssetYNAnswerIDOriginal As Integer?
        Dim FBARAssetCountryTextOriginal As String = Nothing

        ' Before and after values are gathered only when change logging is on. For an insert the
        ' originals stay Nothing, so each supplied value is compared against Nothing.
        If doChangeLog Then

          If doCRUDLogic Then

            ' Reads the current row through DataLayer. A failed read stops the save before any
            ' database write.
            currentData = TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_FATCAAsset.Get(TaxReturnID, WebUID)
            If Not currentData.Success Then
              result.Finalise(Nothing, Nothing, currentData.ExtendedErrorMessage,
                                 Nothing, Nothing, False)
              Return result
            End If

            If TELRAREL.Common.Helpers.GeneralHelpers.IsNotEmpty(currentData.Data) Then
              TaxReturnIDOriginal = currentData.Data.Rows(0).Field(Of Integer?)(Fields.TAXRETURNID)
              FATCAAssetYNAnswerIDOriginal = currentData.Data.Rows(0).Field(Of Integer?)(Fields.FATCAASSETYNANSWERID)
              FBARAssetCountryTextOriginal = currentData.Data.Rows(0).Field(Of String)(Fields.FBARASSETCOUNTRYTEXT)

            End If

          End If

          crudHelper.Compare(Of Integer?)("TaxReturnID", TaxReturnID, TaxReturnIDOriginal, Nothing, Nothing, False)
          ' Besides the ids, the Y/N answer names are looked up for both values so the change text
          ' shows readable labels. The null-conditional gives Nothing when SafeRows finds no row.
          crudHelper.Compare(Of Integer?)("8938 Assets Above Threshold?", FATCAAssetYNAnswerID, FATCAAssetYNAnswerIDOriginal,
                                          If(FATCAAssetYNAnswerID.HasValue, TELRAREL.Common.Helpers.GeneralHelpers.SafeRows(TELRAREL.Common.Helpers.RENNONOR.DataLayer.YNAnswer.Get(False, FATCAAssetYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing),
                                          If(FATCAAssetYNAnswerIDOriginal.HasValue, TELRAREL.Common.Helpers.GeneralHelpers.SafeRows(TELRAREL.Common.Helpers.RENNONOR.DataLayer.YNAnswer.Get(False, FATCAAssetYNAnswerIDOriginal, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing),
                                          False
                                         )
          crudHelper.Compare(Of String)("Foreign Financial Account Countries", FBARAssetCountryText, FBARAssetCountryTextOriginal, Nothing, Nothing, False)

        End If

        Dim dbc As New Connection

        Dim sc As SqlClient.SqlCommand
        Dim initTime As Long = DateTime.Now.Ticks
        Dim rtnID As Integer? = Nothing
        Dim parentName As String = Nothing

        Try

          'Make the connection
          If Not dbc.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
            Throw New Exception(dbc.ConnectionError)
          End If

          'Open a SQL command object with all the corresponding parameters
          sc = New SqlClient.SqlCommand With
                    {
                        .Connection = dbc.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = TELRAREL.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveTaxReturn_FATCAAsset),
                        .CommandText = result.ProcName
                    }
          sc.Parameters.AddRange(params.ToArray)

          sc.ExecuteNonQuery()

          ' A DBNull id means the procedure produced no key. The thrown exception is caught by the
          ' general Catch, which records it through Finalise.
          If sc.Parameters("@TaxReturnID").Value Is DBNull.Value Then
            Throw New Exception("No value was returned for TaxReturnID")
          Else
            ' DirectCast to Integer? works because a boxed Integer unboxes to its nullable form.
            result.ReturnValue = DirectCast(sc.Parameters("@TaxReturnID").Value, Integer?)
          End If

          ' Outside the web host, the save is also recorded against this procedure through
          ' DBWebCacheExpiry.
          If Not TELRAREL.Common.Helpers.RENNONOR.IsWeb Then TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_SaveTaxReturn_FATCAAsset)

          result.Finalise(userName, initTime, Nothing, Nothing, Nothing, False)

        Catch ex As SqlClient.SqlException
          result.Finalise(userName, initTime, Nothing, Nothing, ex, False)

        Catch ex As Exception
          result.Finalise(userName, initTime, Nothing, ex, Nothing, False)

        Finally
          ' Runs in Finally, so related caches are expired even when the save failed.
          CacheExpiry.ExpireSaveRelatedCache()

          ' The change log is written only after a successful save that changed something. The
          ' saved row is read again to take its TAXRETURNFULLNAME as the display key.
          If doChangeLog AndAlso
             result.Success AndAlso
             crudHelper.HasChanges Then

            Dim keyName As CacheItem = TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_FATCAAsset.Get(result.ReturnValue, WebUID)
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.ChangeLog.Save(Nothing,
                                               If(doCRUDLogic, 2, 1),
                                               crudHelper.ChangeText,
                                               result.ReturnValue,
                                               TELRAREL.Common.Helpers.GeneralHelpers.SafeRows(keyName.Data, 0)?.Field(Of String)(Fields.TAXRETURNFULLNAME),
                                               rtnID,
                                               parentName,
                                               Constants.Enums.DBChangeLogKey.TaxReturn_FATCAAsset,
                                               WebUID,
                                               Nothing,
                                               Nothing
                                             )

          End If

          ' The connection is closed and disposed on every path, after the change log step.
          If dbc IsNot Nothing Then dbc.CloseConn()
          dbc.Dispose()
        End Try

        Return result

      Finally
        TELRAREL.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
      End Try

    End Function

  End Class

End Namespace
