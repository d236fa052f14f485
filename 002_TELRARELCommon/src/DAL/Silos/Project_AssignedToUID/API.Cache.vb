' Saves the link between a project and its assigned user through a stored procedure and reports
' the outcome as a ProcResult. Save opens its own connection from the credentials given to the
' constructor, runs the procedure, and reads the project ID back from an input-output parameter.
' Whatever the result, it then clears the caches of related silos through CacheExpiry and closes
' the connection. The class also keeps a cache list and a lookup by cache item ID, though Save
' itself neither reads nor fills that list.
Namespace DAL.Silos.Project_AssignedToUID

Public Class API


#Region "Properties"
  Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

#End Region


#Region "Cache"
  Friend Property CacheItemList() As Concurrent.BlockingCollection(Of Framework.CacheItem) = New Concurrent.BlockingCollection(Of Framework.CacheItem)
  Friend Property CacheName() As String = "Project_AssignedToUID"


  ''' <summary>Returns whether or not a data item exists within the Cache</summary>
  ''' <remarks></remarks>
  Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
    Get
      Dim itms = From item In CacheItemList
                 Where item.CacheItemID = id

      ' True only when exactly one cached item has this ID; no match and duplicate IDs both give
      ' False.
      Return (itms.Count = 1)
    End Get
  End Property
#End Region

#Region "Constructor"
  Public Sub New(ByVal appDbCredentials As Framework.AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub
#End Region

#Region "Public Functions"

  Public Function Save(ByVal AssignedToUID As System.Int32?, ByVal ProjectID As System.Int32?) As Framework.ProcResult
    '-------------------------------------------------------------------------------
    'Saves Project_AssignedToUID
    '
    '-------------------------------------------------------------------------------
    Dim params As New List(Of Microsoft.Data.SqlClient.SqlParameter)
    Dim pxm As Framework.ProcResult
    Dim result As Framework.ProcResult
    Dim cm As Microsoft.Data.SqlClient.SqlCommand

    'Record last activity time so we don't try to refresh the user in the background while performing DAL functionality
    TELRAREL.Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now

    Try
      params.Add(DAL.Helpers.ParameterHelper.CreateParameter("AssignedToUID", SqlDbType.Int, ParameterDirection.Input, AssignedToUID))
      ' ProjectID is sent as InputOutput so the procedure can hand back the project ID it saved,
      ' which becomes the result's ReturnValue.
      params.Add(DAL.Helpers.ParameterHelper.CreateParameter("ProjectID", SqlDbType.Int, ParameterDirection.InputOutput, ProjectID))

      'Create a proc result object to track this request
      pxm = New Framework.ProcResult With {
        .ProcName = "usp_SaveProject_AssignedToUID",
        .RootName = "Project_AssignedToUID",
        .Parameters = params,
        .ProcType = DAL.Constants.Enums.ProcType.SAVE
      }

      'Display wait cursor
      TELRAREL.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

      Dim conn As New Framework.Connection
      Dim dtStarted As Long = DateTime.Now.Ticks
      Try

        ' A failed open throws here so the general Catch below records the connection error on the
        ' result instead of letting it escape.
        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
          Throw New Exception(conn.ConnectionError)
        End If


        cm = New Microsoft.Data.SqlClient.SqlCommand With {
          .Connection = conn.Conn,
          .CommandType = CommandType.StoredProcedure,
          .CommandTimeout = TELRAREL.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveProject_AssignedToUID),
        .CommandText = pxm.ProcName
        }
        cm.Parameters.AddRange(params.ToArray())

        cm.ExecuteNonQuery()

        ' A null output is turned into an exception so it is reported as a failure rather than
        ' returned as a value.
        If cm.Parameters("@ProjectID").Value Is DBNull.Value Then Throw New Exception("No value was returned for ProjectID")

        pxm.ReturnValue = cm.Parameters("@ProjectID").Value

        pxm.Finalise(Nothing, dtStarted)

      Catch ex As Microsoft.Data.SqlClient.SqlException
        ' SQL errors and other errors are recorded on the result, not rethrown, so callers must
        ' check the returned ProcResult for success.
        pxm.Finalise(Nothing, dtStarted, nSQLEx:=ex)

      Catch ex As Exception
        pxm.Finalise(Nothing, dtStarted, nEx:=ex)

      Finally
        'Expire any related cache
        CacheExpiry.ExpireSaveRelatedCache()

        'Close connection
        If conn IsNot Nothing Then
          conn.CloseConn()
        End If
        conn.Dispose()

      End Try

      ' If parameter setup throws before the inner Try, the outer Finally still hides the
      ' hourglass and the exception reaches the caller.
      result = pxm

    Finally
      'Hide wait cursor
      TELRAREL.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()

    End Try

    Return result
  End Function


#End Region


End Class
End Namespace
