' Stand-in for Microsoft.Data.SqlClient, the SQL Server data provider. SQL Server cannot run here, so
' this assembly (same name, same namespace) carries the SqlClient classes and members that TELRAREL
' uses and hands each call on to PostgreSQL 15 through Npgsql:
' - SqlConnection reads the SQL-Server-style connection string that DAL.Framework.Connection builds
'   (Data Source=host[,port];Initial Catalog=db;User ID=..;Password=..) and opens Npgsql with it.
' - A stored procedure usp_X with parameters @A, @B runs SELECT * FROM usp_x(p_a => @A, p_b => @B);
'   InputOutput and Output parameters are read back from the first returned row's column of the same
'   name.
' - A PostgreSQL error whose message starts with "*" (RAISE EXCEPTION '* ...') becomes SqlException
'   Number 50000 with the message kept; a missing function 2812; a timeout -2; RAISE NOTICE becomes
'   InfoMessage.
' - The few T-SQL statements the code sends as text are answered in their plainest PostgreSQL form.
Namespace Microsoft.Data.SqlClient

#Region "Connection"

    Public Delegate Sub SqlInfoMessageEventHandler(sender As Object, e As SqlInfoMessageEventArgs)

    Public NotInheritable Class SqlInfoMessageEventArgs
        Inherits EventArgs

        Public ReadOnly Property Errors As SqlErrorCollection
        Public ReadOnly Property Message As String
        Public ReadOnly Property Source As String = "Core Microsoft SqlClient Data Provider"

        Friend Sub New(message As String)
            Me.Message = message
            ' Each message carries a single SqlError with number 0 and class 0, so handlers cannot
            ' tell notices apart by number. SqlClient gives each message the server's own number,
            ' class and state.
            Errors = New SqlErrorCollection(New SqlError(0, message, 0))
        End Sub

        Public Overrides Function ToString() As String
            Return Message
        End Function
    End Class

    Public NotInheritable Class SqlConnection
        Inherits DbConnection
        Implements ICloneable

        Friend ReadOnly Npg As New NpgsqlConnection
        Private _connectionString As String = ""
        Private _dataSource As String = ""

        Public Event InfoMessage As SqlInfoMessageEventHandler

        Public Sub New()
            AddHandler Npg.Notice, AddressOf OnNotice
        End Sub

        Public Sub New(connectionString As String)
            Me.New()
            Me.ConnectionString = connectionString
        End Sub

        Public Overrides Property ConnectionString As String
            Get
                Return _connectionString
            End Get
            Set(value As String)
                _connectionString = If(value, "")
                Npg.ConnectionString = ToNpgsql(_connectionString, _dataSource)
            End Set
        End Property

        Public Overrides ReadOnly Property ConnectionTimeout As Integer
            Get
                Return Npg.ConnectionTimeout
            End Get
        End Property

        Public Overrides ReadOnly Property Database As String
            Get
                ' An Initial Catalog of master is opened as postgres, so this reports postgres
                ' where SqlClient would report master.
                Return Npg.Database
            End Get
        End Property

        Public Overrides ReadOnly Property DataSource As String
            Get
                Return _dataSource
            End Get
        End Property

        Public Overrides ReadOnly Property ServerVersion As String
            Get
                ' This is PostgreSQL's version string, not the ##.##.#### form that SqlClient
                ' reports. Code that parses it as a SQL Server version will not read it.
                Return Npg.ServerVersion
            End Get
        End Property

        Public Overrides ReadOnly Property State As ConnectionState
            Get
                Return Npg.State
            End Get
        End Property

        Public Overrides Sub Open()
            Try
                Npg.Open()
            Catch ex As Exception
                Throw SqlException.From(ex, Nothing, Nothing)
            End Try
        End Sub

        Public Overrides Sub Close()
            Npg.Close()
        End Sub

        Public Overrides Sub ChangeDatabase(databaseName As String)
            Npg.ChangeDatabase(databaseName)
        End Sub

        Public Shadows Function BeginTransaction() As SqlTransaction
            Return BeginTransaction(IsolationLevel.Unspecified)
        End Function

        Public Shadows Function BeginTransaction(iso As IsolationLevel) As SqlTransaction
            Try
                Return New SqlTransaction(Me, Npg.BeginTransaction(If(iso = IsolationLevel.Unspecified, IsolationLevel.ReadCommitted, iso)))
            Catch ex As Exception
                Throw SqlException.From(ex, Nothing, Nothing)
            End Try
        End Function

        Protected Overrides Function BeginDbTransaction(iso As IsolationLevel) As DbTransaction
            Return BeginTransaction(iso)
        End Function

        Public Shadows Function CreateCommand() As SqlCommand
            Return New SqlCommand With {.Connection = Me}
        End Function

        Protected Overrides Function CreateDbCommand() As DbCommand
            Return CreateCommand()
        End Function

        Public Function Clone() As Object Implements ICloneable.Clone
            Return New SqlConnection(_connectionString)
        End Function

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then
                RemoveHandler Npg.Notice, AddressOf OnNotice
                Npg.Dispose()
            End If
            MyBase.Dispose(disposing)
        End Sub

        Private Sub OnNotice(sender As Object, e As NpgsqlNoticeEventArgs)
            RaiseEvent InfoMessage(Me, New SqlInfoMessageEventArgs(e.Notice.MessageText))
        End Sub

        ''' <summary>
        ''' Data Source=host[,port] (tcp: prefix and \instance dropped), Initial Catalog (master is
        ''' PostgreSQL's postgres database), User ID, Password, Connect Timeout, Command Timeout,
        ''' Application Name, the pool sizes, Encrypt (TLS only when asked for, the server being
        ''' this machine) and TrustServerCertificate carry over; the SQL Server-only keys
        ''' (Integrated Security, MultipleActiveResultSets, ...) have no counterpart here.
        ''' </summary>
        Friend Shared Function ToNpgsql(connectionString As String, ByRef dataSource As String) As String
            Dim source As New DbConnectionStringBuilder With {.ConnectionString = connectionString}
            Dim target As New NpgsqlConnectionStringBuilder With {.SslMode = SslMode.Disable}
            For Each key As String In source.Keys
                Dim value As String = Convert.ToString(source(key)).Trim
                ' Keys this Select does not name are dropped without an error. That includes SQL
                ' Server-only ones such as Integrated Security. SqlClient throws ArgumentException
                ' for a keyword it does not support when the string is set.
                Select Case key.Replace(" ", "").ToLowerInvariant
                    Case "datasource", "server", "address", "addr", "networkaddress"
                        dataSource = value
                        Dim host As String = Regex.Replace(value, "^(tcp|np|lpc):", "", RegexOptions.IgnoreCase)
                        Dim comma As Integer = host.IndexOf(","c)
                        If comma >= 0 Then
                            target.Port = CInt(host.Substring(comma + 1).Trim)
                            host = host.Substring(0, comma)
                        End If
                        If host.Contains("\") Then host = host.Substring(0, host.IndexOf("\"c))
                        If host = "." OrElse host.Equals("(local)", StringComparison.OrdinalIgnoreCase) Then host = "127.0.0.1"
                        target.Host = host.Trim
                    Case "initialcatalog", "database"
                        target.Database = If(value.Equals("master", StringComparison.OrdinalIgnoreCase), "postgres", value)
                    Case "userid", "uid", "user", "username"
                        target.Username = value
                    Case "password", "pwd"
                        target.Password = value
                    Case "connecttimeout", "connectiontimeout", "timeout"
                        ' A Connect Timeout of 0 becomes one second here, and anything above 1024
                        ' becomes 1024. SqlClient takes 0 as no time limit.
                        target.Timeout = Math.Min(1024, Math.Max(1, CInt(value)))
                    Case "commandtimeout"
                        target.CommandTimeout = CInt(value)
                    Case "applicationname", "app"
                        target.ApplicationName = value
                    Case "pooling"
                        target.Pooling = CBool(value)
                    Case "maxpoolsize"
                        target.MaxPoolSize = CInt(value)
                    Case "minpoolsize"
                        target.MinPoolSize = CInt(value)
                    Case "encrypt"
                        If {"true", "yes", "mandatory", "strict"}.Contains(value.ToLowerInvariant) Then target.SslMode = SslMode.Require
                    Case "trustservercertificate"
                        target.TrustServerCertificate = CBool(value)
                End Select
            Next
            ' TELRAREL_DB=name opens that copy of the telrarel database (see sql/load.sh).
            If target.Database = "telrarel" AndAlso Not String.IsNullOrEmpty(Environment.GetEnvironmentVariable("TELRAREL_DB")) Then target.Database = Environment.GetEnvironmentVariable("TELRAREL_DB")
            Return target.ConnectionString
        End Function
    End Class

    Public NotInheritable Class SqlTransaction
        Inherits DbTransaction

        Friend ReadOnly Npg As NpgsqlTransaction
        Private _connection As SqlConnection
        Private ReadOnly _isolationLevel As IsolationLevel

        Friend Sub New(connection As SqlConnection, transaction As NpgsqlTransaction)
            _connection = connection
            Npg = transaction
            _isolationLevel = transaction.IsolationLevel
        End Sub

        ''' <summary>Nothing once the transaction has been committed or rolled back.</summary>
        Public Shadows ReadOnly Property Connection As SqlConnection
            Get
                Return _connection
            End Get
        End Property

        Protected Overrides ReadOnly Property DbConnection As DbConnection
            Get
                Return _connection
            End Get
        End Property

        Public Overrides ReadOnly Property IsolationLevel As IsolationLevel
            Get
                Return _isolationLevel
            End Get
        End Property

        Public Overrides Sub Commit()
            Try
                Npg.Commit()
            Catch ex As Exception
                Throw SqlException.From(ex, Nothing, _connection)
            End Try
            _connection = Nothing
        End Sub

        Public Overrides Sub Rollback()
            Try
                Npg.Rollback()
            Catch ex As Exception
                Throw SqlException.From(ex, Nothing, _connection)
            End Try
            _connection = Nothing
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then Npg.Dispose()
            MyBase.Dispose(disposing)
        End Sub
    End Class

#End Region

#Region "Errors"

    Public NotInheritable Class SqlError
        Public ReadOnly Property Number As Integer
        Public ReadOnly Property Message As String
        Public ReadOnly Property [Class] As Byte
        ''' <summary>
        ''' State is fixed at 1 here; SqlClient carries the state the server sent with the error.
        ''' </summary>
        Public ReadOnly Property State As Byte = 1
        Public ReadOnly Property LineNumber As Integer
        Public ReadOnly Property Procedure As String
        Public ReadOnly Property Server As String
        Public ReadOnly Property Source As String = "Core Microsoft SqlClient Data Provider"

        Friend Sub New(number As Integer, message As String, errorClass As Byte, Optional procedure As String = Nothing, Optional server As String = Nothing, Optional lineNumber As Integer = 0)
            Me.Number = number
            Me.Message = message
            [Class] = errorClass
            Me.Procedure = If(procedure, "")
            Me.Server = If(server, "")
            Me.LineNumber = lineNumber
        End Sub

        Public Overrides Function ToString() As String
            Return $"Microsoft.Data.SqlClient.SqlError: {Message}"
        End Function
    End Class

    Public NotInheritable Class SqlErrorCollection
        Implements ICollection

        Private ReadOnly _errors As New List(Of SqlError)

        Friend Sub New(ParamArray errors As SqlError())
            _errors.AddRange(errors)
        End Sub

        Default Public ReadOnly Property Item(index As Integer) As SqlError
            Get
                Return _errors(index)
            End Get
        End Property

        Public ReadOnly Property Count As Integer Implements ICollection.Count
            Get
                Return _errors.Count
            End Get
        End Property

        Private ReadOnly Property SyncRoot As Object Implements ICollection.SyncRoot
            Get
                Return Me
            End Get
        End Property

        Private ReadOnly Property IsSynchronized As Boolean Implements ICollection.IsSynchronized
            Get
                Return False
            End Get
        End Property

        Public Sub CopyTo(array As Array, index As Integer) Implements ICollection.CopyTo
            CType(_errors, ICollection).CopyTo(array, index)
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _errors.GetEnumerator
        End Function
    End Class

    ''' <summary>
    ''' Raised for every error PostgreSQL (or the connection to it) reports, with SQL Server's number
    ''' for it: 50000 for a raised message (RAISE EXCEPTION, validation when it starts with "*"), 2812
    ''' for a missing procedure, 8145 for a parameter the procedure does not have, -2 for a timeout,
    ''' SQL Server's numbers for the common constraint, conversion, permission and login errors, and 0
    ''' for anything else.
    ''' </summary>
    <Serializable>
    Public NotInheritable Class SqlException
        Inherits DbException

        Public ReadOnly Property Errors As SqlErrorCollection

        Private Sub New(message As String, errors As SqlErrorCollection, inner As Exception)
            MyBase.New(message, inner)
            Me.Errors = errors
        End Sub

        Public ReadOnly Property Number As Integer
            Get
                Return Errors(0).Number
            End Get
        End Property

        Public ReadOnly Property [Class] As Byte
            Get
                Return Errors(0).Class
            End Get
        End Property

        Public ReadOnly Property State As Byte
            Get
                Return Errors(0).State
            End Get
        End Property

        Public ReadOnly Property LineNumber As Integer
            Get
                Return Errors(0).LineNumber
            End Get
        End Property

        Public ReadOnly Property Procedure As String
            Get
                Return Errors(0).Procedure
            End Get
        End Property

        Public ReadOnly Property Server As String
            Get
                Return Errors(0).Server
            End Get
        End Property

        ''' <summary>
        ''' SqlClient's ErrorCode is the exception's HRESULT, the same for every SqlException. Here
        ''' it is the error number, so code that reads ErrorCode sees different values, for example
        ''' 50000 for a raised message.
        ''' </summary>
        Public Overrides ReadOnly Property ErrorCode As Integer
            Get
                Return Number
            End Get
        End Property

        Private Shared Function Create(number As Integer, message As String, errorClass As Byte, procName As String, connection As SqlConnection, inner As Exception) As SqlException
            Dim server As String = connection?.DataSource
            Return New SqlException(message, New SqlErrorCollection(New SqlError(number, message, errorClass, procName, server)), inner)
        End Function

        ''' <summary>Returns ex as a SqlException where it is a database error; other exceptions pass unchanged.</summary>
        Friend Shared Function From(ex As Exception, procName As String, connection As SqlConnection) As Exception
            If TypeOf ex Is SqlException Then Return ex

            If IsTimeout(ex) Then
                Return Create(-2, "Execution Timeout Expired.  The timeout period elapsed prior to completion of the operation or the server is not responding.", 11, procName, connection, ex)
            End If

            Dim pg = TryCast(ex, PostgresException)
            If pg Is Nothing Then
                If TypeOf ex Is NpgsqlException Then
                    Return Create(53, $"A network-related or instance-specific error occurred while establishing a connection to the server. {ex.Message}", 20, procName, connection, ex)
                End If
                Return ex
            End If

            Dim text As String = pg.MessageText
            If text.StartsWith("*") OrElse pg.SqlState = "P0001" Then Return Create(50000, text, 16, procName, connection, ex)
            Select Case pg.SqlState
                Case "42883"
                    If procName IsNot Nothing Then
                        If ProcedureExists(procName, connection) Then
                            Return Create(8145, $"Procedure or function {procName} was called with parameters it does not have: {text}", 16, procName, connection, ex)
                        End If
                        Return Create(2812, $"Could not find stored procedure '{procName}'.", 16, procName, connection, ex)
                    End If
                    Return Create(195, text, 15, procName, connection, ex)
                Case "42501"
                    Return Create(229, $"The EXECUTE permission was denied on the object '{procName}'. {text}", 14, procName, connection, ex)
                Case "23505"
                    Return Create(2627, $"Violation of UNIQUE KEY constraint. {text}", 14, procName, connection, ex)
                Case "23503"
                    Return Create(547, $"The statement conflicted with a FOREIGN KEY constraint. {text}", 16, procName, connection, ex)
                Case "23502"
                    Return Create(515, $"Cannot insert the value NULL. {text}", 16, procName, connection, ex)
                Case "22001"
                    Return Create(8152, $"String or binary data would be truncated. {text}", 16, procName, connection, ex)
                Case "22012"
                    Return Create(8134, "Divide by zero error encountered.", 16, procName, connection, ex)
                Case "22P02", "22007", "22008", "22003"
                    Return Create(245, $"Conversion failed. {text}", 16, procName, connection, ex)
                Case "42P01"
                    Return Create(208, $"Invalid object name. {text}", 16, procName, connection, ex)
                Case "42703"
                    Return Create(207, $"Invalid column name. {text}", 16, procName, connection, ex)
                Case "40P01"
                    Return Create(1205, $"Transaction was deadlocked. {text}", 13, procName, connection, ex)
                Case "28P01", "28000"
                    Return Create(18456, $"Login failed. {text}", 14, procName, connection, ex)
                Case "3D000"
                    Return Create(4060, $"Cannot open database. {text}", 11, procName, connection, ex)
                Case Else
                    Return Create(0, text, 16, procName, connection, ex)
            End Select
        End Function

        Private Shared Function IsTimeout(ex As Exception) As Boolean
            If ex Is Nothing Then Return False
            If TypeOf ex Is TimeoutException Then Return True
            If TypeOf ex Is PostgresException AndAlso DirectCast(ex, PostgresException).SqlState = "57014" Then Return True
            ' Mono reports a socket read past its timeout as "would block".
            Dim socketError = TryCast(ex, Global.System.Net.Sockets.SocketException)
            If socketError IsNot Nothing AndAlso (socketError.SocketErrorCode = Global.System.Net.Sockets.SocketError.TimedOut OrElse socketError.SocketErrorCode = Global.System.Net.Sockets.SocketError.WouldBlock) Then Return True
            If TypeOf ex Is AggregateException AndAlso DirectCast(ex, AggregateException).InnerExceptions.Any(AddressOf IsTimeout) Then Return True
            Return IsTimeout(ex.InnerException)
        End Function

        ' A function of that name with other parameters means a parameter mismatch, not a missing
        ' procedure. Inside a transaction the connection cannot be asked any more.
        Private Shared Function ProcedureExists(procName As String, connection As SqlConnection) As Boolean
            Try
                If connection Is Nothing OrElse connection.State <> ConnectionState.Open Then Return False
                Using cmd As New NpgsqlCommand("SELECT count(*) FROM pg_proc WHERE proname = @name", connection.Npg)
                    cmd.Parameters.AddWithValue("name", procName.ToLowerInvariant)
                    Return Convert.ToInt64(cmd.ExecuteScalar) > 0
                End Using
            Catch
                Return False
            End Try
        End Function
    End Class

#End Region

#Region "Parameters"

    Public NotInheritable Class SqlParameter
        Inherits DbParameter

        Private _sqlDbType As SqlDbType = SqlDbType.NVarChar
        Private _isTypeSet As Boolean
        Private _parameterName As String = ""
        Private _sourceColumn As String = ""

        Public Sub New()
        End Sub

        Public Sub New(parameterName As String, value As Object)
            Me.ParameterName = parameterName
            Me.Value = value
        End Sub

        Public Sub New(parameterName As String, dbType As SqlDbType)
            Me.ParameterName = parameterName
            SqlDbType = dbType
        End Sub

        Public Sub New(parameterName As String, dbType As SqlDbType, size As Integer)
            Me.New(parameterName, dbType)
            Me.Size = size
        End Sub

        Public Property SqlDbType As SqlDbType
            Get
                Return _sqlDbType
            End Get
            Set(value As SqlDbType)
                _sqlDbType = value
                _isTypeSet = True
            End Set
        End Property

        Public Overrides Property DbType As DbType
            Get
                Select Case _sqlDbType
                    Case SqlDbType.Int : Return DbType.Int32
                    Case SqlDbType.BigInt : Return DbType.Int64
                    Case SqlDbType.SmallInt : Return DbType.Int16
                    Case SqlDbType.TinyInt : Return DbType.Byte
                    Case SqlDbType.Bit : Return DbType.Boolean
                    Case SqlDbType.Date : Return DbType.Date
                    ' SqlClient reports DbType.DateTime2 for SqlDbType.DateTime2. Here DateTime2
                    ' and SmallDateTime both read back as DbType.DateTime.
                    Case SqlDbType.DateTime, SqlDbType.DateTime2, SqlDbType.SmallDateTime : Return DbType.DateTime
                    Case SqlDbType.Decimal, SqlDbType.Money, SqlDbType.SmallMoney : Return DbType.Decimal
                    Case SqlDbType.Float : Return DbType.Double
                    Case SqlDbType.Real : Return DbType.Single
                    Case SqlDbType.UniqueIdentifier : Return DbType.Guid
                    Case SqlDbType.VarBinary, SqlDbType.Binary, SqlDbType.Image : Return DbType.Binary
                    Case SqlDbType.Time : Return DbType.Time
                    Case SqlDbType.VarChar, SqlDbType.Char, SqlDbType.Text : Return DbType.AnsiString
                    Case Else : Return DbType.String
                End Select
            End Get
            Set(value As DbType)
                Select Case value
                    Case DbType.Int32 : SqlDbType = SqlDbType.Int
                    Case DbType.Int64 : SqlDbType = SqlDbType.BigInt
                    Case DbType.Int16 : SqlDbType = SqlDbType.SmallInt
                    Case DbType.Byte : SqlDbType = SqlDbType.TinyInt
                    Case DbType.Boolean : SqlDbType = SqlDbType.Bit
                    Case DbType.Date : SqlDbType = SqlDbType.Date
                    ' DbType.DateTime2 is stored as SqlDbType.DateTime and DbType.Currency as
                    ' SqlDbType.Decimal. SqlClient keeps them as DateTime2 and Money, so a round
                    ' trip through DbType reads back differently here.
                    Case DbType.DateTime, DbType.DateTime2 : SqlDbType = SqlDbType.DateTime
                    Case DbType.Decimal, DbType.Currency : SqlDbType = SqlDbType.Decimal
                    Case DbType.Double : SqlDbType = SqlDbType.Float
                    Case DbType.Single : SqlDbType = SqlDbType.Real
                    Case DbType.Guid : SqlDbType = SqlDbType.UniqueIdentifier
                    Case DbType.Binary : SqlDbType = SqlDbType.VarBinary
                    Case DbType.Time : SqlDbType = SqlDbType.Time
                    Case DbType.AnsiString, DbType.AnsiStringFixedLength : SqlDbType = SqlDbType.VarChar
                    Case Else : SqlDbType = SqlDbType.NVarChar
                End Select
            End Set
        End Property

        Public Overrides Sub ResetDbType()
            _sqlDbType = SqlDbType.NVarChar
            _isTypeSet = False
        End Sub

        Public Overrides Property Direction As ParameterDirection = ParameterDirection.Input
        Public Overrides Property IsNullable As Boolean

        Public Overrides Property ParameterName As String
            Get
                Return _parameterName
            End Get
            Set(value As String)
                _parameterName = If(value, "")
            End Set
        End Property

        ''' <summary>
        ''' Size is kept but never applied when the parameter is sent. SqlClient cuts an input
        ''' string or binary value that is longer than an explicitly set Size.
        ''' </summary>
        Public Overrides Property Size As Integer
        Public Overrides Property SourceColumnNullMapping As Boolean

        Public Overrides Property SourceColumn As String
            Get
                Return _sourceColumn
            End Get
            Set(value As String)
                _sourceColumn = If(value, "")
            End Set
        End Property

        Public Overrides Property Value As Object

        Public Shadows Property Precision As Byte
        Public Shadows Property Scale As Byte

        ''' <summary>The name without its leading @.</summary>
        Friend ReadOnly Property BareName As String
            Get
                Return _parameterName.TrimStart("@"c)
            End Get
        End Property

        ''' <summary>
        ''' The Npgsql parameter: typed from SqlDbType where one was set (the value converted to it,
        ''' as SqlClient does), left to Npgsql otherwise.
        ''' </summary>
        Friend Function ToNpgsql(name As String) As NpgsqlParameter
            Dim p As New NpgsqlParameter With {.ParameterName = name}
            Dim v As Object = If(Value, DBNull.Value)
            If Not _isTypeSet Then
                p.Value = If(TypeOf v Is [Enum], Convert.ToInt32(v), v)
                Return p
            End If
            Dim isNull As Boolean = v Is DBNull.Value
            Select Case _sqlDbType
                Case SqlDbType.Int
                    p.NpgsqlDbType = NpgsqlDbType.Integer
                    If Not isNull Then v = Convert.ToInt32(v, CultureInfo.InvariantCulture)
                Case SqlDbType.BigInt
                    p.NpgsqlDbType = NpgsqlDbType.Bigint
                    If Not isNull Then v = Convert.ToInt64(v, CultureInfo.InvariantCulture)
                Case SqlDbType.SmallInt, SqlDbType.TinyInt
                    p.NpgsqlDbType = NpgsqlDbType.Smallint
                    If Not isNull Then v = Convert.ToInt16(v, CultureInfo.InvariantCulture)
                Case SqlDbType.Bit
                    p.NpgsqlDbType = NpgsqlDbType.Boolean
                    If Not isNull Then v = If(TypeOf v Is String, CStr(v) = "1" OrElse CStr(v).Equals("true", StringComparison.OrdinalIgnoreCase), Convert.ToBoolean(v, CultureInfo.InvariantCulture))
                Case SqlDbType.Date
                    p.NpgsqlDbType = NpgsqlDbType.Date
                    If Not isNull Then v = Convert.ToDateTime(v, CultureInfo.InvariantCulture).Date
                Case SqlDbType.DateTime, SqlDbType.DateTime2, SqlDbType.SmallDateTime
                    p.NpgsqlDbType = NpgsqlDbType.Timestamp
                    If Not isNull Then
                        Dim d As Date = Convert.ToDateTime(v, CultureInfo.InvariantCulture)
                        ' SqlClient sends a DateTime as it stands, whatever its Kind. Here a UTC
                        ' value is first moved to this machine's local time. For example, 12:00
                        ' UTC on a machine two hours ahead goes in as 14:00.
                        If d.Kind = DateTimeKind.Utc Then d = d.ToLocalTime
                        v = Date.SpecifyKind(d, DateTimeKind.Unspecified)
                    End If
                Case SqlDbType.Decimal, SqlDbType.Money, SqlDbType.SmallMoney
                    p.NpgsqlDbType = NpgsqlDbType.Numeric
                    If Not isNull Then v = Convert.ToDecimal(v, CultureInfo.InvariantCulture)
                Case SqlDbType.Float
                    p.NpgsqlDbType = NpgsqlDbType.Double
                    If Not isNull Then v = Convert.ToDouble(v, CultureInfo.InvariantCulture)
                Case SqlDbType.Real
                    p.NpgsqlDbType = NpgsqlDbType.Real
                    If Not isNull Then v = Convert.ToSingle(v, CultureInfo.InvariantCulture)
                Case SqlDbType.Time
                    p.NpgsqlDbType = NpgsqlDbType.Time
                    If Not isNull AndAlso TypeOf v Is Date Then v = DirectCast(v, Date).TimeOfDay
                Case SqlDbType.UniqueIdentifier
                    p.NpgsqlDbType = NpgsqlDbType.Uuid
                    If Not isNull AndAlso TypeOf v Is String Then v = New Guid(CStr(v))
                Case SqlDbType.VarBinary, SqlDbType.Binary, SqlDbType.Image, SqlDbType.Timestamp
                    p.NpgsqlDbType = NpgsqlDbType.Bytea
                Case Else
                    p.NpgsqlDbType = NpgsqlDbType.Varchar
                    If Not isNull Then v = Convert.ToString(v, CultureInfo.InvariantCulture)
            End Select
            p.Value = v
            Return p
        End Function

        Public Overrides Function ToString() As String
            Return _parameterName
        End Function
    End Class

    Public NotInheritable Class SqlParameterCollection
        Inherits DbParameterCollection

        Private ReadOnly _items As New List(Of SqlParameter)

        Friend Sub New()
        End Sub

        Public Overrides ReadOnly Property Count As Integer
            Get
                Return _items.Count
            End Get
        End Property

        Public Overrides ReadOnly Property SyncRoot As Object
            Get
                Return Me
            End Get
        End Property

        Default Public Shadows Property Item(index As Integer) As SqlParameter
            Get
                Return _items(index)
            End Get
            Set(value As SqlParameter)
                _items(index) = value
            End Set
        End Property

        ''' <summary>By name, with or without the @, ignoring case.</summary>
        Default Public Shadows Property Item(parameterName As String) As SqlParameter
            Get
                Return _items(IndexOfOrThrow(parameterName))
            End Get
            Set(value As SqlParameter)
                _items(IndexOfOrThrow(parameterName)) = value
            End Set
        End Property

        Public Overloads Function Add(value As SqlParameter) As SqlParameter
            ' This accepts Nothing, and a parameter already held by another collection. SqlClient
            ' throws ArgumentNullException for the first and ArgumentException for the second.
            _items.Add(value)
            Return value
        End Function

        Public Overloads Overrides Function Add(value As Object) As Integer
            _items.Add(DirectCast(value, SqlParameter))
            Return _items.Count - 1
        End Function

        Public Overloads Function Add(parameterName As String, sqlDbType As SqlDbType) As SqlParameter
            Return Add(New SqlParameter(parameterName, sqlDbType))
        End Function

        Public Overloads Function Add(parameterName As String, sqlDbType As SqlDbType, size As Integer) As SqlParameter
            Return Add(New SqlParameter(parameterName, sqlDbType, size))
        End Function

        Public Function AddWithValue(parameterName As String, value As Object) As SqlParameter
            Return Add(New SqlParameter(parameterName, value))
        End Function

        Public Overloads Sub AddRange(values As SqlParameter())
            For Each p In values
                _items.Add(p)
            Next
        End Sub

        Public Overrides Sub AddRange(values As Array)
            For Each p In values
                _items.Add(DirectCast(p, SqlParameter))
            Next
        End Sub

        Public Overrides Sub Clear()
            _items.Clear()
        End Sub

        Public Overloads Overrides Function Contains(value As Object) As Boolean
            Return _items.Contains(TryCast(value, SqlParameter))
        End Function

        Public Overloads Overrides Function Contains(value As String) As Boolean
            Return IndexOf(value) >= 0
        End Function

        Public Overrides Sub CopyTo(array As Array, index As Integer)
            CType(_items, ICollection).CopyTo(array, index)
        End Sub

        Public Overrides Function GetEnumerator() As IEnumerator
            Return _items.GetEnumerator
        End Function

        Public Overloads Overrides Function IndexOf(value As Object) As Integer
            Return _items.IndexOf(TryCast(value, SqlParameter))
        End Function

        Public Overloads Overrides Function IndexOf(parameterName As String) As Integer
            Dim bare As String = If(parameterName, "").TrimStart("@"c)
            Return _items.FindIndex(Function(p) String.Equals(p.BareName, bare, StringComparison.OrdinalIgnoreCase))
        End Function

        Public Overrides Sub Insert(index As Integer, value As Object)
            _items.Insert(index, DirectCast(value, SqlParameter))
        End Sub

        Public Overrides Sub Remove(value As Object)
            _items.Remove(DirectCast(value, SqlParameter))
        End Sub

        Public Overloads Overrides Sub RemoveAt(index As Integer)
            _items.RemoveAt(index)
        End Sub

        Public Overloads Overrides Sub RemoveAt(parameterName As String)
            _items.RemoveAt(IndexOfOrThrow(parameterName))
        End Sub

        Protected Overloads Overrides Function GetParameter(index As Integer) As DbParameter
            Return _items(index)
        End Function

        Protected Overloads Overrides Function GetParameter(parameterName As String) As DbParameter
            Return _items(IndexOfOrThrow(parameterName))
        End Function

        Protected Overloads Overrides Sub SetParameter(index As Integer, value As DbParameter)
            _items(index) = DirectCast(value, SqlParameter)
        End Sub

        Protected Overloads Overrides Sub SetParameter(parameterName As String, value As DbParameter)
            _items(IndexOfOrThrow(parameterName)) = DirectCast(value, SqlParameter)
        End Sub

        Private Function IndexOfOrThrow(parameterName As String) As Integer
            Dim index As Integer = IndexOf(parameterName)
            If index < 0 Then Throw New IndexOutOfRangeException($"An SqlParameter with ParameterName '{parameterName}' is not contained by this SqlParameterCollection.")
            Return index
        End Function
    End Class

#End Region

#Region "Commands"

    Public NotInheritable Class SqlCommand
        Inherits DbCommand
        Implements ICloneable

        Private _connection As SqlConnection
        Private _transaction As SqlTransaction
        Private _commandText As String = ""
        Private ReadOnly _parameters As New SqlParameterCollection

        Public Sub New()
        End Sub

        Public Sub New(cmdText As String)
            CommandText = cmdText
        End Sub

        Public Sub New(cmdText As String, connection As SqlConnection)
            CommandText = cmdText
            Me.Connection = connection
        End Sub

        Public Sub New(cmdText As String, connection As SqlConnection, transaction As SqlTransaction)
            Me.New(cmdText, connection)
            Me.Transaction = transaction
        End Sub

        Public Overrides Property CommandText As String
            Get
                Return _commandText
            End Get
            Set(value As String)
                _commandText = If(value, "")
            End Set
        End Property

        Public Overrides Property CommandTimeout As Integer = 30
        Public Overrides Property CommandType As CommandType = CommandType.Text
        Public Overrides Property DesignTimeVisible As Boolean
        Public Overrides Property UpdatedRowSource As UpdateRowSource = UpdateRowSource.Both

        Public Shadows Property Connection As SqlConnection
            Get
                Return _connection
            End Get
            Set(value As SqlConnection)
                _connection = value
            End Set
        End Property

        Protected Overrides Property DbConnection As DbConnection
            Get
                Return _connection
            End Get
            Set(value As DbConnection)
                _connection = DirectCast(value, SqlConnection)
            End Set
        End Property

        Public Shadows Property Transaction As SqlTransaction
            Get
                Return _transaction
            End Get
            Set(value As SqlTransaction)
                _transaction = value
            End Set
        End Property

        Protected Overrides Property DbTransaction As DbTransaction
            Get
                Return _transaction
            End Get
            Set(value As DbTransaction)
                _transaction = DirectCast(value, SqlTransaction)
            End Set
        End Property

        Public Shadows ReadOnly Property Parameters As SqlParameterCollection
            Get
                Return _parameters
            End Get
        End Property

        Protected Overrides ReadOnly Property DbParameterCollection As DbParameterCollection
            Get
                Return _parameters
            End Get
        End Property

        Public Shadows Function CreateParameter() As SqlParameter
            Return New SqlParameter
        End Function

        Protected Overrides Function CreateDbParameter() As DbParameter
            Return New SqlParameter
        End Function

        ''' <summary>
        ''' Does nothing, so a running command is not stopped. SqlClient's Cancel asks the server to
        ''' end the command.
        ''' </summary>
        Public Overrides Sub Cancel()
        End Sub

        ''' <summary>
        ''' Does nothing here, unlike SqlClient, which prepares the statement on the server.
        ''' </summary>
        Public Overrides Sub Prepare()
        End Sub

        Public Function Clone() As Object Implements ICloneable.Clone
            Dim copy As New SqlCommand(_commandText, _connection, _transaction) With {.CommandTimeout = CommandTimeout, .CommandType = CommandType}
            For Each p As SqlParameter In _parameters
                ' The copy keeps only the name, direction, value, size and a non-NVarChar type;
                ' IsNullable, Precision, Scale and SourceColumn start fresh. SqlClient's Clone
                ' copies each parameter whole. A type explicitly set to NVarChar also comes back
                ' as unset, so the copy's value goes untyped to Npgsql.
                copy.Parameters.Add(New SqlParameter With {.ParameterName = p.ParameterName, .Direction = p.Direction, .Value = p.Value, .Size = p.Size})
                If p.SqlDbType <> SqlDbType.NVarChar Then copy.Parameters(copy.Parameters.Count - 1).SqlDbType = p.SqlDbType
            Next
            Return copy
        End Function

        ''' <summary>The procedure's name as PostgreSQL knows it: no dbo. schema, no brackets, lower case.</summary>
        Friend ReadOnly Property ProcName As String
            Get
                If CommandType <> CommandType.StoredProcedure Then Return Nothing
                Return Regex.Replace(_commandText.Trim, "^\[?dbo\]?\.", "", RegexOptions.IgnoreCase).Replace("[", "").Replace("]", "")
            End Get
        End Property

        Private Function BuildCommand() As NpgsqlCommand
            ' The message names ExecuteNonQuery whichever method was called; SqlClient names the
            ' calling method.
            If _connection Is Nothing Then Throw New InvalidOperationException("ExecuteNonQuery: Connection property has not been initialized.")
            Dim cmd As NpgsqlCommand = _connection.Npg.CreateCommand
            cmd.CommandTimeout = CommandTimeout
            ' With no Transaction set, a command on a connection inside a transaction simply runs
            ' in it; SqlClient throws InvalidOperationException then. A Transaction that belongs
            ' to another connection is not checked either.
            If _transaction IsNot Nothing Then cmd.Transaction = _transaction.Npg
            If CommandType = CommandType.StoredProcedure Then
                Dim args As New List(Of String)
                For i As Integer = 0 To _parameters.Count - 1
                    Dim p As SqlParameter = _parameters(i)
                    If p.Direction = ParameterDirection.ReturnValue Then Continue For
                    args.Add($"p_{p.BareName.ToLowerInvariant} => @p{i}")
                    cmd.Parameters.Add(p.ToNpgsql($"p{i}"))
                Next
                cmd.CommandText = $"SELECT * FROM {ProcName.ToLowerInvariant}({String.Join(", ", args)})"
            Else
                cmd.CommandText = TSql.Translate(_commandText)
                For Each p As SqlParameter In _parameters
                    cmd.Parameters.Add(p.ToNpgsql(p.BareName))
                Next
            End If
            Return cmd
        End Function

        ''' <summary>
        ''' Sets each InputOutput, Output and ReturnValue parameter from the row's column of the same
        ''' name; a parameter with no such column keeps its value (a return value becomes 0).
        ''' </summary>
        Friend Sub ReadBackParameters(record As IDataRecord)
            For Each p As SqlParameter In _parameters
                If p.Direction = ParameterDirection.Input Then Continue For
                Dim found As Boolean = False
                If record IsNot Nothing Then
                    For i As Integer = 0 To record.FieldCount - 1
                        If String.Equals(record.GetName(i), p.BareName, StringComparison.OrdinalIgnoreCase) Then
                            p.Value = record.GetValue(i)
                            found = True
                            Exit For
                        End If
                    Next
                End If
                ' SqlClient fills a ReturnValue parameter from the procedure's RETURN statement.
                ' Here it comes only from a column of the same name, else 0.
                If Not found AndAlso p.Direction = ParameterDirection.ReturnValue Then p.Value = 0
            Next
        End Sub

        Public Overrides Function ExecuteNonQuery() As Integer
            Try
                If CommandType = CommandType.Text AndAlso TSql.Backup(Me) Then Return -1
                Using cmd As NpgsqlCommand = BuildCommand()
                    If CommandType <> CommandType.StoredProcedure Then Return cmd.ExecuteNonQuery
                    Using reader As NpgsqlDataReader = cmd.ExecuteReader
                        ReadBackParameters(If(reader.Read, reader, Nothing))
                        While reader.NextResult
                        End While
                    End Using
                    ' A stored procedure always gives -1 here. SqlClient returns the number of
                    ' rows the procedure affected, unless the procedure runs with SET NOCOUNT ON.
                    Return -1
                End Using
            Catch ex As Exception
                Throw SqlException.From(ex, ProcName, _connection)
            End Try
        End Function

        Public Overrides Function ExecuteScalar() As Object
            Using reader As SqlDataReader = ExecuteReader()
                If reader.Read Then Return reader.GetValue(0)
                Return Nothing
            End Using
        End Function

        Public Shadows Function ExecuteReader() As SqlDataReader
            Return ExecuteReader(CommandBehavior.Default)
        End Function

        Public Shadows Function ExecuteReader(behavior As CommandBehavior) As SqlDataReader
            Try
                Return New SqlDataReader(Me, BuildCommand.ExecuteReader(behavior))
            Catch ex As Exception
                Throw SqlException.From(ex, ProcName, _connection)
            End Try
        End Function

        Protected Overrides Function ExecuteDbDataReader(behavior As CommandBehavior) As DbDataReader
            Return ExecuteReader(behavior)
        End Function
    End Class

    ''' <summary>
    ''' The T-SQL that the code sends as text, in its plainest PostgreSQL form: the edition query,
    ''' EXEC of a procedure, BACKUP DATABASE (a pg_dump) and the SQL login statements (a login is a PostgreSQL login role, which is
    ''' its own database user, so CREATE USER has nothing left to do and DROP USER takes the role's login away).
    ''' </summary>
    Friend Module TSql
        Private Const NoOp As String = "SELECT 1 WHERE false"

        Friend Function Translate(sql As String) As String
            Dim s As String = sql.Trim
            If Regex.IsMatch(s, "SERVERPROPERTY\s*\(\s*'edition'\s*\)", RegexOptions.IgnoreCase) Then
                ' The answer is PostgreSQL's version text rather than one of SQL Server's edition
                ' names. A caller that compares the edition with known names will match none of
                ' them.
                Return "SELECT version()::varchar AS ""ServerEdition"""
            End If

            Dim exec = Regex.Match(s, "^EXEC(?:UTE)?\s+(?:\[?dbo\]?\.)?\[?(\w+)\]?\s*(.*)$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            If exec.Success Then
                Dim args As String = Regex.Replace(exec.Groups(2).Value.TrimEnd(";"c), "@(\w+)\s*=", Function(a) $"p_{a.Groups(1).Value.ToLowerInvariant} =>")
                Return $"SELECT * FROM {exec.Groups(1).Value.ToLowerInvariant}({QuoteNames(args)})"
            End If

            s = QuoteNames(s)
            ' The database's default collation compares without regard to case.
            s = Regex.Replace(s, "\s+COLLATE\s+DATABASE_DEFAULT\s*(=|LIKE\b)", " ILIKE", RegexOptions.IgnoreCase)
            s = Regex.Replace(s, "\s+COLLATE\s+DATABASE_DEFAULT", "", RegexOptions.IgnoreCase)
            s = Regex.Replace(s, "\bsys\.sql_logins\b", "(SELECT rolname AS name, CASE WHEN rolcanlogin THEN 0 ELSE 1 END AS is_disabled, 1 AS is_policy_checked, 'SQL_LOGIN' AS type_desc FROM pg_roles) AS sql_logins", RegexOptions.IgnoreCase)
            s = Regex.Replace(s, "\bsys\.database_principals\b", "(SELECT rolname AS name FROM pg_roles) AS database_principals", RegexOptions.IgnoreCase)

            Dim m = Regex.Match(s, "^CREATE\s+LOGIN\s+(""[^""]*""|\w+)\s+WITH\s+PASSWORD\s*=\s*('(?:[^']|'')*')", RegexOptions.IgnoreCase)
            If m.Success Then Return $"CREATE ROLE {m.Groups(1).Value} LOGIN PASSWORD {m.Groups(2).Value}"
            m = Regex.Match(s, "^ALTER\s+LOGIN\s+(""[^""]*""|\w+)\s+WITH\s+PASSWORD\s*=\s*('(?:[^']|'')*')", RegexOptions.IgnoreCase)
            If m.Success Then Return $"ALTER ROLE {m.Groups(1).Value} PASSWORD {m.Groups(2).Value}"
            If Regex.IsMatch(s, "^ALTER\s+LOGIN\s+\S+\s+WITH\s+CHECK_POLICY", RegexOptions.IgnoreCase) Then Return NoOp
            m = Regex.Match(s, "^ALTER\s+LOGIN\s+(""[^""]*""|\w+)\s+DISABLE", RegexOptions.IgnoreCase)
            If m.Success Then Return $"ALTER ROLE {m.Groups(1).Value} NOLOGIN"
            m = Regex.Match(s, "^DROP\s+LOGIN\s+(""[^""]*""|\w+)", RegexOptions.IgnoreCase)
            If m.Success Then Return $"DROP ROLE IF EXISTS {m.Groups(1).Value}"
            m = Regex.Match(s, "^DROP\s+USER\s+(""[^""]*""|\w+)\s*$", RegexOptions.IgnoreCase)
            If m.Success Then Return $"ALTER ROLE {m.Groups(1).Value} NOLOGIN"
            If Regex.IsMatch(s, "^(CREATE|DROP)\s+USER\s", RegexOptions.IgnoreCase) Then Return NoOp
            Return s
        End Function

        ''' <summary>
        ''' BACKUP DATABASE [name] TO DISK = @File (or 'file'): pg_dump of that database into the named
        ''' file (the connected database when the name is the one the connection string gives). False
        ''' for any other statement; pg_dump's error is thrown.
        ''' </summary>
        Friend Function Backup(command As SqlCommand) As Boolean
            Dim m = Regex.Match(command.CommandText.Trim, "^BACKUP\s+DATABASE\s+(?:\[([^\]]*)\]|(\w+))\s+TO\s+DISK\s*=\s*(?:@(\w+)|'((?:[^']|'')*)')", RegexOptions.IgnoreCase)
            If Not m.Success Then Return False
            Dim named As String = Regex.Match(command.Connection.ConnectionString, "(?:Initial Catalog|Database)\s*=\s*([^;]*)", RegexOptions.IgnoreCase).Groups(1).Value.Trim
            Dim target As New NpgsqlConnectionStringBuilder(SqlConnection.ToNpgsql(command.Connection.ConnectionString, ""))
            Dim database As String = If(m.Groups(1).Success, m.Groups(1).Value, m.Groups(2).Value)
            If Not String.Equals(database, named, StringComparison.OrdinalIgnoreCase) Then target.Database = database
            Dim fileName As String = If(m.Groups(3).Success, CStr(command.Parameters("@" & m.Groups(3).Value).Value), m.Groups(4).Value.Replace("''", "'"))
            ' pg_dump writes its plain SQL output on the machine running this code. SQL Server
            ' writes a native backup on the server's own disk, so here the path is resolved on a
            ' different machine and the file is in another format.
            Dim info As New ProcessStartInfo("pg_dump", $"--host={target.Host} --port={target.Port} --username=""{target.Username}"" --file=""{fileName}"" ""{target.Database}""") With {
                .UseShellExecute = False, .RedirectStandardError = True}
            info.EnvironmentVariables("PGPASSWORD") = target.Password
            Using dump As Process = Process.Start(info)
                Dim errorText As String = dump.StandardError.ReadToEnd
                dump.WaitForExit()
                If dump.ExitCode <> 0 Then Throw New InvalidOperationException($"BACKUP DATABASE failed: {errorText.Trim}")
            End Using
            Return True
        End Function

        ' [name] becomes "name" and N'text' becomes 'text', outside string literals.
        Private Function QuoteNames(s As String) As String
            Return Regex.Replace(s, "('(?:[^']|'')*')|\[([^\]]*)\]|\bN(?=')", Function(m)
                                                                                   If m.Groups(1).Success Then Return m.Value
                                                                                   If m.Groups(2).Success Then Return $"""{m.Groups(2).Value.Replace("""", """""")}"""
                                                                                   Return ""
                                                                               End Function)
        End Function
    End Module

#End Region

#Region "Readers and adapters"

    Public NotInheritable Class SqlDataReader
        Inherits DbDataReader

        Private ReadOnly _command As SqlCommand
        Private ReadOnly _reader As NpgsqlDataReader
        Private _isFirstRowRead As Boolean

        Friend Sub New(command As SqlCommand, reader As NpgsqlDataReader)
            _command = command
            _reader = reader
        End Sub

        Public Overrides Function Read() As Boolean
            Try
                Dim hasRow As Boolean = _reader.Read
                If hasRow AndAlso Not _isFirstRowRead Then
                    _isFirstRowRead = True
                    ' Output parameters are set as soon as the first row is read, while SqlClient
                    ' fills them only after the reader is closed. When no row comes back they keep
                    ' their values here, and a ReturnValue is not set to 0.
                    _command.ReadBackParameters(_reader)
                End If
                Return hasRow
            Catch ex As Exception
                Throw SqlException.From(ex, _command.ProcName, _command.Connection)
            End Try
        End Function

        Public Overrides Function NextResult() As Boolean
            Try
                Return _reader.NextResult
            Catch ex As Exception
                Throw SqlException.From(ex, _command.ProcName, _command.Connection)
            End Try
        End Function

        Public Overrides Sub Close()
            _reader.Close()
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then _reader.Dispose()
            MyBase.Dispose(disposing)
        End Sub

        Public Overrides ReadOnly Property Depth As Integer
            Get
                Return _reader.Depth
            End Get
        End Property

        Public Overrides ReadOnly Property FieldCount As Integer
            Get
                Return _reader.FieldCount
            End Get
        End Property

        Public Overrides ReadOnly Property HasRows As Boolean
            Get
                Return _reader.HasRows
            End Get
        End Property

        Public Overrides ReadOnly Property IsClosed As Boolean
            Get
                Return _reader.IsClosed
            End Get
        End Property

        Public Overrides ReadOnly Property RecordsAffected As Integer
            Get
                Return _reader.RecordsAffected
            End Get
        End Property

        Default Public Overrides ReadOnly Property Item(ordinal As Integer) As Object
            Get
                Return _reader(ordinal)
            End Get
        End Property

        Default Public Overrides ReadOnly Property Item(name As String) As Object
            Get
                Return _reader(name)
            End Get
        End Property

        Public Overrides Function GetBoolean(ordinal As Integer) As Boolean
            Return _reader.GetBoolean(ordinal)
        End Function

        Public Overrides Function GetByte(ordinal As Integer) As Byte
            Return _reader.GetByte(ordinal)
        End Function

        Public Overrides Function GetBytes(ordinal As Integer, dataOffset As Long, buffer() As Byte, bufferOffset As Integer, length As Integer) As Long
            Return _reader.GetBytes(ordinal, dataOffset, buffer, bufferOffset, length)
        End Function

        Public Overrides Function GetChar(ordinal As Integer) As Char
            Return _reader.GetChar(ordinal)
        End Function

        Public Overrides Function GetChars(ordinal As Integer, dataOffset As Long, buffer() As Char, bufferOffset As Integer, length As Integer) As Long
            Return _reader.GetChars(ordinal, dataOffset, buffer, bufferOffset, length)
        End Function

        Public Overrides Function GetDataTypeName(ordinal As Integer) As String
            Return _reader.GetDataTypeName(ordinal)
        End Function

        Public Overrides Function GetDateTime(ordinal As Integer) As Date
            Return _reader.GetDateTime(ordinal)
        End Function

        Public Overrides Function GetDecimal(ordinal As Integer) As Decimal
            Return _reader.GetDecimal(ordinal)
        End Function

        Public Overrides Function GetDouble(ordinal As Integer) As Double
            Return _reader.GetDouble(ordinal)
        End Function

        Public Overrides Function GetEnumerator() As IEnumerator
            Return New DbEnumerator(Me)
        End Function

        Public Overrides Function GetFieldType(ordinal As Integer) As Type
            Return _reader.GetFieldType(ordinal)
        End Function

        Public Overrides Function GetFloat(ordinal As Integer) As Single
            Return _reader.GetFloat(ordinal)
        End Function

        Public Overrides Function GetGuid(ordinal As Integer) As Guid
            Return _reader.GetGuid(ordinal)
        End Function

        Public Overrides Function GetInt16(ordinal As Integer) As Short
            Return _reader.GetInt16(ordinal)
        End Function

        Public Overrides Function GetInt32(ordinal As Integer) As Integer
            Return _reader.GetInt32(ordinal)
        End Function

        Public Overrides Function GetInt64(ordinal As Integer) As Long
            Return _reader.GetInt64(ordinal)
        End Function

        ''' <summary>
        ''' PostgreSQL folds unquoted names to lower case; columns come back in upper case, the way
        ''' the data layer's Fields modules name them.
        ''' </summary>
        Public Overrides Function GetName(ordinal As Integer) As String
            Return _reader.GetName(ordinal).ToUpperInvariant
        End Function

        Public Overrides Function GetOrdinal(name As String) As Integer
            Return _reader.GetOrdinal(name)
        End Function

        Public Overrides Function GetSchemaTable() As DataTable
            Return _reader.GetSchemaTable
        End Function

        Public Overrides Function GetString(ordinal As Integer) As String
            Return _reader.GetString(ordinal)
        End Function

        Public Overrides Function GetValue(ordinal As Integer) As Object
            Return _reader.GetValue(ordinal)
        End Function

        Public Overrides Function GetValues(values() As Object) As Integer
            Return _reader.GetValues(values)
        End Function

        Public Overrides Function IsDBNull(ordinal As Integer) As Boolean
            Return _reader.IsDBNull(ordinal)
        End Function
    End Class

    Public NotInheritable Class SqlDataAdapter
        Inherits DbDataAdapter

        Public Sub New()
        End Sub

        Public Sub New(selectCommand As SqlCommand)
            Me.SelectCommand = selectCommand
        End Sub

        Public Sub New(selectCommandText As String, selectConnection As SqlConnection)
            SelectCommand = New SqlCommand(selectCommandText, selectConnection)
        End Sub

        Public Sub New(selectCommandText As String, selectConnectionString As String)
            SelectCommand = New SqlCommand(selectCommandText, New SqlConnection(selectConnectionString))
        End Sub

        Public Shadows Property SelectCommand As SqlCommand
            Get
                Return DirectCast(MyBase.SelectCommand, SqlCommand)
            End Get
            Set(value As SqlCommand)
                MyBase.SelectCommand = value
            End Set
        End Property
    End Class

#End Region

#Region "Bulk copy"

    <Flags>
    Public Enum SqlBulkCopyOptions
        [Default] = 0
        KeepIdentity = 1
        CheckConstraints = 2
        TableLock = 4
        KeepNulls = 8
        FireTriggers = 16
        UseInternalTransaction = 32
        AllowEncryptedValueModifications = 64
    End Enum

    Public NotInheritable Class SqlBulkCopyColumnMapping
        Public Property SourceColumn As String
        Public Property DestinationColumn As String

        Public Sub New(sourceColumn As String, destinationColumn As String)
            Me.SourceColumn = sourceColumn
            Me.DestinationColumn = destinationColumn
        End Sub
    End Class

    Public NotInheritable Class SqlBulkCopyColumnMappingCollection
        Inherits CollectionBase

        Public Function Add(sourceColumn As String, destinationColumn As String) As SqlBulkCopyColumnMapping
            Return Add(New SqlBulkCopyColumnMapping(sourceColumn, destinationColumn))
        End Function

        Public Function Add(mapping As SqlBulkCopyColumnMapping) As SqlBulkCopyColumnMapping
            List.Add(mapping)
            Return mapping
        End Function

        Default Public ReadOnly Property Item(index As Integer) As SqlBulkCopyColumnMapping
            Get
                Return DirectCast(List(index), SqlBulkCopyColumnMapping)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Inserts a DataTable's rows into a table row by row, mapping columns by name (by the source
    ''' column names when there are no mappings). Values go as untyped text, so PostgreSQL converts
    ''' them to each column's type; with UseInternalTransaction the whole load commits or fails
    ''' together.
    ''' </summary>
    Public NotInheritable Class SqlBulkCopy
        Implements IDisposable

        Private ReadOnly _connection As SqlConnection
        Private ReadOnly _isOwnConnection As Boolean
        Private ReadOnly _options As SqlBulkCopyOptions

        Public Property DestinationTableName As String
        Public Property BulkCopyTimeout As Integer = 30
        Public Property BatchSize As Integer
        Public ReadOnly Property ColumnMappings As New SqlBulkCopyColumnMappingCollection

        Public Sub New(connection As SqlConnection)
            _connection = connection
        End Sub

        Public Sub New(connectionString As String)
            Me.New(connectionString, SqlBulkCopyOptions.Default)
        End Sub

        Public Sub New(connectionString As String, copyOptions As SqlBulkCopyOptions)
            _connection = New SqlConnection(connectionString)
            _isOwnConnection = True
            _options = copyOptions
        End Sub

        Public Sub WriteToServer(table As DataTable)
            Dim mappings As New List(Of SqlBulkCopyColumnMapping)
            For Each m As SqlBulkCopyColumnMapping In ColumnMappings
                mappings.Add(m)
            Next
            ' With no mappings, SqlClient matches source and destination columns by position. Here
            ' they match by source column name, so the destination table needs columns of those
            ' same names.
            If mappings.Count = 0 Then
                For Each c As DataColumn In table.Columns
                    mappings.Add(New SqlBulkCopyColumnMapping(c.ColumnName, c.ColumnName))
                Next
            End If
            Dim target As String = Regex.Replace(DestinationTableName.Trim, "^\[?dbo\]?\.", "", RegexOptions.IgnoreCase).Replace("[", "").Replace("]", "")
            Dim sql As String = $"INSERT INTO {target} ({String.Join(", ", mappings.Select(Function(m) m.DestinationColumn))}) VALUES ({String.Join(", ", mappings.Select(Function(m, i) $"@c{i}"))})"

            Dim wasClosed As Boolean = _connection.State <> ConnectionState.Open
            If wasClosed Then _connection.Open()
            Dim transaction As NpgsqlTransaction = Nothing
            Try
                If (_options And SqlBulkCopyOptions.UseInternalTransaction) <> 0 Then transaction = _connection.Npg.BeginTransaction
                For Each row As DataRow In table.Rows
                    If row.RowState = DataRowState.Deleted Then Continue For
                    Using cmd As New NpgsqlCommand(sql, _connection.Npg, transaction)
                        ' BulkCopyTimeout applies to each row's INSERT, not to the whole load as
                        ' in SqlClient. BatchSize is not read anywhere.
                        cmd.CommandTimeout = BulkCopyTimeout
                        For i As Integer = 0 To mappings.Count - 1
                            ' Each row goes in through an ordinary INSERT, so check constraints
                            ' and triggers always run and a null is stored as null. SqlClient's
                            ' bulk copy skips check constraints and triggers unless
                            ' CheckConstraints or FireTriggers is set. Without KeepNulls it also
                            ' gives a null column its default. UseInternalTransaction is the only
                            ' option this class reads.
                            cmd.Parameters.Add(New NpgsqlParameter($"c{i}", NpgsqlDbType.Unknown) With {.Value = AsText(row(mappings(i).SourceColumn))})
                        Next
                        cmd.ExecuteNonQuery()
                    End Using
                Next
                transaction?.Commit()
            Catch ex As Exception
                Try
                    transaction?.Rollback()
                Catch
                End Try
                Throw SqlException.From(ex, Nothing, _connection)
            Finally
                If wasClosed Then _connection.Close()
            End Try
        End Sub

        Private Shared Function AsText(value As Object) As Object
            If value Is Nothing OrElse value Is DBNull.Value Then Return DBNull.Value
            If TypeOf value Is Date Then Return DirectCast(value, Date).ToString("yyyy-MM-dd HH:mm:ss.fff", CultureInfo.InvariantCulture)
            If TypeOf value Is Boolean Then Return If(CBool(value), "true", "false")
            Return Convert.ToString(value, CultureInfo.InvariantCulture)
        End Function

        Public Sub Close()
            If _isOwnConnection Then _connection.Close()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            If _isOwnConnection Then _connection.Dispose()
        End Sub
    End Class

#End Region

End Namespace
