Imports TELRAREL.Common.DAL.Framework

Namespace Structures
''' <summary>
''' The results a screen's custom method returns (as ICustomMethodResult). Success, a validation
''' message, a cancel, or an error (with the data or procedure result that caused it).
''' </summary>
Public MustInherit Class CustomMethodResult
    Implements ICustomMethodResult

    Public ReadOnly Property Message As String Implements ICustomMethodResult.Message
    Public ReadOnly Property UserMessage As String Implements ICustomMethodResult.UserMessage
    Public ReadOnly Property Success As Boolean Implements ICustomMethodResult.Success
    Public ReadOnly Property HasError As Boolean Implements ICustomMethodResult.HasError
    Public ReadOnly Property IsSingleRowDataError As Boolean Implements ICustomMethodResult.IsSingleRowDataError
    Public ReadOnly Property IsEmptyDataError As Boolean Implements ICustomMethodResult.IsEmptyDataError
    Public ReadOnly Property IsScreenDataException As Boolean Implements ICustomMethodResult.IsScreenDataException
    Public ReadOnly Property IsValidation As Boolean Implements ICustomMethodResult.IsValidation

    Public ReadOnly Property HasMessage As Boolean Implements ICustomMethodResult.HasMessage
        Get
            Return Not String.IsNullOrEmpty(Message)
        End Get
    End Property

    ''' <summary>
    ''' The EXEC line of the failed call, and where the error was caught (file and method).
    ''' </summary>
    Public ReadOnly Property ParameterText As String
    Public ReadOnly Property SourceFile As String
    Public ReadOnly Property SourceMethod As String

    Protected Sub New(message As String, userMessage As String, success As Boolean, hasError As Boolean, isValidation As Boolean,
                      Optional parameterText As String = Nothing, Optional sourceFile As String = Nothing, Optional sourceMethod As String = Nothing,
                      Optional isSingleRowDataError As Boolean = False, Optional isEmptyDataError As Boolean = False)
        Me.Message = message
        Me.UserMessage = userMessage
        Me.Success = success
        Me.HasError = hasError
        Me.IsValidation = isValidation
        Me.ParameterText = parameterText
        Me.SourceFile = sourceFile
        Me.SourceMethod = sourceMethod
        Me.IsSingleRowDataError = isSingleRowDataError
        Me.IsEmptyDataError = isEmptyDataError
    End Sub
End Class

Public Class CustomMethodSuccess
    Inherits CustomMethodResult
    Public Sub New(Optional message As String = Nothing)
        MyBase.New(message, message, True, False, False)
    End Sub
End Class

Public Class CustomMethodCancel
    Inherits CustomMethodResult
    Public Sub New()
        MyBase.New(Nothing, Nothing, False, False, False)
    End Sub
End Class

''' <summary>
''' A rule the user broke: the message is shown to the user, and nothing is logged.
''' </summary>
Public Class CustomMethodValidation
    Inherits CustomMethodResult
    Public Sub New(message As String)
        MyBase.New(message, message, False, False, True)
    End Sub
End Class

Public Class CustomMethodError
    Inherits CustomMethodResult
    Public Sub New(message As String)
        MyBase.New(message, message, False, True, False)
    End Sub
    Public Sub New(cacheItem As CacheItem, Optional sourceFile As String = Nothing, Optional sourceMethod As String = Nothing)
        MyBase.New(cacheItem.ExtendedErrorMessage, cacheItem.UserErrorMessage, False, True, False, cacheItem.ParameterText, sourceFile, sourceMethod)
    End Sub
    ''' <summary>
    ''' A failed save: a validation failure is shown as it is, anything else as an error.
    ''' </summary>
    Public Sub New(procResult As ProcResult, Optional sourceFile As String = Nothing, Optional sourceMethod As String = Nothing)
        MyBase.New(procResult.ExtendedErrorMessage, procResult.UserErrorMessage, False, procResult.IsNotValidation, Not procResult.IsNotValidation, procResult.ParameterText, sourceFile, sourceMethod)
    End Sub
    ''' <summary>
    ''' A failed helper (e.g. an email sent from a screen).
    ''' </summary>
    Public Sub New(jobHelperResult As JobHelperResult, Optional sourceFile As String = Nothing, Optional sourceMethod As String = Nothing)
        MyBase.New(jobHelperResult.ExtendedErrorMessage, jobHelperResult.UserErrorMessage, False, True, False, Nothing, sourceFile, sourceMethod)
    End Sub
End Class

''' <summary>
''' A lookup that did not return exactly one row (or failed).
''' </summary>
Public Class CustomMethodSingleRowDataError
    Inherits CustomMethodResult
    Public Sub New(cacheItem As CacheItem, Optional sourceFile As String = Nothing, Optional sourceMethod As String = Nothing)
        MyBase.New(CacheItemException.DeveloperMessage(cacheItem, True, False), CacheItemException.UserMessage(cacheItem, True, False), False, True, False,
                   cacheItem?.ParameterText, sourceFile, sourceMethod, isSingleRowDataError:=cacheItem IsNot Nothing AndAlso cacheItem.Success)
    End Sub
End Class

''' <summary>
''' A lookup that returned no rows (or failed).
''' </summary>
Public Class CustomMethodEmptyDataError
    Inherits CustomMethodResult
    Public Sub New(cacheItem As CacheItem, Optional sourceFile As String = Nothing, Optional sourceMethod As String = Nothing)
        MyBase.New(CacheItemException.DeveloperMessage(cacheItem, False, True), CacheItemException.UserMessage(cacheItem, False, True), False, True, False,
                   cacheItem?.ParameterText, sourceFile, sourceMethod, isEmptyDataError:=cacheItem IsNot Nothing AndAlso cacheItem.Success)
    End Sub
End Class
End Namespace
