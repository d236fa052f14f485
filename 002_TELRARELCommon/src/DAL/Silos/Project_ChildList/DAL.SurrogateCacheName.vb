' Serves a project's child list from an in-memory cache, calling the stored procedure only when no
' cached entry matches the parent project. API.Get first drops expired entries from the shared
' CacheItemList, then looks for a match by ParentProjectID. On a miss it fills a DataTable through
' a new connection, trims it to the configured row limit and adds the CacheItem to the list.
' CacheItem supplies the single SQL parameter from its ParentProjectID, and Fields holds the
' result's column names.
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.Constants

Namespace DAL.Silos.Project_ChildList
  
  Public Class API

    Private ReadOnly _appDbCredentials As TELRAREL.Common.DAL.Framework.AppDBCredentials

    Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "Project_ChildList"

    ''' <summary>
    ''' True only when exactly one cached entry carries this ID, so both zero and duplicate IDs give
    ''' False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
      Get
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
      End Get
    End Property

    Public Sub New(appDbCredentials As TELRAREL.Common.DAL.Framework.AppDBCredentials)

      _appDbCredentials = appDbCredentials

    End Sub
            
    ''' <summary>
    ''' When both arguments are given, projectID wins and overwrites ParentProjectID before the
    ''' lookup.
    ''' </summary>
    Public Overloads Function [Get](Optional ByVal ParentProjectID? As Integer = Nothing, Optional ByVal projectID As Integer? = Nothing) As CacheItem
      ' Project.Details passes the parent project as projectID.
      If projectID.HasValue Then ParentProjectID = projectID

      Dim cacheItem As New CacheItem(ParentProjectID)
      cacheItem.ProcName = "usp_GetProject_ChildList"
      cacheItem.RootName = "Project_ChildList"
      cacheItem.RootDisplayName = "Project_ChildList"

      Dim userMessage As String = Nothing

      ' //** Set latest activity date time
      TELRAREL.Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now

      Try

        ' //** Expire old entries
        For n = 1 To CacheItemList.Count
          ' //** Each entry is taken once; only those not yet expired are put back.
          Dim taken As CacheItem = Nothing
          ' BlockingCollection uses a FIFO queue by default, so taking Count items and re-adding
          ' the live ones visits each entry once. For example, with three entries where one has
          ' expired, two are put back.
          If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
        Next

        ' //** Search cache for a match
        For Each ExistingCacheItem As CacheItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)

          ' Entries are scanned latest expiry first and matched on ParentProjectID through
          ' ExactMatch. The first match replaces the fresh item built above, so a hit returns the
          ' shared cached instance.
          If ExistingCacheItem.IsMaxRows = True Then
            ' //** In the case of fetching max rows data, we need to ensure that the parameters match too
            If Not TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(ExistingCacheItem.ParentProjectID, ParentProjectID) Then
              Continue For
            End If
          Else
            ' //** All other cases, just match the parameters
            If Not TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(ExistingCacheItem.ParentProjectID, ParentProjectID) Then
              Continue For
            End If
          End If

          cacheItem = ExistingCacheItem
          Exit For

        Next

        ' Items reach the list only after MasterData is set, so only an unmatched request gets
        ' this far and queries the database.
        If cacheItem.MasterData Is Nothing Then

          ' //** Not yet loaded, so fetch the data...

          cacheItem.CacheItemID = DateTime.Now.Ticks
          cacheItem.QueryTimeout = TELRAREL.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetProject_ChildList)
          cacheItem.CacheExpiryMins = TELRAREL.Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetProject_ChildList)
          cacheItem.MaxRows = TELRAREL.Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetProject_ChildList)

          Dim conn As New TELRAREL.Common.DAL.Framework.Connection

          Dim cmd As SqlCommand

          Dim adp As New SqlDataAdapter
          Dim dt As New DataTable

          ' //** Keep track of starting tick for timer
          Dim tickStart = DateTime.Now.Ticks

          ' SQLParameters builds new SqlParameter objects on each read. The stored list and the
          ' one attached to the command are therefore separate, and a SqlParameter cannot belong
          ' to two collections.
          cacheItem.Parameters = cacheItem.SQLParameters

          Try

            TELRAREL.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

            ' A failed open is rethrown so the general catch records ConnectionError through
            ' Finalise.
            If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
              Throw New Exception(conn.ConnectionError)
            End If

            cmd = New SqlCommand With {
              .Connection = conn.Conn,
              .CommandType = CommandType.StoredProcedure,
              .CommandTimeout = cacheItem.QueryTimeout,
              .CommandText = cacheItem.ProcName
            }

            cmd.Parameters.AddRange(cacheItem.SQLParameters.ToArray)

            adp.SelectCommand = cmd

            ' BeginLoadData suspends notifications and constraint checks while Fill loads the
            ' rows.
            dt.BeginLoadData()
            adp.Fill(dt)
            dt.EndLoadData()

            ' //** Cope with max rows in cache data
            If dt.Rows.Count > cacheItem.MaxRows Then
              cacheItem.IsMaxRows = True
              dt = dt.AsEnumerable.Take(cacheItem.MaxRows).CopyToDataTable
            End If

            ' //** Add data to cache item
            cacheItem.MasterData = dt

            ' //** ... and then to cache itself
            CacheItemList.Add(cacheItem)

            cacheItem.Finalise(userMessage,
                              tickStart)


          Catch sqlEx As SqlException

            cacheItem.Finalise(userMessage,
                              tickStart,
                              sqlException:=sqlEx)

          Catch ex As Exception

            cacheItem.Finalise(userMessage,
                              tickStart,
                              netException:=ex)


          Finally
            If conn IsNot Nothing Then
              conn.CloseConn()
            End If
            conn.Dispose()
            adp.Dispose()
          End Try

          ' On failure the item is returned without being cached and without the max-rows
          ' notification.
          If Not cacheItem.Success Then
            Return cacheItem
          End If

        End If

        ' This fires on cache hits too, so every call that returns a truncated entry raises it
        ' again.
        If cacheItem.IsMaxRows Then
          ' //** Send notification to the user, if desired
          TELRAREL.Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(cacheItem)
        End If

        Return cacheItem

      Finally

        ' Runs on every exit, including the early return and cache hits where the hourglass was
        ' never shown.
        TELRAREL.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()

      End Try

    End Function

  End Class
        
#Region "CacheExpiries"

  Public Class CacheExpiry

  End Class

#End Region

#Region "CacheItem"

	Public Class CacheItem

  Inherits TELRAREL.Common.DAL.Framework.CacheItem

    Public Property ParentProjectID As Nullable(Of Integer)

		''' <summary>
		''' Each read builds a new one-item list from the current ParentProjectID.
		''' </summary>
		Public ReadOnly Property SQLParameters As List(Of SqlParameter)
			Get

        Dim parameters As New List(Of SqlParameter) From {
          TELRAREL.Common.DAL.Helpers.ParameterHelper.CreateParameter("ParentProjectID", SqlDbType.Int, ParameterDirection.Input, Me.ParentProjectID)
        }

        Return parameters

			End Get
    End Property


    ''' <summary>
    ''' Returns a separate copy holding the same parameters as SQLParameters.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
      Get

        Dim parameters As New List(Of SqlParameter)
        parameters.AddRange(SQLParameters)

        Return parameters

      End Get
    End Property

    Public Sub New()
      MyBase.New
    End Sub

    Public Sub New(ByVal ParentProjectID? As Integer)

      Me.ParentProjectID = ParentProjectID

    End Sub

  End Class

#End Region

End Namespace


Namespace DAL.Silos.Project_ChildList
	''' <summary>
	''' Column names of the child-list result set, for reading MasterData rows by name.
	''' </summary>
	Public Module Fields

    Public ASSIGNEDTOUSERDISPLAYNAME As String = "ASSIGNEDTOUSERDISPLAYNAME"
		Public ASSIGNEDTOWORKFLOWSTATUSNAME As String = "ASSIGNEDTOWORKFLOWSTATUSNAME"
    Public PARENTPROJECTID As String = "PARENTPROJECTID"
    Public PROJECTID As String = "PROJECTID"
		Public PROJECTNAME As String = "PROJECTNAME"
		Public PROJECTSTATUSNAME As String = "PROJECTSTATUSNAME"
    Public PROJECTTYPECODE As String = "PROJECTTYPECODE"
    Public TAXYEARTEXT As String = "TAXYEARTEXT"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"

  End Module
End Namespace
