Imports TELRAREL.Common.DAL.Constants

Namespace Jobs.Models
''' <summary>
''' The outcome of one job run, as the job manager records it in the event log.
''' </summary>
Public Class JobExecutionResult

    Public Property EventLogID As Integer?
    Public Property JobID As Integer?
    Public Property JobName As String
    ''' <summary>
    ''' Result starts as Completed, so a result from either constructor counts as completed until
    ''' something sets it otherwise. IsAborted is true only for AbortedWithCriticalError.
    ''' </summary>
    Public Property Result As Enums.EventStatus = Enums.EventStatus.Completed
    Public Property JobErrorMessage As String
    Public Property ErrorLog As String
    Public Property JobException As Exception
    Public Property IsCriticalError As Boolean
    Public Property HasErrors As Boolean
    Public Property HasWarnings As Boolean
    Public Property Information As String
    Public Property JobSummary As String
    Public Property WarningSummary As String

    ''' <summary>
    ''' The text saved to the event log notes: the error summary, then the summaries, then the
    ''' information text, each left out when empty.
    ''' </summary>
    Public ReadOnly Property ResultText As String
        Get
            Dim parts As New List(Of String)
            ' ErrorLog wins whenever it is not Nothing, even when it is blank, and then
            ' JobErrorMessage is not used at all. The order here is the order of the notes.
            For Each part In {If(ErrorLog, JobErrorMessage), WarningSummary, JobSummary, Information}
                ' Only carriage returns and line feeds are trimmed from each end, not spaces, so
                ' "Done" followed by a line break becomes "Done".
                If Not String.IsNullOrWhiteSpace(part) Then parts.Add(part.Trim(ControlChars.Cr, ControlChars.Lf))
            Next
            ' Parts are separated by a blank line, so a warning "W" and a summary "S" give "W", an
            ' empty line, then "S". When every part is empty the result is an empty string.
            Return String.Join($"{vbCrLf}{vbCrLf}", parts)
        End Get
    End Property

    Public ReadOnly Property IsAborted As Boolean
        Get
            Return Result = Enums.EventStatus.AbortedWithCriticalError
        End Get
    End Property

    Public Sub New()
    End Sub

    ''' <summary>
    ''' With a Nothing jobExecution the null-conditional reads leave all three values Nothing
    ''' instead of throwing.
    ''' </summary>
    Public Sub New(jobExecution As JobExecution)
        EventLogID = jobExecution?.EventLogID
        JobID = jobExecution?.JobID
        JobName = jobExecution?.JobName
    End Sub

End Class

Public Class JobError
    Public ReadOnly Property ErrorMessage As String
    Public ReadOnly Property IsCriticalError As Boolean
    Public Sub New(errorMessage As String, Optional isCriticalError As Boolean = False)
        Me.ErrorMessage = errorMessage
        Me.IsCriticalError = isCriticalError
    End Sub
End Class

Public Class JobWarning
    Public ReadOnly Property WarningMessage As String
    Public Sub New(warningMessage As String)
        Me.WarningMessage = warningMessage
    End Sub
End Class

Public Class JobSummary
    Public ReadOnly Property SummaryMessage As String
    Public Sub New(summaryMessage As String)
        Me.SummaryMessage = summaryMessage
    End Sub
End Class
End Namespace
