Imports TELRAREL.Common.Contracts
Imports TELRAREL.Common.Models
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports System.Collections.Concurrent

Namespace DAL.Silos.Office_List

  ''' <summary>
  ''' Serves the office list from CacheItemList until an entry expires, then refetches.
  ''' </summary>
  Public Class [API]

    Private ReadOnly _appDbCredentials As AppDBCredentials
    Friend Property [CacheItemList] As New BlockingCollection(Of [CacheItem])
    Friend Property [CacheName] As String = "Office_List"
    ''' <summary>
    ''' True only when exactly one entry has this ID. IDs are DateTime.Now.Ticks, so two entries
    ''' created in the same tick make this False.
    ''' </summary>
    Default Public ReadOnly Property [CacheExists](id As Long) As Boolean
      Get
        Return CacheItemList.
          Where(Function(item)
                  Return item.CacheItemID = id
                End Function).Count = 1
      End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Get the Office_List cache - If the cached data has elapsed its CacheExpiry, then the resultant filtered series will be refreshed automatically.
    ''' </summary>
    Public Function [Get](Optional IsCCHTaxReturnImport As Boolean = False) As CacheItem

      ' A new item has no MasterData, and that is what triggers the database fetch below if no
      ' cached entry is picked.
      Dim thisItem As New CacheItem(IsCCHTaxReturnImport)

      thisItem.ProcName = "usp_GetOffice_List"
      thisItem.RootName = "Office_List"
      thisItem.RootDisplayName = "Office_List"

      Dim ErrorString As String = Nothing
      RENNONOR.LastActivityDateTime = DateTime.Now

      Try

        ' Clear out stale cache data
        ' Expired entries are removed first, so the search below only sees entries still in date.
        For n = 1 To CacheItemList.Count
          Dim taken As CacheItem = Nothing
          If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
        Next

        'Get Latest non-expired Cache Item
        ' MaxRows query may or may not IsCCHTaxReturnImport - Therefore not concerned with this filter initially, 
        ' we aim to pick up any item regardless of whether or not the values are true or false in IsCCHTaxReturnImport
        For Each candidateItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
          ' Entries are visited newest expiry first, so the most recent match wins. A truncated
          ' entry holds only the first MaxRows rows of one flag's result, so it can only serve
          ' that same flag.
          If candidateItem.IsMaxRows Then
            ' We're looking for a maxrows query that matches the IsCCHTaxReturnImport filter - Otherwise keep looking.
            If GeneralHelpers.ExactMatch(candidateItem.IsCCHTaxReturnImport, IsCCHTaxReturnImport) Then
              thisItem = candidateItem
              Exit For
            Else
              Continue For ' We need an exact match on the IsCCHTaxReturnImport Flag - Therefore we can keep looking for correct cache item
            End If
          Else
            ' This item grabbed the full cache - Return it.
            If candidateItem.IsCCHTaxReturnImport = False OrElse
              (candidateItem.IsCCHTaxReturnImport AndAlso
              candidateItem.IsCCHTaxReturnImport = IsCCHTaxReturnImport) Then
              ' An entry fetched with the flag False is reused for either request, because
              ' ApplyLinq filters the rows in memory. An entry fetched with True only serves True
              ' requests.
              thisItem = candidateItem
              Exit For
            End If
          End If
        Next

        ' Has the master data been set? If not, get the data.
        If thisItem.MasterData Is Nothing Then
          ' First, we're going to assign the global caching parameters as shown on the Cache tab of the SiloConfig Project.
          ' We grab these in advance of any Try/Catch, because we need to ensure that we DO NOT default the values if the retrievals fail. - If those tasks fail, we need to see the relevant error.
          thisItem.CacheItemID = DateTime.Now.Ticks ' Use the CacheItemID to track this specific item for Stale Cache Testing
          ' These calls sit outside the inner Try, so a failure propagates out of Get instead of
          ' being recorded by Finalise.
          thisItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetOffice_List)
          thisItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetOffice_List)
          thisItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetOffice_List)

          Dim thisCxn As New Connection
          Dim thisSqlCommand As SqlCommand
          Dim thisSqlDataAdapter As New SqlDataAdapter
          Dim thisDataTable As New DataTable
          Dim localStartTicks As Long = DateTime.Now.Ticks

          thisItem.Parameters = thisItem.SQLParameters
          Try
            RENNONOR.ShowDALHourGlass?.Invoke()

            If Not thisCxn.OpenConn([_appDbCredentials].[Server],
                                    [_appDbCredentials].[Database],
                                     _appDbCredentials.UserName,
                                     _appDbCredentials.Password) Then Throw New Exception(thisCxn.ConnectionError)

            ' Global Queries
            thisSqlCommand = New SqlCommand With
                            {.Connection = thisCxn.Conn,
                             .CommandType = CommandType.StoredProcedure,
                             .CommandTimeout = thisItem.QueryTimeout,
                             .CommandText = thisItem.ProcName
                            }
            thisSqlCommand.Parameters.AddRange(thisItem.SQLParameters.ToArray)
            thisSqlDataAdapter.SelectCommand = thisSqlCommand

            ' Notifications, index upkeep and constraints are suspended during Fill. EndLoadData
            ' re-applies constraints and can throw, which the general Catch records.
            thisDataTable.BeginLoadData()

            thisSqlDataAdapter.Fill(thisDataTable)

            thisDataTable.EndLoadData()

            Dim count = thisDataTable.Rows.Count
            ' With MaxRows 500 and 1,200 rows fetched, the first 500 are kept and IsMaxRows is
            ' set. At exactly 500 rows nothing is cut. With MaxRows 0, Take yields nothing and
            ' CopyToDataTable throws on the empty sequence.
            If count > thisItem.MaxRows Then
              thisItem.IsMaxRows = True
              thisDataTable = thisDataTable.AsEnumerable.Take(thisItem.MaxRows).CopyToDataTable ' Perform the MaxRows transformation
            End If

            thisItem.MasterData = thisDataTable
            ' Only a completed fill is cached, so after a failure the next call fetches again.
            CacheItemList.Add(thisItem)

            thisItem.Finalise(ErrorString, localStartTicks)

          Catch theException As SqlException
            ' SqlException must be caught before Exception, which would otherwise catch it. It is
            ' passed in a different argument position.
            thisItem.Finalise(ErrorString, localStartTicks, Nothing, Nothing, theException)
          Catch theException As Exception
            thisItem.Finalise(ErrorString, localStartTicks, Nothing, theException)
          Finally
            thisCxn?.CloseConn()
            thisCxn.Dispose()
            thisSqlDataAdapter.Dispose()
          End Try

          ' A failed item is returned without ApplyLinq, so the caller gets the failure state
          ' rather than a result set.
          If Not thisItem.Success Then
            Return thisItem
          End If

        End If

        ' Use the CacheItem's Linq Parameters to Create the result set
        If thisItem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(thisItem)
        ' ApplyLinq returns a new item with its own table, so the cached entry is never handed out
        ' or changed.
        Return thisItem.ApplyLinq(IsCCHTaxReturnImport)

      Finally
        ' This also runs on the cache-hit path, where ShowDALHourGlass was never called.
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try

    End Function

  End Class

  Public Class CacheExpiry

  End Class

  ''' <summary>
  ''' Cache entry for the office list, tagged with the flag value it was fetched with.
  ''' </summary>
  Public Class [CacheItem] : Inherits TELRAREL.Common.DAL.Framework.CacheItem

    Public Property IsCCHTaxReturnImport As Boolean

    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
      Get
        Return New List(Of SqlParameter) From {
          ParameterHelper.CreateParameter("IsCCHTaxReturnImport", SqlDbType.Bit, ParameterDirection.Input, Me.IsCCHTaxReturnImport)
        }
      End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
      Get
        Dim outList As New List(Of SqlParameter)
        outList.AddRange(Me.SQLParameters)
        Return outList
      End Get
    End Property

    Public Sub New()
      MyBase.New()
    End Sub

    Public Sub New(IsCCHTaxReturnImport As Boolean)
      MyBase.New()
      Me.IsCCHTaxReturnImport = IsCCHTaxReturnImport
    End Sub

    Public Function ApplyLinq(IsCCHTaxReturnImport As Boolean) As CacheItem

      ' The flag is overwritten on the next line, so the result carries the requested flag, not
      ' the fetched one.
      Dim thisCacheItem As New CacheItem(Me.IsCCHTaxReturnImport)

      thisCacheItem.IsCCHTaxReturnImport = IsCCHTaxReturnImport
      thisCacheItem.CacheItemID = Me.CacheItemID
      thisCacheItem.CacheExpiryMins = Me.CacheExpiryMins
      thisCacheItem.ExpiryDateTime = Me.ExpiryDateTime
      thisCacheItem.ProcName = Me.ProcName
      thisCacheItem.RootName = Me.RootName
      thisCacheItem.RootDisplayName = Me.RootDisplayName
      thisCacheItem.IsMaxRows = Me.IsMaxRows

      ' SQLParameters always has one entry, so the filtering branch is the one taken. Copy is used
      ' only for an empty parameter list.
      If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
        Dim sourceTable As IEnumerable(Of DataRow)
        Try
          ' With the flag False every row passes. With True, only rows whose ISCCHTAXRETURNIMPORT
          ' is True pass.
          sourceTable = From row In Me.MasterData
                        Where (thisCacheItem.IsCCHTaxReturnImport = False OrElse (thisCacheItem.IsCCHTaxReturnImport AndAlso row.Field(Of Boolean)(Fields.ISCCHTAXRETURNIMPORT)))
                        Select row
          sourceTable = sourceTable.ToList()

        Catch ex As Exception
          Throw New Exception("Linq filtering exception for Office_List", ex) ' Create a more user-friendly exception
        End Try
        ' CopyToDataTable throws on an empty sequence, so no matching rows gives a Clone instead:
        ' same columns, no rows.
        If sourceTable IsNot Nothing AndAlso sourceTable.Count > 0 Then
          thisCacheItem.MasterData = sourceTable.CopyToDataTable
        Else
          thisCacheItem.MasterData = Me.MasterData.Clone
        End If
      Else
        thisCacheItem.MasterData = Me.MasterData.Copy
      End If
      Return thisCacheItem
    End Function

  End Class

  Public Module [Fields]
    Public [CCHOFFICENAME] As String = "CCHOFFICENAME"
    Public [OFFICEID] As String = "OFFICEID"
    Public [OFFICENAME] As String = "OFFICENAME"
    Public [SERVICELINENAME] As String = "SERVICELINENAME"
    Public [WORKFLOWTYPENAME] As String = "WORKFLOWTYPENAME"
    Public [CURRENCYCODE] As String = "CURRENCYCODE"
    Public [EMAILREMOTESERVERUSERNAME] As String = "EMAILREMOTESERVERUSERNAME"
    ''' <summary>
    ''' Read by the filter in ApplyLinq.
    ''' </summary>
    Public [ISCCHTAXRETURNIMPORT] As String = "ISCCHTAXRETURNIMPORT"
  End Module
End Namespace
