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
            ' Returns the wrapped CacheItemException when this exception was built from one.
            ' Otherwise each read builds a new one from this exception's texts and parameter text,
            ' with this exception as its inner one.
            Return If(TryCast(InnerException, CacheItemException), New CacheItemException(Message, UserErrorMessage, ParameterText, Me))
        End Get
    End Property

    ''' <summary>
    ''' The screens also name the row-count check isDoubleDataMissing, isSingleRowCheckError,
    ''' isSingleRowFail or isValidation; isCritical is taken as given (every ScreenDataException
    ''' closes the screen).
    ''' </summary>
    Public Sub New(cacheItem As CacheItem, Optional isSingleRowDataError As Boolean = False, Optional isEmptyDataError As Boolean = False,
                   Optional isDoubleDataMissing As Boolean = False, Optional isSingleRowCheckError As Boolean = False, Optional isSingleRowFail As Boolean = False,
                   Optional isValidation As Boolean = False, Optional isCritical As Boolean = True)
        ' All five row-count names fold into one flag, so isSingleRowFail:=True alone gives the
        ' same exception as isSingleRowDataError:=True. The Boolean? built here always has a
        ' value, so the .Value reads in the private overload cannot fail.
        Me.New(cacheItem, New Boolean?(isSingleRowDataError OrElse isDoubleDataMissing OrElse isSingleRowCheckError OrElse isSingleRowFail OrElse isValidation), isEmptyDataError)
    End Sub

    Private Sub New(cacheItem As CacheItem, rowCountError As Boolean?, isEmptyDataError As Boolean)
        ' Both the developer text (the exception's Message) and the user text come from the shared
        ' CacheItemException builders with the same two flags, so both describe the same case.
        MyBase.New(CacheItemException.DeveloperMessage(cacheItem, rowCountError.Value, isEmptyDataError))
        Dim isSingleRowDataError = rowCountError.Value
        UserErrorMessage = CacheItemException.UserMessage(cacheItem, isSingleRowDataError, isEmptyDataError)
        ParameterText = cacheItem?.ParameterText
        ' A row-count or empty flag is kept only when the lookup exists and succeeded. For a
        ' failed or Nothing item both flags end False, so the exception reports as a plain error.
        Me.IsSingleRowDataError = isSingleRowDataError AndAlso cacheItem IsNot Nothing AndAlso cacheItem.Success
        Me.IsEmptyDataError = isEmptyDataError AndAlso cacheItem IsNot Nothing AndAlso cacheItem.Success
    End Sub

    Public Sub New(result As ICustomMethodResult)
        MyBase.New(result?.Message)
        ' When the result has no user message, the developer message is shown instead. A Nothing
        ' result leaves both texts Nothing.
        UserErrorMessage = If(result?.UserMessage, result?.Message)
        IsSingleRowDataError = result IsNot Nothing AndAlso result.IsSingleRowDataError
        IsEmptyDataError = result IsNot Nothing AndAlso result.IsEmptyDataError
        ' Only the concrete CustomMethodResult carries ParameterText; any other
        ' ICustomMethodResult implementation leaves it Nothing.
        ParameterText = TryCast(result, CustomMethodResult)?.ParameterText
    End Sub

    ''' <summary>
    ''' The prefix affects only the user text. Both row-count flags stay False for a procedure
    ''' failure.
    ''' </summary>
    Public Sub New(result As ProcResult, Optional customErrorPrefix As String = Nothing)
        MyBase.New(result?.ExtendedErrorMessage)
        UserErrorMessage = result?.UserErrorMessage(customErrorPrefix)
        ParameterText = result?.ParameterText
    End Sub

    Public Sub New(ex As CacheItemException)
        ' Keeping the original as InnerException lets the CacheItemException property hand back
        ' that same instance.
        MyBase.New(ex.Message, ex)
        UserErrorMessage = ex.UserErrorMessage
        ParameterText = ex.ParameterText
    End Sub

    ''' <summary>
    ''' The one text serves as both the developer Message and the user message. The flags are taken
    ''' as given, with no check against a lookup.
    ''' </summary>
    Public Sub New(message As String, isSingleRowDataError As Boolean, isEmptyDataError As Boolean, Optional innerException As Exception = Nothing, Optional parameterText As String = Nothing)
        MyBase.New(message, innerException)
        UserErrorMessage = message
        Me.ParameterText = parameterText
        Me.IsSingleRowDataError = isSingleRowDataError
        Me.IsEmptyDataError = isEmptyDataError
    End Sub

End Class
End Namespace
