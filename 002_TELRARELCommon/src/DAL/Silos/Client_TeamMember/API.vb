' Runs the usp_ProcessClient_TeamMember stored procedure as a write operation and wraps its
' outcome in a Framework.ProcResult. Execute builds six input parameters and opens a fresh
' connection from the credentials given at construction. Proc_InfoMessage gathers the server's
' info messages into _infoMessage, and related caches are then expired. Errors are not thrown to
' the caller but recorded through ProcResult.Finalise, so callers must inspect the returned
' result. The DAL hourglass callbacks bracket the whole call.
Imports System.Collections.Concurrent
Imports Microsoft.Data
Imports TELRAREL.Common.Helpers.Extensions

Namespace DAL.Silos.Client_TeamMember

  Public Class API

    ''' <summary>
    ''' Recreated at the start of each Execute; Proc_InfoMessage appends to whichever builder is
    ''' current, and that builder is handed to result.Information when the call finishes.
    ''' </summary>
    Private _infoMessage As Text.StringBuilder
    Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

#Region "Cache"

    Friend Property CacheItemList As New BlockingCollection(Of Framework.CacheItem)

    Friend Property CacheName As String = "Client_TeamMember"

    Default Public ReadOnly Property [CacheExists](ByVal id As Long) As Boolean
      Get
        ' True only when exactly one cached item has this id, so both no match and duplicate ids
        ' give False.
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
      End Get
    End Property

#End Region

#Region "New"

    Public Sub New(ByVal appDbCredentials As Framework.AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

#End Region

#Region "Execute()"

    ''' <summary>
    ''' IsSelected is never null and defaults to False, unlike the nullable ID arguments.
    ''' </summary>
    Public Function Execute(
      Optional ByVal ClientID As Integer? = Nothing,
      Optional ByVal NewAdminUID As Integer? = Nothing,
      Optional ByVal NewSalesPersonUID As Integer? = Nothing,
      Optional ByVal NewTaxContactUID As Integer? = Nothing,
      Optional ByVal TeamMemberUID As Integer? = Nothing,
      Optional ByVal IsSelected As Boolean = False
      ) As Framework.ProcResult

      Dim params As New List(Of SqlClient.SqlParameter)
      Dim _errorNo As String = Nothing
      Helpers.RENNONOR.LastActivityDateTime = Date.Now

      Try

        ' Params...
        params.Add(Common.DAL.Helpers.ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))
        params.Add(Common.DAL.Helpers.ParameterHelper.CreateParameter("NewAdminUID", SqlDbType.Int, ParameterDirection.Input, NewAdminUID))
        params.Add(Common.DAL.Helpers.ParameterHelper.CreateParameter("NewSalesPersonUID", SqlDbType.Int, ParameterDirection.Input, NewSalesPersonUID))
        params.Add(Common.DAL.Helpers.ParameterHelper.CreateParameter("NewTaxContactUID", SqlDbType.Int, ParameterDirection.Input, NewTaxContactUID))
        params.Add(Common.DAL.Helpers.ParameterHelper.CreateParameter("TeamMemberUID", SqlDbType.Int, ParameterDirection.Input, TeamMemberUID))
        params.Add(Common.DAL.Helpers.ParameterHelper.CreateParameter("IsSelected", SqlDbType.Bit, ParameterDirection.Input, IsSelected))

        ' Exe...
        Dim result = New Framework.ProcResult With {.ProcName = "usp_ProcessClient_TeamMember", .RootName = "Client_TeamMember", .Parameters = params, .ProcType = Constants.Enums.ProcType.PROCESS}
        Helpers.RENNONOR.ShowDALHourGlass?.Invoke()
        Dim con As New Framework.Connection
        Dim cmd As New SqlClient.SqlCommand
        Dim startTicks As Long = Date.Now.Ticks
        _infoMessage = New Text.StringBuilder
        Try
          ' OpenConn reports failure by returning False, and throwing here routes the connection
          ' error text into the general Exception handler below, so it is finalised like any other
          ' failure.
          If Not con.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
            Throw New Exception(con.ConnectionError)
          End If
          cmd.Connection = con.Conn
          cmd.CommandType = CommandType.StoredProcedure
          cmd.CommandTimeout = Helpers.RENNONOR.DataLayer.GetQueryTimeout(id:=Constants.Enums.DBProcData.usp_ProcessClient_TeamMember)
          cmd.CommandText = result.ProcName
          cmd.Parameters.AddRange(params.ToArray)
          ' Attached before execution so that PRINT and low-severity messages raised by the
          ' procedure are collected.
          AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
          cmd.ExecuteNonQuery()

          ' Expire cache...
          If Not Helpers.RENNONOR.IsWeb Then
            Helpers.RENNONOR.DataLayer.DBWebCacheExpiry.Save(id:=Constants.Enums.DBProcData.usp_ProcessClient_TeamMember)
          End If

          ' Reached only if the procedure completed without throwing.
          result.Finalise(_errorNo, startTicks)

        Catch ex1 As SqlClient.SqlException
          result.Finalise(_errorNo, startTicks, sqlEx:=ex1)

        Catch ex2 As Exception
          result.Finalise(_errorNo, startTicks, ex:=ex2)

        Finally
          result.Information = _infoMessage
          ' If OpenConn failed, cmd.Connection was never assigned, so this guard avoids
          ' dereferencing Nothing when detaching the handler.
          If cmd.Connection IsNot Nothing Then
            RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
          End If
          ' Runs on success and failure alike, after the handler is detached and before the
          ' connection closes.
          CacheExpiry.ExpireProcessRelatedCache()
          con.CloseConn()
          con.Dispose()
        End Try

        ' Return...
        Return result

      Finally
        Helpers.RENNONOR.HideDALHourGlass?.Invoke()
      End Try

    End Function

#Region "Proc_InfoMessage()"

    Private Sub Proc_InfoMessage(sender As Object, e As SqlClient.SqlInfoMessageEventArgs)
      _infoMessage.AppendLine(e.Message)
    End Sub

#End Region

#End Region


  End Class

End Namespace
