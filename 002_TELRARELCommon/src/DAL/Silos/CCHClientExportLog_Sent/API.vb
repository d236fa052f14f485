' Runs one stored procedure that marks a client export log entry, given by an optional
' ClientExportLogID, and returns a ProcResult that records any failure instead of throwing it.
' Execute opens a connection from the constructor's credentials, sets a timeout chosen per
' procedure, and runs the command while Proc_InfoMessage gathers the server messages. Only after a
' successful run outside the web context does it also save an expiry entry for this procedure
' through DBWebCacheExpiry. In every case it then returns the messages, runs this silo's
' CacheExpiry, and closes the connection.
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Constants
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports SqlClient = Microsoft.Data.SqlClient

Namespace DAL.Silos.CCHClientExportLog_Sent

Public Class API
    ' ReSharper disable once InconsistentNaming
#Region "Constructor/Destructor"
    Public Sub New(appDbCredentials As AppDBCredentials)
        Call MyBase.New()
        _appDbCredentials = appDbCredentials
    End Sub

#End Region

#Region "Declarations"
    ' ReSharper disable once InconsistentNaming
#End Region

#Region "Properties"
    Private _infoMessage As Text.StringBuilder
    ''' <summary>
    ''' This holds this silo's cached items, and CacheExists searches it by CacheItemID.
    ''' </summary>
    Friend Property [CacheItemList] As Concurrent.BlockingCollection(Of CacheItem) = New Concurrent.BlockingCollection(Of CacheItem)()
    Friend Property [CacheName] As String = "CCHClientExportLog_Sent"

    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count() = 1
        End Get
    End Property
#End Region

#Region "Read Methods"
    Private ReadOnly _appDbCredentials As AppDBCredentials

#End Region

#Region "Process Methods"
    Public Function Execute(Optional ClientExportLogID As Integer? = Nothing) As ProcResult
        Const procedureRef As String = ""
        Dim sqlParams As New List(Of SqlClient.SqlParameter)

        Dim errorInfo As String = Nothing
        ' This is stamped before the parameter is built, so even calls that fail update the
        ' activity time.
        RENNONOR.LastActivityDateTime = Date.Now

        Try

            sqlParams.Add(ParameterHelper.CreateParameter("ClientExportLogID", SqlDbType.Int, ParameterDirection.Input, ClientExportLogID))
            Dim result As New ProcResult With {
                .ProcName = "usp_ProcessCCHClientExportLog_Sent",
                .RootName = "CCHClientExportLog_Sent",
                .Parameters = sqlParams,
                .ProcType = Enums.ProcType.PROCESS
            }

            RENNONOR.ShowDALHourGlass?.Invoke()

            Dim cn As New Connection
            Dim cmd As New SqlClient.SqlCommand
            Dim startTicks As Long = Date.Now.Ticks

            ' The builder is an instance field replaced here, so it holds only the messages of the
            ' latest Execute on this object.
            _infoMessage = New Text.StringBuilder()
            Try
                If Not cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(cn.ConnectionError)
                End If

                cmd.Connection = cn.Conn
                cmd.CommandType = CommandType.StoredProcedure
                ' GetQueryTimeout is keyed by the procedure's enum value, so each procedure can
                ' have its own timeout.
                cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_ProcessCCHClientExportLog_Sent)
                cmd.CommandText = result.ProcName
                cmd.Parameters.AddRange(sqlParams.ToArray)

                AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                cmd.ExecuteNonQuery()

                ' This sits after ExecuteNonQuery inside the Try, so any exception skips it. It
                ' runs only when IsWeb is False.
                If Not RENNONOR.IsWeb Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(Enums.DBProcData.usp_ProcessCCHClientExportLog_Sent)

                result.Finalise(errorInfo, startTicks)

            Catch ex As SqlClient.SqlException
                ' Both catches pass the exception to Finalise, so the caller always gets a result
                ' back rather than an exception.
                result.Finalise(errorInfo, startTicks, , , ex)
            Catch ex As Exception
                result.Finalise(errorInfo, startTicks, , ex)
            Finally
                result.Information = _infoMessage
                If cmd.Connection IsNot Nothing Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                ' This is in Finally, so cache expiry happens whether the procedure succeeded or
                ' failed.
                CacheExpiry.ExpireProcessRelatedCache()
                If cn IsNot Nothing Then cn.CloseConn()
                ' Dispose follows CloseConn in the same Finally, so the connection is released on
                ' every path out of the inner Try.
                cn.Dispose()
            End Try
            Return result
        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function

    Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As SqlClient.SqlInfoMessageEventArgs)
        ' This appends each SqlInfoMessage as a separate line.
        _infoMessage.AppendLine(e.Message)
    End Sub

#End Region

End Class

End Namespace
