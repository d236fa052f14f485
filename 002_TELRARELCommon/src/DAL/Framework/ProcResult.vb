Imports TELRAREL.Common.DAL.Constants
Imports TELRAREL.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Framework
''' <summary>
''' The result of a save, delete or process procedure (or of a raw SQL command). It has no data
''' table; its error, logging and timer rules are those of CacheItem.Finalise.
''' </summary>
Public Class ProcResult

#Region "Generally Populated Properties"

    Private Property ErrorNumber As Integer?
    Private Property ErrorType As Enums.ErrorType
    Private Property ErrorTypeName As String
    Private Property ExecutionTime As Integer?

    Private Property ErrorText As String
    Public Property ProcName As String
    Public Property RootName As String
    Public Property Parameters As List(Of SqlParameter)
    Public Property ProcType As Enums.ProcType

    ''' <summary>
    ''' A raw command (AppDBService.ExecuteSqlCommand) instead of a procedure.
    ''' </summary>
    Public Property CommandText As String
    Public Property IsHideParameterText As Boolean

    ''' <summary>
    ''' The procedure's output value, e.g. the new ID of an insert.
    ''' </summary>
    Public Property ReturnValue As Integer?

    ''' <summary>
    ''' Server messages (PRINT / RAISE NOTICE) collected during the call.
    ''' </summary>
    Public Property Information As Text.StringBuilder

#End Region

#Region "Generally Determined Properties"

    ''' <summary>
    ''' A raw command takes precedence. DAL errors are reported under RootName.ProcType, and all
    ''' other events under the procedure name.
    ''' </summary>
    Private ReadOnly Property EventName As String
        Get
            If CommandText IsNot Nothing Then
                Return $"Execute SQL Command"
            ElseIf ErrorType = Enums.ErrorType.DALError OrElse ErrorType = Enums.ErrorType.DALValidation OrElse ErrorType = Enums.ErrorType.MissingWebUID Then
                Return $"{RootName}.{ProcTypeName}"
            Else
                Return ProcName
            End If
        End Get
    End Property

    Private ReadOnly Property ProcTypeName As String
        Get
            Select Case ProcType
                Case Enums.ProcType.SAVE : Return "Save"
                Case Enums.ProcType.DELETE : Return "Delete"
                Case Enums.ProcType.PROCESS : Return "Process"
                Case Else : Return "Execute"
            End Select
        End Get
    End Property

    ''' <summary>
    ''' A hidden command (it may hold a password) is never shown. A command is returned verbatim;
    ''' otherwise this is a readable EXEC line built from ProcName and Parameters.
    ''' </summary>
    Public ReadOnly Property ParameterText As String
        Get
            If IsHideParameterText Then
                Return Nothing
            ElseIf CommandText IsNot Nothing Then
                Return CommandText
            Else
                Return Helpers.ParameterHelper.ParameterText(ProcName, Parameters)
            End If
        End Get
    End Property

#End Region

#Region "Generally Derived Properties"

    Public ReadOnly Property ErrorMessage As String
        Get
            Return ErrorText
        End Get
    End Property

    Public ReadOnly Property ExtendedErrorMessage As String
        Get
            Return $"An error occurred while executing '{EventName}':{vbCrLf}{vbCrLf}{ErrorTypeName}: {ErrorText}"
        End Get
    End Property

    ''' <summary>
    ''' Validation text is shown as it is, under the validation prefix. A timeout comes next, then
    ''' the missing-procedure text; any other failure includes the raw error text.
    ''' </summary>
    Public Function UserErrorMessage(Optional customErrorPrefix As String = Nothing, Optional customValidationPrefix As String = Nothing) As String
        If Not IsNotValidation Then
            If customValidationPrefix IsNot Nothing Then
                Return $"{customValidationPrefix}:{vbCrLf}{vbCrLf}{ErrorText}"
            End If
            Return ErrorText
        End If
        Dim errorPrefix As String = If(customErrorPrefix, $"An error occurred while saving data")
        If ErrorType = Enums.ErrorType.SQLTimeout Then
            Return $"{errorPrefix}:{vbCrLf}{vbCrLf}* '{ProcName}' timed out"
        ElseIf IsProcedureNotFound Then
            Return $"{errorPrefix}:{vbCrLf}{vbCrLf}* Stored procedure '{ProcName}' could not be found"
        Else
            Return $"{errorPrefix}:{vbCrLf}{vbCrLf}* '{EventName}' failed to execute{vbCrLf}{vbCrLf}{ErrorText}"
        End If
    End Function

    ''' <summary>
    ''' Every error branch in Finalise sets ErrorNumber, using -1 when there is no source number.
    ''' </summary>
    Public ReadOnly Property Success As Boolean
        Get
            Return Not ErrorNumber.HasValue
        End Get
    End Property

    Public ReadOnly Property IsProcedureNotFound As Boolean
        Get
            Return ErrorNumber.Equals(2812) OrElse (ErrorText IsNot Nothing AndAlso ErrorText.StartsWith("Could not find stored procedure"))
        End Get
    End Property

    ''' <summary>
    ''' False for an SQL validation (error 50000 with a leading "*") and for a DAL validation
    ''' (a message given to Finalise, such as a failed role or row security check); True for every
    ''' other failure, and for success.
    ''' </summary>
    Public ReadOnly Property IsNotValidation As Boolean
        Get
            Return Not (ErrorType = Enums.ErrorType.SQLValidation OrElse ErrorType = Enums.ErrorType.DALValidation)
        End Get
    End Property

    Public ReadOnly Property IsValidation As Boolean
        Get
            Return Not IsNotValidation
        End Get
    End Property

    ''' <summary>
    ''' The procedures raise "* ... changed / deleted by another user" when the row no longer
    ''' matches what the screen loaded.
    ''' </summary>
    Public ReadOnly Property HasRowVersionValidation As Boolean
        Get
            Return ErrorType = Enums.ErrorType.SQLValidation AndAlso ErrorText IsNot Nothing AndAlso ErrorText.IndexOf("by another user", StringComparison.OrdinalIgnoreCase) >= 0
        End Get
    End Property

    Public ReadOnly Property HasInformation As Boolean
        Get
            Return Information IsNot Nothing AndAlso Information.Length > 0
        End Get
    End Property

    Public ReadOnly Property InformationString As String
        Get
            Return If(Information?.ToString.TrimEnd(ControlChars.Cr, ControlChars.Lf), "")
        End Get
    End Property

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Precedence is SQL exception, then exception, then message, then missing WebUID (the row
    ''' security flag). Errors are logged in full; successful calls are logged as Trace.
    ''' </summary>
    Friend Sub Finalise(Optional webUserName As String = Nothing,
        Optional startTimer As Long? = Nothing,
        Optional errorMessage As String = Nothing,
        Optional exception As Exception = Nothing,
        Optional sqlException As SqlException = Nothing,
        Optional isSecurityError As Boolean = False)

        If sqlException IsNot Nothing Then
            ErrorText = sqlException.Message
            ErrorNumber = sqlException.Number

            ' Error 50000 is the user-raised error number, and a leading "*" marks it as
            ' validation. Number -2 is treated as a timeout.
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

            ErrorTypeName = "DAL Error"
            ErrorType = Enums.ErrorType.DALError
        ElseIf errorMessage IsNot Nothing Then
            ErrorText = errorMessage
            ErrorNumber = -1

            ErrorTypeName = "DAL Validation"
            ErrorType = Enums.ErrorType.DALValidation
        ElseIf isSecurityError Then
            ErrorText = "Access Denied"
            ErrorNumber = -1

            ErrorTypeName = "Missing WebUID"
            ErrorType = Enums.ErrorType.MissingWebUID
        End If
        ' startTimer holds DateTime ticks, e.g. 5,000,000 ticks elapsed gives 500 ms.
        If startTimer.HasValue Then
            ExecutionTime = CInt(TimeSpan.FromTicks(DateTime.Now.Ticks - Convert.ToInt64(startTimer)).TotalMilliseconds)
        End If
        If ErrorNumber.HasValue Then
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
        Else
            TELRAREL.Common.Helpers.GeneralHelpers.LogError(If(ProcName, EventName), Enums.ErrorType.Trace,
                Nothing, Nothing, Nothing, Nothing, Nothing,
                Nothing,
                ExecutionTime,
                ParameterText,
                webUserName,
                Nothing, Nothing, Nothing)
        End If
    End Sub

#End Region

End Class
End Namespace
