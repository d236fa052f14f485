' Wraps the outcome of one data request, either a stored-procedure call or a raw select, holding
' the returned table, its cache lifetime and any error. The data layer fills the Friend
' properties, then calls Finalise. Finalise classifies an error from whichever exception or
' message it is given, clears the data, zeroes the cache lifetime, times the call and logs either
' the error or a trace entry. Callers then read Success, Data, the row-count checks and
' GetSingleValue. They build user-facing text from the message members, which all draw on the same
' ProcName, RootDisplayName, ErrorText and EventName state.
Imports TELRAREL.Common.DAL.Constants
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Structures
Imports Microsoft.Data.SqlClient

Namespace DAL.Framework
Partial Public Class CacheItem

#Region "Generally Populated Properties"

    ''' <summary>
    ''' Set only by Finalise, and whether it has a value is what decides Success, so every error
    ''' branch there must assign it.
    ''' </summary>
    Private Property ErrorNumber As Integer?
    Private Property ErrorType As Enums.ErrorType
    Private Property ErrorTypeName As String
    Private Property ExecutionTime As Integer?

    Private Property ErrorText As String
    Friend Property ProcName As String

    Friend Property RootName As String
    Friend Property RootDisplayName As String
    Friend Property SelectCommand As String

    ''' <summary>
    ''' Parameters passed to the procedure, which ParameterText renders as an EXEC statement for
    ''' logs and error text.
    ''' </summary>
    Friend Property Parameters As List(Of SqlParameter)

    ''' <summary>
    ''' A silo's CacheItem gives its filter parameters here (the ones that override them).
    ''' </summary>
    Public Overridable ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Return Nothing
        End Get
    End Property
    Public Overridable ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Return Nothing
        End Get
    End Property

    Friend Property QueryTimeout As Integer

    ''' <summary>
    ''' Rows returned by the call. Every error branch of Finalise sets this to Nothing, so a failed
    ''' item reports zero rows.
    ''' </summary>
    Friend Property MasterData As DataTable
    Public Property IsMaxRows As Boolean
    Public Property MaxRows As Integer?

    Public Property CacheItemID As Long
    Public Property ExpiryDateTime As Date

#End Region

#Region "Generally Determined Properties"

    ''' <summary>
    ''' Names the failing operation in messages and logs. A raw select always wins, DAL errors and
    ''' DAL validation failures use the root name plus '.Get', and everything else uses the
    ''' procedure name.
    ''' </summary>
    Private ReadOnly Property EventName As String
        Get
            If SelectCommand IsNot Nothing Then
                Return $"Execute SQL Select"
            ElseIf ErrorType = Enums.ErrorType.DALError OrElse ErrorType = Enums.ErrorType.DALValidation Then
                Return $"{RootName}.Get"
            Else
                Return ProcName
            End If
        End Get
    End Property

    Public ReadOnly Property ParameterText As String
        Get
            If SelectCommand IsNot Nothing Then
                Return SelectCommand
            Else
                Return Helpers.ParameterHelper.ParameterText(ProcName, Parameters)
            End If
        End Get
    End Property

#End Region

#Region "Generally Derived Properties"

    Public ReadOnly Property ExtendedErrorMessage As String
        Get
            Return $"An error occurred while executing '{EventName}':{vbCrLf}{vbCrLf}{ErrorTypeName}: {ErrorText}"
        End Get
    End Property

    Public Function UserErrorMessage(Optional customErrorPrefix As String = Nothing) As String
        Dim errorPrefix As String = If(customErrorPrefix, $"An error occurred while getting data")
        ' A timeout is reported without ErrorText. The other two branches are chosen by the error
        ' text's prefix, and only the generic one quotes that text in full.
        If ErrorType = Enums.ErrorType.SQLTimeout Then
            Return $"{errorPrefix}:{vbCrLf}{vbCrLf}* '{ProcName}' timed out"
        ElseIf ErrorText.StartsWith("Could not find stored procedure") Then
            Return $"{errorPrefix}:{vbCrLf}{vbCrLf}* Stored procedure '{ProcName}' could not be found"
        Else
            Return $"{errorPrefix}:{vbCrLf}{vbCrLf}* '{EventName}' failed to execute{vbCrLf}{vbCrLf}{ErrorText}"
        End If
    End Function

    Public ReadOnly Property SingleRowDataErrorMessage As String
        Get
            ' An item whose data was cleared by an error also counts as empty here, because
            ' RowCount returns 0 when MasterData is Nothing.
            If IsEmpty Then
                Return $"A data error occurred while getting a single '{RootDisplayName}' record:{vbCrLf}{vbCrLf}* {ProcName} did not return any data"
            Else
                Return $"A data error occurred while getting a single '{RootDisplayName}' record:{vbCrLf}{vbCrLf}* {ProcName} returned multiple records"
            End If
        End Get
    End Property

    Public Function SingleRowUserDataErrorMessage(Optional customErrorPrefix As String = Nothing) As String
        ' With a prefix, the empty case puts the prefix, a blank line and a bullet before the
        ' sentence without adding a colon, while the multiple-row case adds the colon itself.
        If IsEmpty Then
            Return $"{If(customErrorPrefix IsNot Nothing, $"{customErrorPrefix}{vbCrLf}{vbCrLf}* ", "")}The expected '{RootDisplayName}' record could not be found. It may have been deleted by another user."
        Else
            Dim errorPrefix As String = If(customErrorPrefix, $"A data error occurred while getting a single '{RootDisplayName}' record")
            Return $"{errorPrefix}:{vbCrLf}{vbCrLf}* {ProcName} returned multiple records"
        End If
    End Function

    Public ReadOnly Property EmptyDataErrorMessage As String
        Get
            Return $"A data error occurred while getting '{RootDisplayName}' record(s):{vbCrLf}{vbCrLf}* {ProcName} did not return any data"
        End Get
    End Property

    ''' <summary>
    ''' Adds '&lt;prefix&gt;:', a blank line and a bullet only when a prefix is given. Without a
    ''' prefix the result is just the 'No ... could be found' sentence.
    ''' </summary>
    Public Function EmptyUserDataErrorMessage(Optional customErrorPrefix As String = Nothing) As String
        Dim errorMessage As String = ""
        If customErrorPrefix IsNot Nothing Then
            errorMessage &= $"{customErrorPrefix}:{vbCrLf}{vbCrLf}* "
        End If
        errorMessage &= $"No '{RootDisplayName}' record(s) could be found"
        Return errorMessage
    End Function

    Public ReadOnly Property Data As DataTable
        Get
            ' Each read returns a fresh copy, so callers can edit the result without changing what
            ' the item holds. Returns Nothing when there is no data.
            Return MasterData?.Copy ' Immutability
        End Get
    End Property

    Public ReadOnly Property Success As Boolean
        Get
            ' True unless Finalise recorded an error number, whatever MasterData holds.
            Return Not ErrorNumber.HasValue
        End Get
    End Property

    Public ReadOnly Property IsProcedureNotFound As Boolean
        Get
            ' Nullable Equals is False when no error number is set, so a successful item never
            ' reports this.
            Return ErrorNumber.Equals(2812)
        End Get
    End Property

    Public ReadOnly Property RowCount As Integer?
        Get
            ' Never actually returns Nothing. Missing data counts as zero rows, which IsEmpty and
            ' IsSingleRow rely on.
            If MasterData IsNot Nothing AndAlso MasterData.Rows IsNot Nothing Then
                Return MasterData.Rows.Count
            Else
                Return 0
            End If
        End Get
    End Property

    Public ReadOnly Property IsSingleRow As Boolean
        Get
            Return RowCount.Equals(1)
        End Get
    End Property

    Public ReadOnly Property IsEmpty As Boolean
        Get
            Return RowCount.Equals(0)
        End Get
    End Property

    Public Property CacheExpiryMins As Integer?
        Set(value As Integer?)
            ' Setting a value also stamps the absolute expiry from the current clock, e.g. 15 set
            ' at 10:00 gives 10:15. Setting Nothing leaves ExpiryDateTime unchanged. Error
            ' branches of Finalise set 0, so a failed item's expiry is the moment it failed.
            If value.HasValue Then
                ExpiryDateTime = Date.Now.AddMinutes(value.Value)
            End If
            _cacheExpiryMins = value
        End Set
        Get
            Return _cacheExpiryMins
        End Get
    End Property
    Private _cacheExpiryMins As Integer? = Nothing


#End Region

#Region "Public Methods"

    Public Sub New()
        ' Empty
    End Sub
    Public Sub New(data As DataTable)
        MasterData = data
    End Sub
    Public Sub New(data As DataTable,
                   id As Long,
                   cacheExpiryMins As Integer?)

        MasterData = data
        CacheItemID = id
        ' Goes through the property rather than the field so that ExpiryDateTime is computed as
        ' well.
        Me.CacheExpiryMins = cacheExpiryMins
    End Sub

    Public Function GetSingleValue(Of T)(fieldName As String, Optional isValidateSingleRow As Boolean = True) As T
        Try

            ' A failed call throws first, then a row count other than one throws when validation
            ' is on. With validation off, no rows yields Nothing (the default of T), and several
            ' rows yield the first row's value.
            If Not Success Then
                Throw New ScreenDataException(Me, False, False)
            ElseIf isValidateSingleRow AndAlso Not IsSingleRow Then
                Throw New ScreenDataException(Me, True, False)
            ElseIf Not isValidateSingleRow AndAlso MasterData.Rows.Count = 0 Then
                Return Nothing
            End If

            Return MasterData.Rows(0).Field(Of T)(fieldName)
        Catch ex As ScreenDataException
            ' The item's own exceptions pass through unchanged. Only other failures, such as a
            ' missing column or a value that does not convert to T, are wrapped below with the
            ' field name and the call text.
            Throw ex
        Catch ex As Exception
            Throw New ScreenDataException($"An error occurred while getting the value of '{fieldName}':{vbCrLf}{vbCrLf}{ex.Message}", False, False, ex, Me.ParameterText)
        End Try
    End Function

    Friend Sub Finalise(Optional webUserName As String = Nothing, _
        Optional startTimer As Long? = Nothing,
        Optional errorMessage As String = Nothing,
        Optional exception As Exception = Nothing,
        Optional sqlException As SqlException = Nothing,
        Optional isWebUIDRequired As Boolean = False)

        ' Only the first supplied cause is used, in the order SQL exception, general exception,
        ' message, missing WebUID. Each branch sets an error number, clears the data and zeroes
        ' the cache lifetime.
        If sqlException IsNot Nothing Then
            ErrorText = sqlException.Message
            ErrorNumber = sqlException.Number
            CacheExpiryMins = 0
            MasterData = Nothing

            ' A number-50000 error whose message starts with '*' is classed as SQL validation,
            ' number -2 as a timeout, and any other SQL error as a plain SQL exception.
            If sqlException.Number = 50000 AndAlso sqlException.Message.StartsWith("*") Then
                ErrorType = Enums.ErrorType.SQLValidation
                ErrorTypeName = "SQL Validation"
            ElseIf ErrorNumber = -2 Then
                ErrorType = Enums.ErrorType.SQLTimeout
                ErrorTypeName = "SQL Timeout"
            Else
                ErrorType = Enums.ErrorType.SQLException
                ErrorTypeName = "SQL Exception"
            End If
        ElseIf exception IsNot Nothing Then
            ErrorText = exception.Message
            ErrorNumber = exception.HResult
            CacheExpiryMins = 0
            MasterData = Nothing

            ErrorTypeName = "DAL Error"
            ErrorType = Enums.ErrorType.DALError
        ElseIf errorMessage IsNot Nothing Then
            ErrorText = errorMessage
            ' -1 marks failures raised by the DAL itself, which have no server error number, and
            ' still makes Success False.
            ErrorNumber = -1
            CacheExpiryMins = 0
            MasterData = Nothing

            ErrorTypeName = "DAL Validation"
            ErrorType = Enums.ErrorType.DALValidation
        ElseIf isWebUIDRequired Then
            ErrorText = "Access Denied"
            ErrorNumber = -1
            CacheExpiryMins = 0
            MasterData = Nothing

            ErrorTypeName = "Missing WebUID"
            ErrorType = Enums.ErrorType.MissingWebUID
        End If
        If startTimer.HasValue Then
            ' startTimer is read as a tick count taken from DateTime.Now, e.g. a difference of
            ' 12,500,000 ticks gives 1250 ms.
            ExecutionTime = CInt(TimeSpan.FromTicks(DateTime.Now.Ticks - Convert.ToInt64(startTimer)).TotalMilliseconds)
        End If
        ' Errors are logged under EventName except for one named procedure. Successful
        ' stored-procedure calls (not raw selects) are logged as Trace entries with their row
        ' count, again skipping one named procedure.
        If ErrorNumber.HasValue Then
            If ProcName <> "usp_System_GetErrorType" Then
                TELRAREL.Common.Helpers.GeneralHelpers.LogError(
                    EventName, ErrorType,
                    Nothing,
                    ErrorText,
                    Nothing,
                    exception,
                    ErrorNumber,
                    Nothing,
                    ExecutionTime,
                    ParameterText,
                    webUserName,
                    Nothing, Nothing, Nothing)
            End If
        ElseIf SelectCommand Is Nothing Then
            If ProcName <> "usp_Permissions_GetDBUser_ForcedLogOut" Then
                TELRAREL.Common.Helpers.GeneralHelpers.LogError(ProcName, Enums.ErrorType.Trace,
                    Nothing, Nothing, Nothing, Nothing, Nothing,
                    RowCount,
                    ExecutionTime,
                    ParameterText,
                    webUserName,
                    Nothing, Nothing, Nothing)
            End If
        End If
    End Sub

#End Region

End Class
End Namespace
