' Runs the stored procedure usp_ProcessDBUser_TeamMember as a non-query and returns a ProcResult
' that holds timing, any caught error and the server's info messages. Execute builds six input
' parameters and opens a connection with the credentials given to the constructor. It then runs
' the procedure, and in every case afterwards expires related caches and closes the connection.
' Proc_InfoMessage feeds server messages into a builder that each call replaces, so calls that
' overlap on one instance share it.
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Constants.Enums
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.DBUser_TeamMember

    public partial Class API

        private ReadOnly _appDbCredentials As AppDBCredentials
        
        ''' <summary>
        ''' Collects the server info messages of the current Execute call and is handed to the
        ''' result in the inner Finally.
        ''' </summary>
        Private _infoMessage As Text.StringBuilder
        
        Friend Property CacheItemList As Concurrent.BlockingCollection(Of CacheItem) = New Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "DBUser_TeamMember"

        Default Public ReadOnly Property CacheExists(id As Int64) As Boolean
            Get
                ' True only when exactly one cached item has this id, so both a missing id and a
                ' duplicated id give False.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property
        
        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' IsSelected is a plain Boolean, so its Nothing default becomes False and the procedure
        ''' gets 0 when the caller leaves it out.
        ''' </summary>
        Public Function Execute(Optional ByVal DBUserID As Integer? = Nothing, Optional ByVal IsSelected As Boolean = Nothing, Optional ByVal NewAlternativeLeaveApproverUID As Integer? = Nothing, Optional ByVal NewCoachUID As Integer? = Nothing, Optional ByVal NewLeaveApproverUID As Integer? = Nothing, Optional ByVal TeamMemberUID As Integer? = Nothing) As ProcResult

            Dim result As ProcResult
            Dim arrParams As New List(Of SqlParameter)()

            Dim exitFunction As String = Nothing

            RENNONOR.LastActivityDateTime = DateTime.Now

            Try

                arrParams.Add(ParameterHelper.CreateParameter("DBUserID", SqlDbType.Int, ParameterDirection.Input, DBUserID))
                arrParams.Add(ParameterHelper.CreateParameter("IsSelected", SqlDbType.Bit, ParameterDirection.Input, IsSelected))
                arrParams.Add(ParameterHelper.CreateParameter("NewAlternativeLeaveApproverUID", SqlDbType.Int, ParameterDirection.Input, NewAlternativeLeaveApproverUID))
                arrParams.Add(ParameterHelper.CreateParameter("NewCoachUID", SqlDbType.Int, ParameterDirection.Input, NewCoachUID))
                arrParams.Add(ParameterHelper.CreateParameter("NewLeaveApproverUID", SqlDbType.Int, ParameterDirection.Input, NewLeaveApproverUID))
                arrParams.Add(ParameterHelper.CreateParameter("TeamMemberUID", SqlDbType.Int, ParameterDirection.Input, TeamMemberUID))

                result = New ProcResult With {.ProcName = "usp_ProcessDBUser_TeamMember", .RootName = "DBUser_TeamMember", .Parameters = arrParams, .ProcType = ProcType.PROCESS}

                ' Execute the Process (Save)
                RENNONOR.ShowDALHourGlass?.Invoke()

                Dim conn As New Framework.Connection
                Dim cmd As New SqlCommand
                ' The start time in ticks goes to Finalise, which can work out the call's duration
                ' from it.
                Dim startTicksCount As Long = DateTime.Now.Ticks
                _infoMessage = New Text.StringBuilder

                Try

                    ' A failed open is turned into an exception, which the general Catch below
                    ' records in the result, so the caller gets no exception.
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

                    cmd.Connection = conn.Conn
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessDBUser_TeamMember)
                    cmd.CommandText = result.ProcName
                    cmd.Parameters.AddRange(arrParams.ToArray)

                    ' The handler is attached before execution so that messages raised while the
                    ' procedure runs are captured.
                    AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    cmd.ExecuteNonQuery()

                    ' This runs only after ExecuteNonQuery succeeds and only outside the web host.
                    If Not RENNONOR.IsWeb Then Call RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_ProcessDBUser_TeamMember)

                    result.Finalise(exitFunction, startTicksCount)

                Catch ex As SqlException
                    ' A SqlException goes into a different Finalise argument position than other
                    ' exceptions.
                    result.Finalise(exitFunction, startTicksCount, , , ex)
                Catch ex As Exception
                    result.Finalise(exitFunction, startTicksCount, , ex)
                Finally
                    result.Information = _infoMessage
                    ' cmd.Connection is still Nothing when the open failed, because the assignment
                    ' above never ran.
                    If Not cmd.Connection Is Nothing Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                    ' Expire the Related Caches...
                    Call CacheExpiry.ExpireProcessRelatedCache

                    If Not conn Is Nothing Then conn.CloseConn()
                    conn.Dispose
                End Try

                Return result

            Finally
                ' The hourglass is hidden even if building the parameters throws, and that
                ' exception still reaches the caller.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function

        Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
            ' Each message goes on its own line, so two messages give two lines in the result.
            _infoMessage.AppendLine(e.Message)
        End Sub

    End Class

End Namespace
