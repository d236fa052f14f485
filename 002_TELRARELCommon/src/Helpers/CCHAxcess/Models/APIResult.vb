' Eight read-only result types share one shape: a generic set that carries a Result of type T, and
' a non-generic set for calls with no payload. Each set has a success, warning, error and
' critical-error class. Every property is a read-only auto-property, so the flags and message are
' fixed once the constructor has run. Callers tell the cases apart by IsWarning, IsCriticalError
' and IsError rather than by type. In every class IsError only checks for a non-empty message, so
' warnings and critical errors with a message also report IsError as True.
Namespace Helpers.CCHAxcess.Models
    ''' <summary>
    ''' Only this class fills Result. Its ErrorMessage stays Nothing, so IsError, IsWarning and
    ''' IsCriticalError all read False.
    ''' </summary>
    Public Class APISuccess(Of T)
        Implements IAPIResult(Of T)

        Public ReadOnly Property Result() As T Implements IAPIResult(Of T).Result

        Public ReadOnly Property ErrorMessage() As String Implements IAPIResult(Of T).ErrorMessage
        Public ReadOnly Property IsCriticalError() As Boolean Implements IAPIResult(Of T).IsCriticalError
        Public ReadOnly Property IsWarning() As Boolean Implements IAPIResult(Of T).IsWarning
        Public ReadOnly Property IsError() As Boolean Implements IAPIResult(Of T).IsError
            Get
                Return Not String.IsNullOrEmpty(ErrorMessage)
            End Get
        End Property

        Public Sub New(result As T)
            ' Assigning the backing field _Result is how a read-only auto-property gets its value
            ' outside its declaration.
            _Result = result
        End Sub
    End Class

    ''' <summary>
    ''' Carries a message but no payload, so Result keeps the default of T: Nothing for reference
    ''' types and the zero value for value types.
    ''' </summary>
    Public Class APIWarning(Of T)
        Implements IAPIResult(Of T)

        Public ReadOnly Property Result() As T Implements IAPIResult(Of T).Result

        Public ReadOnly Property ErrorMessage() As String Implements IAPIResult(Of T).ErrorMessage
        Public ReadOnly Property IsCriticalError() As Boolean Implements IAPIResult(Of T).IsCriticalError
        Public ReadOnly Property IsWarning As Boolean Implements IAPIResult(Of T).IsWarning
        Public ReadOnly Property IsError() As Boolean Implements IAPIResult(Of T).IsError
            Get
                ' A warning with a message therefore also counts as an error here; an empty or
                ' Nothing message makes this False while IsWarning stays True.
                Return Not String.IsNullOrEmpty(ErrorMessage)
            End Get
        End Property

        Public Sub New(errorMessage As String)
            _ErrorMessage = errorMessage
            _IsWarning = True
        End Sub
    End Class

    ''' <summary>
    ''' Neither IsWarning nor IsCriticalError is set, so an error differs from a warning only by
    ''' that flag, and Result is left at its default.
    ''' </summary>
    Public Class APIError(Of T)
        Implements IAPIResult(Of T)

        Public ReadOnly Property Result() As T Implements IAPIResult(Of T).Result

        Public ReadOnly Property ErrorMessage() As String Implements IAPIResult(Of T).ErrorMessage
        Public ReadOnly Property IsCriticalError() As Boolean Implements IAPIResult(Of T).IsCriticalError
        Public ReadOnly Property IsWarning As Boolean Implements IAPIResult(Of T).IsWarning
        Public ReadOnly Property IsError() As Boolean Implements IAPIResult(Of T).IsError
            Get
                Return Not String.IsNullOrEmpty(ErrorMessage)
            End Get
        End Property

        Public Sub New(errorMessage As String)
            _ErrorMessage = errorMessage
        End Sub
    End Class

    ''' <summary>
    ''' Same as APIError, except that IsCriticalError is True; IsWarning stays False.
    ''' </summary>
    Public Class APICriticalError(Of T)
        Implements IAPIResult(Of T)

        Public ReadOnly Property Result() As T Implements IAPIResult(Of T).Result

        Public ReadOnly Property ErrorMessage() As String Implements IAPIResult(Of T).ErrorMessage
        Public ReadOnly Property IsCriticalError() As Boolean Implements IAPIResult(Of T).IsCriticalError
        Public ReadOnly Property IsWarning As Boolean Implements IAPIResult(Of T).IsWarning
        Public ReadOnly Property IsError() As Boolean Implements IAPIResult(Of T).IsError
            Get
                Return Not String.IsNullOrEmpty(ErrorMessage)
            End Get
        End Property

        Public Sub New(errorMessage As String)
            _ErrorMessage = errorMessage
            _IsCriticalError = True
        End Sub
    End Class


    ''' <summary>
    ''' The non-generic success has no message and no payload, so every flag, IsError included, is
    ''' False.
    ''' </summary>
    Public Class APISuccess
        Implements IAPIResult

        Public ReadOnly Property ErrorMessage() As String Implements IAPIResult.ErrorMessage
        Public ReadOnly Property IsCriticalError() As Boolean Implements IAPIResult.IsCriticalError
        Public ReadOnly Property IsWarning As Boolean Implements IAPIResult.IsWarning
        Public ReadOnly Property IsError() As Boolean Implements IAPIResult.IsError
            Get
                Return Not String.IsNullOrEmpty(ErrorMessage)
            End Get
        End Property

        ''' <summary>
        ''' An explicit empty constructor; nothing is set because all the defaults already describe
        ''' a success.
        ''' </summary>
        Public Sub New()
        End Sub
    End Class

    Public Class APIWarning
        Implements IAPIResult

        Public ReadOnly Property ErrorMessage() As String Implements IAPIResult.ErrorMessage
        Public ReadOnly Property IsCriticalError() As Boolean Implements IAPIResult.IsCriticalError
        Public ReadOnly Property IsWarning As Boolean Implements IAPIResult.IsWarning
        Public ReadOnly Property IsError() As Boolean Implements IAPIResult.IsError
            Get
                Return Not String.IsNullOrEmpty(ErrorMessage)
            End Get
        End Property

        ''' <summary>
        ''' As in the generic warning, IsError follows the message, so passing Nothing or an empty
        ''' string gives a warning whose IsError is False.
        ''' </summary>
        Public Sub New(errorMessage As String)
            _ErrorMessage = errorMessage
            _IsWarning = True
        End Sub
    End Class

    Public Class APIError
        Implements IAPIResult

        Public ReadOnly Property ErrorMessage() As String Implements IAPIResult.ErrorMessage
        Public ReadOnly Property IsCriticalError() As Boolean Implements IAPIResult.IsCriticalError
        Public ReadOnly Property IsWarning As Boolean Implements IAPIResult.IsWarning
        Public ReadOnly Property IsError() As Boolean Implements IAPIResult.IsError
            Get
                Return Not String.IsNullOrEmpty(ErrorMessage)
            End Get
        End Property

        Public Sub New(errorMessage As String)
            _ErrorMessage = errorMessage
        End Sub
    End Class

    Public Class APICriticalError
        Implements IAPIResult

        Public ReadOnly Property ErrorMessage() As String Implements IAPIResult.ErrorMessage
        Public ReadOnly Property IsCriticalError() As Boolean Implements IAPIResult.IsCriticalError
        Public ReadOnly Property IsWarning As Boolean Implements IAPIResult.IsWarning
        Public ReadOnly Property IsError() As Boolean Implements IAPIResult.IsError
            Get
                Return Not String.IsNullOrEmpty(ErrorMessage)
            End Get
        End Property

        ''' <summary>
        ''' Only the critical flag is set here; IsWarning remains False.
        ''' </summary>
        Public Sub New(errorMessage As String)
            _ErrorMessage = errorMessage
            _IsCriticalError = True
        End Sub
    End Class
End Namespace
