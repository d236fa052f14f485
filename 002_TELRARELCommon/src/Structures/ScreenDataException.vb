Imports TELRAREL.Common.DAL.Framework

Namespace Structures
''' <summary>
''' Thrown while a screen loads or binds its data; the screen catches it and closes through
''' MainForm.ScreenCriticalError. It carries the same three texts as CacheItemException.
''' </summary>
Public Class ScreenDataException
    Inherits Exception

    Public ReadOnly Property UserErrorMessage As String
    Public ReadOnly Property ParameterText As String
    Public ReadOnly Property IsSingleRowDataError As Boolean
    Public ReadOnly Property IsEmptyDataError As Boolean

    ''' <summary>
    ''' The same texts as a CacheItemException (the form some callers read them in).
    ''' </summary>
    Public ReadOnly Property CacheItemException As CacheItemException
        Get
            Return If(TryCast(InnerException, CacheItemException), New CacheItemException(Message, UserErrorMessage, ParameterText, Me))
        End Get
    End Property

    Public Sub New(cacheItem As CacheItem, Optional isSingleRowDataError As Boolean = False, Optional isEmptyDataError As Boolean = False)
        MyBase.New(CacheItemException.DeveloperMessage(cacheItem, isSingleRowDataError, isEmptyDataError))
        UserErrorMessage = CacheItemException.UserMessage(cacheItem, isSingleRowDataError, isEmptyDataError)
        ParameterText = cacheItem?.ParameterText
        Me.IsSingleRowDataError = isSingleRowDataError AndAlso cacheItem IsNot Nothing AndAlso cacheItem.Success
        Me.IsEmptyDataError = isEmptyDataError AndAlso cacheItem IsNot Nothing AndAlso cacheItem.Success
    End Sub

    Public Sub New(result As ICustomMethodResult)
        MyBase.New(result?.Message)
        UserErrorMessage = If(result?.UserMessage, result?.Message)
        IsSingleRowDataError = result IsNot Nothing AndAlso result.IsSingleRowDataError
        IsEmptyDataError = result IsNot Nothing AndAlso result.IsEmptyDataError
        ParameterText = TryCast(result, CustomMethodResult)?.ParameterText
    End Sub

    Public Sub New(result As ProcResult, Optional customErrorPrefix As String = Nothing)
        MyBase.New(result?.ExtendedErrorMessage)
        UserErrorMessage = result?.UserErrorMessage(customErrorPrefix)
        ParameterText = result?.ParameterText
    End Sub

    Public Sub New(ex As CacheItemException)
        MyBase.New(ex.Message, ex)
        UserErrorMessage = ex.UserErrorMessage
        ParameterText = ex.ParameterText
    End Sub

    Public Sub New(message As String, isSingleRowDataError As Boolean, isEmptyDataError As Boolean, Optional innerException As Exception = Nothing, Optional parameterText As String = Nothing)
        MyBase.New(message, innerException)
        UserErrorMessage = message
        Me.ParameterText = parameterText
        Me.IsSingleRowDataError = isSingleRowDataError
        Me.IsEmptyDataError = isEmptyDataError
    End Sub

End Class
End Namespace
