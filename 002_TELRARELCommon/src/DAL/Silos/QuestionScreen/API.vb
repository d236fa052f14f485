' Reads, saves and deletes question screen records through the usp_GetQuestionScreen,
' usp_SaveQuestionScreen and usp_DeleteQuestionScreen stored procedures, using the credentials
' handed to the constructor for every connection. Get first drops expired entries from the
' in-memory cache and reuses a cached table whose keys cover the request. Otherwise it runs the
' procedure and caches the result. Each result it returns comes from CacheItem.ApplyLinq or from a
' failed query. Save and Delete clear this cache and several related ones through CacheExpiry,
' even on failure, so later reads go back to the database. Database errors are recorded on the
' returned object through Finalise rather than thrown.
Imports TELRAREL.Common.DAL.Constants
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.QuestionScreen
  Public Class API
    ''' <summary>
    ''' Server, database, user name and password given to each OpenConn call in Get, Save and
    ''' Delete.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials

    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
      Me._appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Thread-safe store of cached results, shared by every Get call on this instance; it is Friend
    ''' so that CacheExpiry can clear it.
    ''' </summary>
    Friend Property CacheItemList As System.Collections.Concurrent.BlockingCollection(Of CacheItem) = New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "QuestionScreen"
    ''' <summary>
    ''' Default property, so api(id) works; it is True only when exactly one entry has that ID, so
    ''' two entries with the same ID also give False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(ByVal id As Int64) As Boolean
      Get
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
      End Get
    End Property

    Public Function [Get](Optional ByVal WinScreenID As Integer? = Nothing, Optional ByVal QuestionID As Integer? = Nothing) As CacheItem
      ' Starts as an empty request item; if no cached entry is chosen below, it still has no
      ' MasterData and that triggers a database query.
      Dim workItem As CacheItem = New CacheItem(WinScreenID, QuestionID)
      workItem.ProcName = "usp_GetQuestionScreen"
      workItem.RootName = "QuestionScreen"
      workItem.RootDisplayName = "QuestionScreen"
      Dim CurrentUserID As String = Nothing

      RENNONOR.LastActivityDateTime = DateTime.Now

      Try
        ' Runs once per entry counted at the start: each entry is taken out and put back only if
        ' still unexpired, e.g. three entries with one expired leave two.
        For n = 1 To Me.CacheItemList.Count
          Dim taken As CacheItem = Nothing
          If Me.CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then Me.CacheItemList.Add(taken)
        Next

        ' Latest expiry first, so the freshest matching entry is the one reused.
        For Each item In Me.CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
          ' A truncated entry is reused only for exactly the same keys, since rows past the cap
          ' were dropped and a narrower filter over it could come out incomplete.
          If item.IsMaxRows Then
            If GeneralHelpers.ExactMatch(item.WinScreenID, WinScreenID) AndAlso
                GeneralHelpers.ExactMatch(item.QuestionID, QuestionID) Then
              workItem = item
              Exit For
            End If
            Continue For
          End If

          ' An untruncated entry fetched with no key covers any requested value for that key,
          ' because ApplyLinq filters it afterwards; e.g. a cached (Nothing, 5) entry can serve a
          ' request for (3, 5).
          If Not item.WinScreenID.HasValue OrElse GeneralHelpers.ExactMatch(item.WinScreenID, WinScreenID) Then
            If Not item.QuestionID.HasValue OrElse GeneralHelpers.ExactMatch(item.QuestionID, QuestionID) Then
              workItem = item
              Exit For
            End If
          End If
        Next

        If workItem.MasterData Is Nothing Then
          ' Tick count serves as the new entry's ID, which CacheExists looks up.
          workItem.CacheItemID = DateTime.Now.Ticks
          workItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_GetQuestionScreen)
          workItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Enums.DBProcData.usp_GetQuestionScreen)
          workItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Enums.DBProcData.usp_GetQuestionScreen)

          Using conn As New Framework.Connection, adapter As New SqlDataAdapter
            ' Perform the actual data retrieval here...
            Dim sqlcmd As SqlCommand
            Dim dt As New DataTable
            Dim ProcCallID As Int64 = DateTime.Now.Ticks

            ' SQLParameters builds new parameter objects on every read, so the command below gets
            ' its own set, separate from the list stored here; a SqlParameter can belong to only
            ' one command's collection.
            workItem.Parameters = workItem.SQLParameters

            Try
              RENNONOR.ShowDALHourGlass?.Invoke()

              If Not conn.OpenConn(Me._appDbCredentials.Server, Me._appDbCredentials.Database, Me._appDbCredentials.UserName, Me._appDbCredentials.Password) _
                Then Throw New Exception(conn.ConnectionError)

              sqlcmd = New Microsoft.Data.SqlClient.SqlCommand With {
                .Connection = conn.Conn,
                .CommandType = CommandType.StoredProcedure,
                .CommandTimeout = workItem.QueryTimeout,
                .CommandText = workItem.ProcName
              }
              sqlcmd.Parameters.AddRange(workItem.SQLParameters.ToArray)
              adapter.SelectCommand = sqlcmd

              ' Suspends notifications and constraint checks while the adapter fills the table.
              dt.BeginLoadData()
              adapter.Fill(dt)
              dt.EndLoadData()
              ' Keeps only the first MaxRows rows and flags the entry; e.g. MaxRows 500 and 620
              ' rows returned keeps 500. If MaxRows is Nothing, the comparison is Nothing, which
              ' If treats as False, so nothing is cut.
              If dt.Rows.Count > workItem.MaxRows Then
                workItem.IsMaxRows = True
                dt = dt.AsEnumerable.Take(workItem.MaxRows.Value).CopyToDataTable
              End If

              workItem.MasterData = dt
              ' Only reached after a successful fill, so failed queries never enter the cache.
              Me.CacheItemList.Add(workItem)

              workItem.Finalise(CurrentUserID, ProcCallID)
            Catch SQLEx As SqlException
              workItem.Finalise(CurrentUserID, ProcCallID, , , SQLEx)

            Catch ex As Exception
              workItem.Finalise(CurrentUserID, ProcCallID, , ex)

            Finally
              ' Closes the connection whether the query succeeded or not, before Using disposes
              ' it.
              conn?.CloseConn()

            End Try
          End Using

          ' A failed query returns the unfiltered request item, not a filtered copy.
          If Not workItem.Success Then
            Return workItem
          End If
        End If

        ' Raised for cached as well as fresh truncated results, so the host hears about each
        ' truncated read.
        If workItem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(workItem)

        ' Returns a new item with its own table, so callers never hold the cached DataTable
        ' itself.
        Return workItem.ApplyLinq(WinScreenID, QuestionID)

      Finally
        RENNONOR.HideDALHourGlass?.Invoke()

      End Try
    End Function

    ''' <summary>
    ''' QuestionScreenID is sent in and read back as an output value. The procedure's value becomes
    ''' ReturnValue, and a DBNull there is treated as a failure.
    ''' </summary>
    Public Function Save(ByVal IsMenuItem As Boolean, ByVal QuestionScreenID As Integer?, ByVal ScreenName As String, ByVal SortOrder As Integer?, ByVal WinScreenID As Integer?, ByVal Caption As String, ByVal IsEditor As Boolean) As ProcResult
      Dim ParameterList As New List(Of SqlParameter)
      Dim CurrentUserID As String = Nothing

      RENNONOR.LastActivityDateTime = DateTime.Now

      Try
        ParameterList.Add(ParameterHelper.CreateParameter("IsMenuItem", SqlDbType.Bit, ParameterDirection.Input, IsMenuItem))
        ParameterList.Add(ParameterHelper.CreateParameter("QuestionScreenID", SqlDbType.Int, ParameterDirection.InputOutput, QuestionScreenID))
        ParameterList.Add(ParameterHelper.CreateParameter("ScreenName", SqlDbType.VarChar, ParameterDirection.Input, ScreenName))
        ParameterList.Add(ParameterHelper.CreateParameter("SortOrder", SqlDbType.Int, ParameterDirection.Input, SortOrder))
        ParameterList.Add(ParameterHelper.CreateParameter("WinScreenID", SqlDbType.Int, ParameterDirection.Input, WinScreenID))
        ParameterList.Add(ParameterHelper.CreateParameter("Caption", SqlDbType.VarChar, ParameterDirection.Input, Caption))
        ParameterList.Add(ParameterHelper.CreateParameter("IsEditor", SqlDbType.Bit, ParameterDirection.Input, IsEditor))

        Dim returnObj As New Framework.ProcResult With {
          .ProcName = "usp_SaveQuestionScreen",
          .RootName = "QuestionScreen",
          .Parameters = ParameterList,
          .ProcType = Enums.ProcType.Save
        }
        ' The hourglass is shown only after the parameters are built, yet hidden in the outer
        ' Finally on every path.
        RENNONOR.ShowDALHourGlass?.Invoke()

        Using conn As New Framework.Connection
          Dim sqlcmd As SqlCommand
          Dim ProcCallID As Int64 = DateTime.Now.Ticks

          Try
            If Not conn.OpenConn(Me._appDbCredentials.Server, Me._appDbCredentials.Database, Me._appDbCredentials.UserName, Me._appDbCredentials.Password) _
              Then Throw New Exception(conn.ConnectionError)

            ' Perform the Insert/Update...
            sqlcmd = New Microsoft.Data.SqlClient.SqlCommand With {
              .Connection = conn.Conn,
              .CommandType = CommandType.StoredProcedure,
              .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_SaveQuestionScreen),
              .CommandText = returnObj.ProcName
            }
            sqlcmd.Parameters.AddRange(ParameterList.ToArray)
            sqlcmd.ExecuteNonQuery()

            ' The lookup uses the parameter name with an @ prefix.
            If sqlcmd.Parameters("@QuestionScreenID").Value Is DBNull.Value Then Throw New Exception("No value was returned for QuestionScreenID")
            returnObj.ReturnValue = DirectCast(sqlcmd.Parameters("@QuestionScreenID").Value, Integer?)

            If Not RENNONOR.IsWeb Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(Enums.DBProcData.usp_SaveQuestionScreen)

            returnObj.Finalise(CurrentUserID, ProcCallID)

          Catch SQLEx As SqlException
            returnObj.Finalise(CurrentUserID, ProcCallID, , , SQLEx)

          Catch ex As Exception
            returnObj.Finalise(CurrentUserID, ProcCallID, , ex)

          Finally
            ' Runs even when the save failed, so the related caches are always cleared.
            CacheExpiry.ExpireSaveRelatedCache()
            conn?.CloseConn()

          End Try
        End Using

        Return returnObj

      Finally
        RENNONOR.HideDALHourGlass?.Invoke()

      End Try
    End Function

    ''' <summary>
    ''' Returns only the Finalise outcome; unlike Save, no value is read back from the procedure.
    ''' </summary>
    Public Function Delete(ByVal QuestionScreenID As Integer?) As ProcResult
      Dim ParameterList As New List(Of SqlParameter)
      Dim CurrentUserID As String = Nothing

      RENNONOR.LastActivityDateTime = DateTime.Now

      Try
        ParameterList.Add(ParameterHelper.CreateParameter("QuestionScreenID", SqlDbType.Int, ParameterDirection.Input, QuestionScreenID))

        Dim returnObj As New Framework.ProcResult With {
          .ProcName = "usp_DeleteQuestionScreen",
          .RootName = "QuestionScreen",
          .Parameters = ParameterList,
          .ProcType = Enums.ProcType.Delete
        }
        RENNONOR.ShowDALHourGlass?.Invoke()

        Using conn As New Framework.Connection
          Dim ProcCallID As Int64 = DateTime.Now.Ticks

          Try
            If Not conn.OpenConn(Me._appDbCredentials.Server, Me._appDbCredentials.Database, Me._appDbCredentials.UserName, Me._appDbCredentials.Password) _
              Then Throw New Exception(conn.ConnectionError)

            ' Perform the Delete...
            Dim sqlcmd As New Microsoft.Data.SqlClient.SqlCommand With {
              .Connection = conn.Conn,
              .CommandType = CommandType.StoredProcedure,
              .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_DeleteQuestionScreen),
              .CommandText = returnObj.ProcName
            }
            sqlcmd.Parameters.AddRange(ParameterList.ToArray)
            sqlcmd.ExecuteNonQuery()

            If Not RENNONOR.IsWeb Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(Enums.DBProcData.usp_DeleteQuestionScreen)

            returnObj.Finalise(CurrentUserID, ProcCallID)

          Catch SQLEx As SqlException
            returnObj.Finalise(CurrentUserID, ProcCallID, , , SQLEx)

          Catch ex As Exception
            returnObj.Finalise(CurrentUserID, ProcCallID, , ex)

          Finally
            ' Runs even when the delete failed, so the related caches are always cleared.
            CacheExpiry.ExpireDeleteRelatedCache()
            conn?.CloseConn()

          End Try
        End Using

        Return returnObj

      Finally
        RENNONOR.HideDALHourGlass?.Invoke()

      End Try
    End Function
  End Class

  ''' <summary>
  ''' Clears the question screen cache and the tax return caches that use question screen data. Both
  ''' methods currently clear the same eight lists.
  ''' </summary>
  Public Class CacheExpiry
    Public Shared Sub ExpireSaveRelatedCache()
      RENNONOR.DataLayer.QuestionScreen.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_QuestionScreen.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_QuestionScreenCount.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_QuestionSet.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_ValidQuestionSet.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_WinScreenList.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturnTypeCaption_All.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturnTypeCaption_List.CacheItemList.Clear()
    End Sub

    Public Shared Sub ExpireDeleteRelatedCache()
      RENNONOR.DataLayer.QuestionScreen.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_QuestionScreen.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_QuestionScreenCount.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_QuestionSet.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_ValidQuestionSet.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_WinScreenList.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturnTypeCaption_All.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturnTypeCaption_List.CacheItemList.Clear()
    End Sub
  End Class

  ''' <summary>
  ''' Adds the two filter keys that both feed the procedure and filter the cached table.
  ''' </summary>
  Public Class CacheItem : Inherits Framework.CacheItem
    Public Property WinScreenID As Integer?
    Public Property QuestionID As Integer?
    ''' <summary>
    ''' Builds a fresh list with new parameter objects on every read, passing Nothing through for a
    ''' key that was not supplied.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
      Get
        Return New List(Of SqlParameter) From {
          ParameterHelper.CreateParameter("WinScreenID", SqlDbType.Int, ParameterDirection.Input, Me.WinScreenID),
          ParameterHelper.CreateParameter("QuestionID", SqlDbType.Int, ParameterDirection.Input, Me.QuestionID)
        }
      End Get
    End Property
    ''' <summary>
    ''' A copy of SQLParameters, so it always holds two entries and ApplyLinq always takes its
    ''' filtering branch.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
      Get
        Dim ppList As New List(Of SqlParameter)
        ppList.AddRange(Me.SQLParameters)
        Return ppList
      End Get
    End Property

    Sub New()
      MyBase.New()
    End Sub

    Public Sub New(ByVal WinScreenID As Integer?, ByVal QuestionID As Integer?)
      MyBase.New()
      Me.WinScreenID = WinScreenID
      Me.QuestionID = QuestionID
    End Sub

    ''' <summary>
    ''' Copies the cache metadata into a new item that carries the requested keys rather than the
    ''' cached ones. Its table holds only the matching rows; e.g. a cached (Nothing, 5) table with
    ''' rows for screens 1, 2 and 3, asked for (2, 5), keeps the rows whose WINSCREENID is 2 and
    ''' QUESTIONID is 5.
    ''' </summary>
    Public Function ApplyLinq(ByVal WinScreenID As Integer?, ByVal QuestionID As Integer?) As CacheItem
      Dim returnObj As New CacheItem(Me.WinScreenID, Me.QuestionID)
      returnObj.WinScreenID = WinScreenID
      returnObj.QuestionID = QuestionID
      returnObj.CacheItemID = CacheItemID
      returnObj.CacheExpiryMins = CacheExpiryMins
      returnObj.ExpiryDateTime = ExpiryDateTime
      returnObj.ProcName = ProcName
      returnObj.RootName = RootName
      returnObj.RootDisplayName = RootDisplayName
      returnObj.IsMaxRows = IsMaxRows

      If Not Me.LinqParameters Is Nothing AndAlso Me.LinqParameters.Count > 0 Then
        Dim UpdatedData As IEnumerable(Of DataRow)
        Try
          ' A key of Nothing lets every row through. When a key is given, a row whose column is
          ' DBNull compares as Nothing, which the Where treats as False, so that row is left out.
          UpdatedData = _
                          From row In Me.MasterData
                          Where
                            ( _
                              (returnObj.WinScreenID Is Nothing OrElse (Not returnObj.WinScreenID Is Nothing AndAlso row.Field(Of Integer?)(Fields.WINSCREENID) = returnObj.WinScreenID)) _
                              AndAlso
                              (returnObj.QuestionID Is Nothing OrElse (Not returnObj.QuestionID Is Nothing AndAlso row.Field(Of Integer?)(Fields.QUESTIONID) = returnObj.QuestionID)) _
                            )
                          Select row
        Catch ex As Exception
          Throw New Exception("Linq filtering exception for QuestionScreen", ex)
        End Try

        ' CopyToDataTable throws on an empty sequence, so no matches yields a Clone: the same
        ' columns with no rows.
        If Not UpdatedData Is Nothing AndAlso UpdatedData.Count > 0 Then
          returnObj.MasterData = UpdatedData.CopyToDataTable
        Else
          returnObj.MasterData = Me.MasterData.Clone
        End If

      Else
        returnObj.MasterData = Me.MasterData.Copy

      End If

      Return returnObj
    End Function
  End Class

  ''' <summary>
  ''' Column names in the procedure's result table; ApplyLinq reads WINSCREENID and QUESTIONID from
  ''' them.
  ''' </summary>
  Public Module Fields
    Public ISMENUITEM As String = "ISMENUITEM"
    Public QUESTIONSCREENID As String = "QUESTIONSCREENID"
    Public SCREENNAME As String = "SCREENNAME"
    Public SORTORDER As String = "SORTORDER"
    Public WINSCREENID As String = "WINSCREENID"
    Public QUESTIONID As String = "QUESTIONID"
    Public CAPTION As String = "CAPTION"
    Public ISEDITOR As String = "ISEDITOR"
  End Module
End Namespace
