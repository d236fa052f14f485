Imports Microsoft.Data.SqlClient

Namespace DAL.Framework
''' <summary>
''' One database connection for one call: OpenConn opens it, Conn is handed to the command and
''' CloseConn/Dispose end it. OpenConn never throws; a failure returns False and leaves the reason
''' in ConnectionError.
''' </summary>
Public Class Connection
    Implements IDisposable

#Region "Properties"

    Public Property AppDbCredentials As AppDBCredentials

    Public ReadOnly Property Conn As SqlConnection
        Get
            Return _conn
        End Get
    End Property
    Private _conn As SqlConnection

    ''' <summary>
    ''' Why the last OpenConn failed; AppDBService.OpenConn also puts its own checks here.
    ''' </summary>
    Public Property ConnectionError As String

    ''' <summary>
    ''' Built from AppDbCredentials (or the last OpenConn arguments) in SQL Server form:
    ''' Data Source=host[,port];Initial Catalog=db;User ID=u;Password=p
    ''' </summary>
    Public ReadOnly Property ConnectionString As String
        Get
            If _connectionString Is Nothing AndAlso AppDbCredentials IsNot Nothing Then
                Return BuildConnectionString(AppDbCredentials.Server, AppDbCredentials.Database, AppDbCredentials.UserName, AppDbCredentials.Password)
            End If
            Return _connectionString
        End Get
    End Property
    Private _connectionString As String

#End Region

#Region "Public Methods"

    Public Sub New()
        ' Empty
    End Sub
    Public Sub New(appDbCredentials As AppDBCredentials)
        Me.AppDbCredentials = appDbCredentials
    End Sub

    Public Shared Function BuildConnectionString(server As String, database As String, userName As String, password As String) As String
        Return $"Data Source={server};Initial Catalog={database};User ID={userName};Password={password}"
    End Function

    ''' <summary>
    ''' Opens a new connection. Returns False (with ConnectionError set) when the server cannot be
    ''' reached or the login fails.
    ''' </summary>
    Public Function OpenConn(server As String, database As String, userName As String, password As String) As Boolean
        CloseConn()
        ConnectionError = Nothing
        Try
            _connectionString = BuildConnectionString(server, database, userName, password)
            ' The data layer builds its silos with these credentials, so they are recorded (in the
            ' same object, which the silos already hold) before the connection opens.
            If AppDbCredentials Is Nothing Then AppDbCredentials = New AppDBCredentials
            AppDbCredentials.Server = server
            AppDbCredentials.Database = database
            AppDbCredentials.UserName = userName
            AppDbCredentials.Password = password
            _conn = New SqlConnection(_connectionString)
            _conn.Open()
            Return True
        Catch ex As Exception
            ConnectionError = $"Unable to connect to database '{database}' on server '{server}':{vbCrLf}{vbCrLf}{ex.Message}"
            CloseConn()
            Return False
        End Try
    End Function

    Public Sub CloseConn()
        If _conn IsNot Nothing Then
            Try
                _conn.Close()
                _conn.Dispose()
            Catch
                ' Closing a broken connection is not an error for the caller
            End Try
            _conn = Nothing
        End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        CloseConn()
        GC.SuppressFinalize(Me)
    End Sub

#End Region

End Class
End Namespace
