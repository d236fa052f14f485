Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Jobs.Models

Namespace Jobs

    ''' <summary>
    ''' The names the jobs use to end with a critical error (Fail, [Error], ExecuteFailure,
    ''' JobCriticalError). Each is JobCriticalErrorResult for the same arguments.
    ''' </summary>
    Partial Public MustInherit Class BaseJob

#Region "Critical Error Results"

        ''' <summary>
        ''' The four names (JobCriticalError, Fail, [Error], ExecuteFailure) each offer the same
        ''' four argument shapes: a message with an optional exception, a CacheItem with single-row
        ''' and empty-data flags, a ProcResult, and a JobHelperResult. Every overload adds no logic
        ''' of its own, so any change to how a critical error is built belongs in
        ''' JobCriticalErrorResult.
        ''' </summary>
        Protected Function JobCriticalError(errorMessage As String, Optional exception As Exception = Nothing, Optional appNamespace As String = Nothing) As JobExecutionResult
            Return JobCriticalErrorResult(errorMessage, exception, appNamespace)
        End Function
        ''' <summary>
        ''' The two flags default to False and are passed through unchanged, so
        ''' JobCriticalErrorResult decides what they mean for the CacheItem.
        ''' </summary>
        Protected Function JobCriticalError(cacheItem As CacheItem, Optional isSingleRowDataError As Boolean = False, Optional isEmptyDataError As Boolean = False, Optional appNamespace As String = Nothing) As JobExecutionResult
            Return JobCriticalErrorResult(cacheItem, isSingleRowDataError, isEmptyDataError, appNamespace)
        End Function
        ''' <summary>
        ''' appNamespace defaults to Nothing in every overload and is forwarded as given.
        ''' </summary>
        Protected Function JobCriticalError(procResult As ProcResult, Optional appNamespace As String = Nothing) As JobExecutionResult
            Return JobCriticalErrorResult(procResult, appNamespace)
        End Function
        ''' <summary>
        ''' This accepts the JobHelperResult returned by helpers such as WebHelper.GetResult or
        ''' JobHelper, so a helper's failure can end the job directly.
        ''' </summary>
        Protected Function JobCriticalError(jobHelperResult As JobHelperResult, Optional appNamespace As String = Nothing) As JobExecutionResult
            Return JobCriticalErrorResult(jobHelperResult, appNamespace)
        End Function

        ''' <summary>
        ''' Fail mirrors the JobCriticalError overloads one for one. When a new argument shape is
        ''' added to JobCriticalErrorResult, add it under all four names so that they stay
        ''' interchangeable.
        ''' </summary>
        Protected Function Fail(errorMessage As String, Optional exception As Exception = Nothing, Optional appNamespace As String = Nothing) As JobExecutionResult
            Return JobCriticalErrorResult(errorMessage, exception, appNamespace)
        End Function
        Protected Function Fail(cacheItem As CacheItem, Optional isSingleRowDataError As Boolean = False, Optional isEmptyDataError As Boolean = False, Optional appNamespace As String = Nothing) As JobExecutionResult
            Return JobCriticalErrorResult(cacheItem, isSingleRowDataError, isEmptyDataError, appNamespace)
        End Function
        Protected Function Fail(procResult As ProcResult, Optional appNamespace As String = Nothing) As JobExecutionResult
            Return JobCriticalErrorResult(procResult, appNamespace)
        End Function
        Protected Function Fail(jobHelperResult As JobHelperResult, Optional appNamespace As String = Nothing) As JobExecutionResult
            Return JobCriticalErrorResult(jobHelperResult, appNamespace)
        End Function

        ''' <summary>
        ''' [Error] is bracketed because Error is a Visual Basic keyword. Derived jobs call it as
        ''' [Error](...) or Me.Error(...).
        ''' </summary>
        Protected Function [Error](errorMessage As String, Optional exception As Exception = Nothing, Optional appNamespace As String = Nothing) As JobExecutionResult
            Return JobCriticalErrorResult(errorMessage, exception, appNamespace)
        End Function
        Protected Function [Error](cacheItem As CacheItem, Optional isSingleRowDataError As Boolean = False, Optional isEmptyDataError As Boolean = False, Optional appNamespace As String = Nothing) As JobExecutionResult
            Return JobCriticalErrorResult(cacheItem, isSingleRowDataError, isEmptyDataError, appNamespace)
        End Function
        Protected Function [Error](procResult As ProcResult, Optional appNamespace As String = Nothing) As JobExecutionResult
            Return JobCriticalErrorResult(procResult, appNamespace)
        End Function
        Protected Function [Error](jobHelperResult As JobHelperResult, Optional appNamespace As String = Nothing) As JobExecutionResult
            Return JobCriticalErrorResult(jobHelperResult, appNamespace)
        End Function

        ''' <summary>
        ''' ExecuteFailure forwards in the same way as the other names. Named arguments still work,
        ''' because the parameter names match across all four sets.
        ''' </summary>
        Protected Function ExecuteFailure(errorMessage As String, Optional exception As Exception = Nothing, Optional appNamespace As String = Nothing) As JobExecutionResult
            Return JobCriticalErrorResult(errorMessage, exception, appNamespace)
        End Function
        Protected Function ExecuteFailure(cacheItem As CacheItem, Optional isSingleRowDataError As Boolean = False, Optional isEmptyDataError As Boolean = False, Optional appNamespace As String = Nothing) As JobExecutionResult
            Return JobCriticalErrorResult(cacheItem, isSingleRowDataError, isEmptyDataError, appNamespace)
        End Function
        Protected Function ExecuteFailure(procResult As ProcResult, Optional appNamespace As String = Nothing) As JobExecutionResult
            Return JobCriticalErrorResult(procResult, appNamespace)
        End Function
        Protected Function ExecuteFailure(jobHelperResult As JobHelperResult, Optional appNamespace As String = Nothing) As JobExecutionResult
            Return JobCriticalErrorResult(jobHelperResult, appNamespace)
        End Function

#End Region

        ''' <summary>
        ''' The text before the first occurrence of value (all of it when value does not occur),
        ''' e.g. the value of one "@Name = value @Next = ..." parameter.
        ''' </summary>
        Protected Shared Function TrimBeforeFirst(text As String, value As String) As String
            ' Returning Nothing early avoids the NullReferenceException that text.IndexOf would
            ' throw on a missing text.
            If text Is Nothing Then Return Nothing
            ' The ordinal search is case-sensitive and culture-independent. If value is Nothing,
            ' IndexOf throws an ArgumentNullException.
            Dim index As Integer = text.IndexOf(value, StringComparison.Ordinal)
            ' For example, text "5 @Next = 6" with value " @" gives index 1, so the result is "5".
            ' When value is absent, the whole text is returned untrimmed.
            Return If(index < 0, text, text.Substring(0, index))
        End Function

    End Class

End Namespace
