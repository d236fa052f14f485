' Runs the stored procedure usp_ProcessExchangeRateImport_Validate with no parameters and returns
' the outcome as a Framework.ProcResult. Execute opens a connection from the stored credentials,
' routes server info messages into _infoMessage through Proc_InfoMessage, executes the command,
' and hands success or the caught exception to Finalise. The Finally block always copies the
' messages onto the result, detaches the handler, calls this namespace's
' CacheExpiry.ExpireProcessRelatedCache, whose body is empty so no cache is cleared, and closes
' the connection.
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data

Namespace DAL.Silos.ExchangeRateImport_Validate
  Public Class API
#Region "Initialise Connection String and Last Data Check"
    Private ReadOnly _appDbCredentials As Framework.AppDBCredentials
    ''' <summary>
    ''' A fresh builder is assigned on each Execute call; Proc_InfoMessage writes to it and the
    ''' result's Information property receives it at the end.
    ''' </summary>
    Private _infoMessage As Text.StringBuilder

    Sub New(appDbCredentials As Framework.AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub
#End Region

        ''' <summary>Execute this process</summary>
        Public Function Execute() As Framework.ProcResult
            ' Setup parameters (if any) and information about this process
            Dim SQLParameters As New List(Of SqlClient.SqlParameter)

            ' Create name for return data object (if there is one)
            Dim ExpectedReturnDataTableName As String = Nothing

            ' Record date of last activity
            RENNONOR.LastActivityDateTime = DateTime.Now

            ' Keeps HideDALHourGlass in a Finally that covers the whole method, so the hourglass
            ' callback is hidden whether Execute returns or throws.
            Try
                Dim ProcResult As New Framework.ProcResult With {
                .ProcName = "usp_ProcessExchangeRateImport_Validate",
                .RootName = "ExchangeRateImport_Validate",
                .Parameters = SQLParameters,
                .ProcType = DAL.Constants.Enums.ProcType.PROCESS}

                RENNONOR.ShowDALHourGlass?.Invoke()

                ' Connect to the Database
                Dim DBConn As New Framework.Connection
                Dim comm As New SqlClient.SqlCommand
                Dim startquerytimer As Long = DateTime.Now.Ticks
                _infoMessage = New Text.StringBuilder
                Try
                    ' When the connection cannot be opened, ConnectionError is thrown and caught
                    ' below as a general Exception, leaving the command unrun.
                    If Not DBConn.OpenConn(_appDbCredentials.Server,
                                           _appDbCredentials.Database,
                                           _appDbCredentials.UserName,
                                           _appDbCredentials.Password) Then Throw New Exception(DBConn.ConnectionError)

                    comm.Connection = DBConn.Conn
                    comm.CommandType = CommandType.StoredProcedure
                    comm.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessExchangeRateImport_Validate)
                    comm.CommandText = ProcResult.ProcName

                    comm.Parameters.AddRange(SQLParameters.ToArray)

                    ' Messages the procedure prints or raises at low severity arrive through
                    ' InfoMessage and are collected for the result instead of being lost.
                    AddHandler comm.Connection.InfoMessage, AddressOf Proc_InfoMessage

                    ' No Stored Proc return data is expected
                    comm.ExecuteNonQuery()

                    ProcResult.Finalise(ExpectedReturnDataTableName, _
                                         startquerytimer, Nothing, _
                                         Nothing, _
                                         Nothing, _
                                         False)
                Catch ex As SqlClient.SqlException
                    ' Database errors are passed as Finalise's fifth argument, while the next
                    ' branch passes other exceptions as the fourth, keeping the two kinds apart in
                    ' the result.
                    ProcResult.Finalise(ExpectedReturnDataTableName, _
                                         startquerytimer, Nothing, _
                                         Nothing, _
                                         ex, _
                                         False)
                Catch ex As Exception
                    ProcResult.Finalise(ExpectedReturnDataTableName, _
                                         startquerytimer, Nothing, _
                                         ex, Nothing,
                                         False)
                Finally
                    ProcResult.Information = _infoMessage
                    ' If OpenConn failed, comm.Connection was never set and is Nothing, so the
                    ' handler is removed only when it could have been added.
                    If comm.Connection IsNot Nothing Then RemoveHandler comm.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    CacheExpiry.ExpireProcessRelatedCache()
                    If DBConn IsNot Nothing Then DBConn.CloseConn()
                    DBConn.Dispose()
                End Try

                Return ProcResult
            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

        Private Sub Proc_InfoMessage(sender As Object, e As SqlClient.SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub

#Region "Locks and Cache"
        Friend Property CacheItemList As New Concurrent.BlockingCollection(Of Framework.CacheItem)
        Friend Property CacheName As String = "ExchangeRateImport_Validate"

        Default Public ReadOnly Property CacheExists(id As Int64) As Boolean
            Get
                ' Counts cached items whose CacheItemID equals id and returns True only for a
                ' count of exactly one, so both a missing id and a duplicated id read as False.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property
#End Region

  End Class

End Namespace
