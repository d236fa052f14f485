' Runs the usp_Permissions_ProcessRevokeAndGrant stored procedure once per Execute call, with no
' parameters. Failures are not thrown: they are handed to ProcResult.Finalise, and the caller
' checks the returned result. Server info messages raised on the connection while the procedure
' runs are gathered into a StringBuilder and attached to that result. Whatever the outcome, the
' handler is detached, CacheExpiry.ExpireProcessRelatedCache runs and the connection is closed.
' The hourglass callbacks surround all of this work.
Imports System.Text
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.RevokeAndGrant
Public Class API

#Region "API"

    Private ReadOnly _appDbCredentials As TELRAREL.Common.DAL.Framework.AppDBCredentials

    ''' <summary>
    ''' Constructor requires DB credentials relevant to this call.
    ''' <example>
    ''' appDbCredentials = New AppDBCredentials(authenticatedUser)
    ''' Dim result = New RevokeAndGrant.API(appDbCredentials).Execute()
    ''' </example>
    ''' </summary>
    ''' <param name="appDbCredentials"> Encapsulates DB credentials for this call.</param>
    Public Sub New(appDbCredentials As TELRAREL.Common.DAL.Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

#End Region

#Region "DAL Cache"

    ''' <summary>
    ''' Replaced at the start of each Execute and attached to the result in the Finally, so it holds
    ''' only the latest call's messages.
    ''' </summary>
    Private _infoMessage As StringBuilder
    Friend Property CacheItemList As New Collections.Concurrent.BlockingCollection(Of TELRAREL.Common.DAL.Framework.CacheItem)
    Friend Property CacheName As String = "RevokeAndGrant"

    '-------------------------------------------------------------------------------------
    '   Determines if a unique cacheItem entry Exists in the cacheItemList.
    '-------------------------------------------------------------------------------------
    Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' An empty list gives False, and so do two entries sharing the same id, because the
            ' count must be exactly one.
            Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
        End Get
    End Property
#End Region

#Region "PROCEDURES"

    Public Function Execute() As TELRAREL.Common.DAL.Framework.ProcResult

        ' Left empty, yet used both as the result's Parameters and as the command's parameters, so
        ' the procedure receives no arguments.
        Dim ListParameters As New List(Of SqlParameter)
        Dim connectionError As String = Nothing

        TELRAREL.Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now

        Try

            Dim procResult As New TELRAREL.Common.DAL.Framework.ProcResult() With {.ProcName = "usp_Permissions_ProcessRevokeAndGrant", .RootName = "RevokeAndGrant", .Parameters = ListParameters, .ProcType = TELRAREL.Common.DAL.Constants.Enums.ProcType.PROCESS}

            ' SHOW GLOBAL HOURGLASS
            TELRAREL.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

            ' EXECUTE THE PROC
            Dim appDbConnection As New TELRAREL.Common.DAL.Framework.Connection
            Dim sqlCmd As New SqlCommand

            Dim startTicks = DateTime.Now.Ticks
            ' Created before the handler is attached, so Proc_InfoMessage always has a builder to
            ' append to.
            _infoMessage = New StringBuilder

            Try
                If Not appDbConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    ' A failed open is rethrown here so that the general Catch below records it
                    ' through Finalise.
                    Throw New Exception(appDbConnection.ConnectionError)
                Else

                    sqlCmd.Connection = appDbConnection.Conn
                    sqlCmd.CommandType = CommandType.StoredProcedure
                    sqlCmd.CommandTimeout = TELRAREL.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Permissions_ProcessRevokeAndGrant)
                    sqlCmd.CommandText = procResult.ProcName
                    sqlCmd.Parameters.AddRange(ListParameters.ToArray)

                    ' Attached before ExecuteNonQuery so that PRINT and other informational
                    ' messages raised during execution are captured.
                    AddHandler sqlCmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                    sqlCmd.ExecuteNonQuery()

                    ' APPLY FINALISE 
                    procResult.Finalise(connectionError, startTicks, Nothing, Nothing, Nothing, False)

                End If

            Catch ex As SqlException
                ' SQL EXCEPTION HANDLER
                procResult.Finalise(connectionError, startTicks, Nothing, Nothing, ex, False)

            Catch ex As Exception
                procResult.Finalise(connectionError, startTicks, Nothing, ex, Nothing, False)

            Finally

                ' Set in the Finally so failed runs still carry any messages gathered before the
                ' error.
                procResult.Information = _infoMessage
                ' The connection is Nothing when OpenConn failed, because it is only assigned in
                ' the Else branch.
                If sqlCmd.Connection IsNot Nothing Then
                    RemoveHandler sqlCmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                End If
                ' Runs on success and on failure alike.
                Call CacheExpiry.ExpireProcessRelatedCache()

                appDbConnection?.CloseConn()
                appDbConnection.Dispose()

            End Try

            Return procResult

        Finally
            ' Hides the hourglass even if building the result or the inner Finally throws.
            TELRAREL.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
        End Try



    End Function


    ''' <summary>
    ''' Appends each server message on its own line, in the order they arrive.
    ''' </summary>
    Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
        _infoMessage.AppendLine(e.Message)
    End Sub

#End Region

End Class
End Namespace
