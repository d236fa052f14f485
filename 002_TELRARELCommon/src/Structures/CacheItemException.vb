Imports TELRAREL.Common.DAL.Framework

Namespace Structures
''' <summary>
''' Thrown when a lookup CacheItem failed, or did not hold the single row or the rows the caller
''' needed. Message is the developer text (logged), UserErrorMessage the text shown to the user and
''' ParameterText the EXEC line that produced the data.
''' </summary>
Public Class CacheItemException
    Inherits Exception

    Public ReadOnly Property UserErrorMessage As String
    Public ReadOnly Property ParameterText As String
    Public ReadOnly Property IsSingleRowDataError As Boolean
    Public ReadOnly Property IsEmptyDataError As Boolean

    ''' <summary>
    ''' A failed item reports its error; otherwise isSingleRowDataError reports the wrong row
    ''' count and isEmptyDataError the missing rows.
    ''' </summary>
    Public Sub New(cacheItem As CacheItem, Optional isSingleRowDataError As Boolean = False, Optional isEmptyDataError As Boolean = False)
        MyBase.New(DeveloperMessage(cacheItem, isSingleRowDataError, isEmptyDataError))
        UserErrorMessage = UserMessage(cacheItem, isSingleRowDataError, isEmptyDataError)
        ParameterText = cacheItem?.ParameterText
        Me.IsSingleRowDataError = isSingleRowDataError AndAlso cacheItem IsNot Nothing AndAlso cacheItem.Success
        Me.IsEmptyDataError = isEmptyDataError AndAlso cacheItem IsNot Nothing AndAlso cacheItem.Success
    End Sub

    ''' <summary>
    ''' The form the report helpers use for a lookup that did not return its single row.
    ''' </summary>
    Public Sub New(cacheItem As CacheItem, bMissingData As Boolean?)
        Me.New(cacheItem, bMissingData.GetValueOrDefault, False)
    End Sub

    Public Sub New(message As String, Optional userErrorMessage As String = Nothing, Optional parameterText As String = Nothing, Optional innerException As Exception = Nothing)
        MyBase.New(message, innerException)
        Me.UserErrorMessage = If(userErrorMessage, message)
        Me.ParameterText = parameterText
    End Sub

    Friend Shared Function DeveloperMessage(cacheItem As CacheItem, isSingleRowDataError As Boolean, isEmptyDataError As Boolean) As String
        If cacheItem Is Nothing Then
            Return "No data was returned"
        ElseIf Not cacheItem.Success Then
            Return cacheItem.ExtendedErrorMessage
        ElseIf isSingleRowDataError Then
            Return cacheItem.SingleRowDataErrorMessage
        ElseIf isEmptyDataError Then
            Return cacheItem.EmptyDataErrorMessage
        Else
            Return cacheItem.ExtendedErrorMessage
        End If
    End Function

    Friend Shared Function UserMessage(cacheItem As CacheItem, isSingleRowDataError As Boolean, isEmptyDataError As Boolean) As String
        If cacheItem Is Nothing Then
            Return "No data was returned"
        ElseIf Not cacheItem.Success Then
            Return cacheItem.UserErrorMessage
        ElseIf isSingleRowDataError Then
            Return cacheItem.SingleRowUserDataErrorMessage
        ElseIf isEmptyDataError Then
            Return cacheItem.EmptyUserDataErrorMessage
        Else
            Return cacheItem.UserErrorMessage
        End If
    End Function

End Class
End Namespace
