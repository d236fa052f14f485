Imports TELRAREL.Common.DAL.Framework

Namespace Structures
''' <summary>
''' The result of a helper run by a job or a service (emails, web calls, blob storage, security
''' refresh). A result with no critical error message succeeded; Information carries any text the
''' helper returns (e.g. the current Azure level), ReturnResult / ReturnValue a flag or an ID.
''' </summary>
Public Class JobHelperResult

    Public ReadOnly Property CriticalErrorMessage As String
    Public ReadOnly Property Information As String
    Public ReadOnly Property ReturnResult As Boolean
    Public ReadOnly Property ReturnValue As Integer?
    Public ReadOnly Property Exception As Exception

    Public ReadOnly Property IsCriticalError As Boolean
        Get
            Return CriticalErrorMessage IsNot Nothing
        End Get
    End Property

    Public ReadOnly Property Success As Boolean
        Get
            Return Not IsCriticalError
        End Get
    End Property

    Public ReadOnly Property ExtendedErrorMessage As String
        Get
            Return CriticalErrorMessage
        End Get
    End Property

    Public ReadOnly Property UserErrorMessage As String
        Get
            Return CriticalErrorMessage
        End Get
    End Property

    ''' <summary>
    ''' criticalErrorMessage is an error text (Nothing for success); customErrorPrefix, when given,
    ''' goes before it.
    ''' </summary>
    ' (The parameters are Object so that a call with Nothing in every place reads as the
    ' CacheItem form below: a success.)
    Public Sub New(Optional criticalErrorMessage As Object = Nothing, Optional information As Object = Nothing, Optional returnResult As Boolean = False, Optional returnValue As Object = Nothing, Optional customErrorPrefix As Object = Nothing)
        Me.CriticalErrorMessage = WithPrefix(CStr(customErrorPrefix), CStr(criticalErrorMessage))
        Me.Information = CStr(information)
        Me.ReturnResult = returnResult
        Me.ReturnValue = If(returnValue Is Nothing, Nothing, CType(CInt(returnValue), Integer?))
    End Sub

    ''' <summary>
    ''' A failed lookup, or one without the single row / the rows needed. Nothing (or a successful
    ''' item with neither flag) is a success.
    ''' </summary>
    Public Sub New(cacheItem As CacheItem, Optional isSingleRowDataError As Boolean = False, Optional isEmptyDataError As Boolean = False, Optional customErrorPrefix As String = Nothing, Optional information As String = Nothing)
        If cacheItem IsNot Nothing AndAlso (Not cacheItem.Success OrElse isSingleRowDataError OrElse isEmptyDataError) Then
            CriticalErrorMessage = WithPrefix(customErrorPrefix, CacheItemException.DeveloperMessage(cacheItem, isSingleRowDataError, isEmptyDataError))
        End If
        Me.Information = information
    End Sub

    ''' <summary>
    ''' A failed procedure: validation text is prefixed with customValidationPrefix, any other
    ''' error with customErrorPrefix.
    ''' </summary>
    Public Sub New(procResult As ProcResult, Optional customErrorPrefix As String = Nothing, Optional customValidationPrefix As String = Nothing, Optional information As String = Nothing)
        If procResult IsNot Nothing AndAlso Not procResult.Success Then
            If procResult.IsNotValidation Then
                CriticalErrorMessage = WithPrefix(customErrorPrefix, procResult.ExtendedErrorMessage)
            Else
                CriticalErrorMessage = WithPrefix(customValidationPrefix, procResult.ErrorMessage)
            End If
        End If
        Me.Information = If(information, procResult?.InformationString)
        Me.ReturnValue = If(procResult?.Success, procResult.ReturnValue, Nothing)
    End Sub

    Public Sub New(jobHelperResult As JobHelperResult, Optional customErrorPrefix As String = Nothing, Optional information As String = Nothing)
        If jobHelperResult IsNot Nothing AndAlso jobHelperResult.IsCriticalError Then
            CriticalErrorMessage = WithPrefix(customErrorPrefix, jobHelperResult.CriticalErrorMessage)
        End If
        Me.Information = If(information, jobHelperResult?.Information)
        Me.ReturnResult = jobHelperResult IsNot Nothing AndAlso jobHelperResult.ReturnResult
        Me.ReturnValue = jobHelperResult?.ReturnValue
    End Sub

    Public Sub New(exception As Exception, Optional customErrorPrefix As String = Nothing, Optional information As String = Nothing)
        CriticalErrorMessage = WithPrefix(customErrorPrefix, exception?.Message)
        Me.Exception = exception
        Me.Information = information
    End Sub

    Private Shared Function WithPrefix(prefix As String, message As String) As String
        If message Is Nothing Then Return Nothing
        If prefix Is Nothing Then Return message
        Return $"{prefix}:{vbCrLf}{vbCrLf}{message}"
    End Function

End Class
End Namespace
