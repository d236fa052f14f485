Imports System.Reflection.Emit
Imports System.Runtime.CompilerServices
Imports System.Text
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Helpers.RENNONOR
Imports TELRAREL.Common.Jobs.Models
Imports TELRAREL.Common.Models
Imports TELRAREL.Common.Structures
Imports Newtonsoft.Json.Linq

Namespace Jobs

    ''' <summary>
    ''' Base for scheduled jobs. It gathers info text, warnings, errors and summaries, and turns
    ''' them into the JobExecutionResult. Subclasses implement Execute and end by returning
    ''' JobCompletionResult or a JobCriticalErrorResult overload.
    ''' </summary>
    Partial Public MustInherit Class BaseJob

#Region "Declarations"

        Protected _jobExecution As JobExecution
        Protected _jobExecutionResult As JobExecutionResult
        Protected _fromAppDBCredentials As AppDBCredentials
        Protected _toAppDBCredentials As AppDBCredentials
        Friend _toAppDbService As AppDBService

        Protected _infoText As StringBuilder = New StringBuilder
        Protected _warningList As New List(Of JobWarning)
        Protected _summaryList As New List(Of JobSummary)

        Private Const ERRORSUMMARYMAXLENGTH As Integer = 150

        Private Const CRITICALERRORPREFIX As String = "CRITICAL ERROR: "
        Private Const ERRORPREFIX As String = "ERROR: "
        Private Const WARNINGPREFIX As String = "WARNING: "
        Private Const VALIDATIONPREFIX As String = "VALIDATION: "

#End Region

#Region "Properties"

        Friend ReadOnly Property DBScheduleJobDataRow As DataRow
            Get
                Return _jobExecution.DBScheduleJobDataRow
            End Get
        End Property

        Friend ReadOnly Property ParameterText As String
            Get
                Return DBScheduleJobDataRow.Field(Of String)(DBScheduleJob.Fields.PARAMETERTEXT)
            End Get
        End Property

        Friend ReadOnly Property EventLogID As Integer?
            Get
                Return _eventLogID
            End Get
        End Property

        Friend ReadOnly Property ErrorList As List(Of JobError)
            Get
                Return _ErrorList
            End Get
        End Property

        Protected ReadOnly Property Name() As String
            Get
                Return String.Format("Job ({0}) - ", DBScheduleJobDataRow.Field(Of String)(DBScheduleJob.Fields.JOBNAME))
            End Get
        End Property

        Protected ReadOnly Property JobCompletionResult As JobExecutionResult
            Get
                ' Finalise runs first, so an override can still add errors or warnings before the
                ' status is chosen. Errors outrank warnings when the status is set.
                Finalise()

                If HasErrors Then
                    ' The message gets the short, truncated summary and the log gets the full
                    ' text.
                    _jobExecutionResult.JobErrorMessage = ErrorSummary(True)
                    _jobExecutionResult.ErrorLog = ErrorSummary(False)
                    _jobExecutionResult.Result = Common.DAL.Constants.Enums.EventStatus.CompletedWithErrors
                    _jobExecutionResult.HasErrors = True
                ElseIf HasWarnings Then
                    _jobExecutionResult.Result = Common.DAL.Constants.Enums.EventStatus.CompletedWithWarnings
                    _jobExecutionResult.HasWarnings = True
                Else
                    _jobExecutionResult.Result = Common.DAL.Constants.Enums.EventStatus.Completed
                End If

                _jobExecutionResult.Information = InfoText
                _jobExecutionResult.JobSummary = JobSummary
                _jobExecutionResult.WarningSummary = WarningSummary

                Return _jobExecutionResult
            End Get
        End Property

        Protected ReadOnly Property JobCriticalErrorResult(Optional errorMessage As String = Nothing, Optional exception As Exception = Nothing, Optional appNamespace As String = Nothing) As JobExecutionResult
            Get
                ' A null message adds no error, but the result is still marked critical and
                ' aborted.
                If errorMessage IsNot Nothing Then
                    If appNamespace IsNot Nothing Then
                        ' The namespace prefix is added only once. For example, appNamespace
                        ' "Payroll" with "Timeout" gives "Payroll: Timeout", and a message already
                        ' starting "Payroll: " is left as it is.
                        Dim prefixCheck As String = $"{appNamespace}: "
                        If Not errorMessage.StartsWith(prefixCheck) Then
                            errorMessage = prefixCheck & errorMessage
                        End If
                    End If
                    AddError(errorMessage, True)
                End If

                _jobExecutionResult.IsCriticalError = True
                Finalise()

                _jobExecutionResult.JobErrorMessage = ErrorSummary(True)
                _jobExecutionResult.ErrorLog = ErrorSummary(False)
                _jobExecutionResult.JobException = exception
                _jobExecutionResult.Result = Common.DAL.Constants.Enums.EventStatus.AbortedWithCriticalError
                _jobExecutionResult.HasErrors = True
                _jobExecutionResult.Information = InfoText
                _jobExecutionResult.JobSummary = JobSummary
                _jobExecutionResult.WarningSummary = WarningSummary

                Return _jobExecutionResult
            End Get

        End Property

        Protected ReadOnly Property JobCriticalErrorResult(cacheItem As CacheItem, Optional isSingleRowDataError As Boolean = False, Optional isEmptyDataError As Boolean = False, Optional appNamespace As String = Nothing) As JobExecutionResult
            Get
                If isSingleRowDataError Then
                    ' The single-row flag wins over the empty-data flag. With neither flag set,
                    ' the extended message is reported.
                    Return JobCriticalErrorResult(cacheItem.SingleRowDataErrorMessage, , appNamespace)
                Else
                    If isEmptyDataError Then
                        Return JobCriticalErrorResult(cacheItem.EmptyDataErrorMessage, , appNamespace)
                    Else
                        Return JobCriticalErrorResult(cacheItem.ExtendedErrorMessage, , appNamespace)
                    End If
                End If
            End Get
        End Property

        Protected ReadOnly Property JobCriticalErrorResult(jobHelperResult As JobHelperResult, Optional appNamespace As String = Nothing) As JobExecutionResult
            Get
                Return JobCriticalErrorResult(jobHelperResult.ExtendedErrorMessage, , appNamespace)
            End Get
        End Property

        ''' <summary>
        ''' Returns the required Job Execution Result object for the purposes of a "Critical Error", which is used to declare to the app that the Job has failed to complete
        ''' The Job Execution Result has extrapolated properties that include separate strings for Errors and Warnings
        ''' </summary>
        ''' <param name="procResult">Populated Procedure Result</param>
        ''' <param name="appNamespace">Nonrequired Job namespace for use in un-namespaced jobs.</param>
        ''' <returns>Job Execution Result object with properties set to match a Critically Failed Job that has stopped running</returns>
        Protected ReadOnly Property JobCriticalErrorResult(procResult As ProcResult, Optional appNamespace As String = Nothing) As JobExecutionResult
            Get
                Return JobCriticalErrorResult(procResult.ExtendedErrorMessage, , appNamespace)
            End Get
        End Property

        Protected ReadOnly Property ErrorCount() As Integer
            Get
                Return ErrorList.Count
            End Get
        End Property

        Protected ReadOnly Property HasErrors() As Boolean
            Get
                Return ErrorCount > 0
            End Get
        End Property

        Protected ReadOnly Property WarningCount() As Integer
            Get
                Return _warningList.Count
            End Get
        End Property

        Protected ReadOnly Property HasWarnings() As Boolean
            Get
                Return WarningCount > 0
            End Get
        End Property

        Protected ReadOnly Property InfoText As String
            Get
                ' The lock keeps appends from other threads from interleaving with this read.
                ' Monitor locks are reentrant, so AddInfo can read InfoText while it already holds
                ' the same lock.
                SyncLock _infoText
                    Dim info As String = _infoText.ToString
                    ' Each AddInfo with line breaks ends with a blank line, and the next call
                    ' starts with one. "A" then "B" leaves three CRLFs between them, and
                    ' collapsing leaves one blank line. The loop is needed because one Replace
                    ' pass turns four CRLFs into three.
                    While info.Contains($"{vbCrLf}{vbCrLf}{vbCrLf}")
                        info = info.Replace($"{vbCrLf}{vbCrLf}{vbCrLf}", $"{vbCrLf}{vbCrLf}")
                    End While

                    ' Strips any mix of leading and trailing CR and LF characters.
                    info = info.TrimStart(vbCrLf.ToCharArray)
                    info = info.TrimEnd(vbCrLf.ToCharArray)
                    Return info
                End SyncLock

            End Get
        End Property

        Private ReadOnly Property JobSummary As String
            Get
                Dim summary As StringBuilder = New StringBuilder
                ' Each summary entry becomes one line, in the order it was added.
                _summaryList.ForEach(Sub(x) summary.AppendLine(x.SummaryMessage))
                Return summary.ToString
            End Get
        End Property

        Private ReadOnly Property WarningSummary As String
            Get
                Dim summary As StringBuilder = New StringBuilder
                _warningList.ForEach(Sub(x) summary.AppendLine(x.WarningMessage))
                Return summary.ToString
            End Get
        End Property

#End Region

#Region "Lists"

        Private _ErrorList As List(Of JobError) = New List(Of JobError)
        Private _eventLogID As Integer?

#End Region

#Region "Methods"

        Protected ReadOnly Property ErrorSummary(Optional truncateErrors As Boolean = False) As String
            Get
                Dim summary As StringBuilder = New StringBuilder
                For Each errorItem In _ErrorList
                    Dim errorMessage As String = String.Empty
                    If errorItem.IsCriticalError Then
                        errorMessage &= CRITICALERRORPREFIX
                    End If
                    errorMessage &= errorItem.ErrorMessage
                    If truncateErrors Then
                        ' Truncation keeps only the first line plus " ...", then caps the text at
                        ' 150 characters plus " ...". The critical prefix counts toward the 150.
                        ' For example, a 200-character single-line error becomes 154 characters.
                        If errorMessage.Contains(vbCrLf) Then
                            errorMessage = errorMessage.Replace(Char.ConvertFromUtf32(13), "").Split(Convert.ToChar(10))(0) & " ..."
                        End If
                        If errorMessage.Length > ERRORSUMMARYMAXLENGTH Then
                            errorMessage = errorMessage.Substring(0, ERRORSUMMARYMAXLENGTH) & " ..."
                        End If
                    End If
                    summary.AppendLine(errorMessage)
                    ' Entries are separated by a blank line.
                    summary.AppendLine()
                Next

                Return summary.ToString
            End Get

        End Property

#End Region

        Public Overridable ReadOnly Property CustomJobName As String
            Get
                Return Nothing
            End Get
        End Property

        Protected Sub New(jobExecution As JobExecution)
            _jobExecution = jobExecution
            ' The target service defaults to DataLayer. ClearAppDbService can later set it back to
            ' Nothing.
            If _toAppDbService Is Nothing Then
                _toAppDbService = DataLayer
            End If
            _jobExecutionResult = New JobExecutionResult(jobExecution)
        End Sub

        Friend Function TryExecute(eventLogID As Integer?) As JobExecutionResult
            _eventLogID = eventLogID
            _jobExecutionResult.EventLogID = eventLogID
            ' A result already flagged critical is returned without running Execute.
            If _jobExecutionResult.IsCriticalError Then
                Return _jobExecutionResult
            End If
            Try
                Return Execute()
            Catch ex As CacheItemException
                Return JobCriticalErrorResult(ex.Message & vbCrLf & vbCrLf & ex.ParameterText, ex)
            Catch ex As Exception
                Return JobCriticalErrorResult("An unhandled exception occurred:" & vbCrLf & vbCrLf & ex.Message, ex)
            End Try
        End Function

        Friend Sub ClearAppDbService()
            _toAppDbService = Nothing
        End Sub

        Public MustOverride Function Execute() As JobExecutionResult

        ''' <summary>
        ''' This hook runs before the final status is decided, and it is empty by default.
        ''' </summary>
        Friend Overridable Sub Finalise()

        End Sub

        Protected Sub AddInfo(ByVal text As String, Optional ByVal lineBreak As Boolean = True, Optional ByVal isBold As Boolean = False)
            SyncLock _infoText
                If lineBreak Then
                    _infoText.AppendLine()
                End If
                If isBold Then
                    ' Bold text is wrapped in <b> tags, so the info text can carry HTML markup.
                    text = $"<b>{text}</b>"
                End If
                _infoText.AppendLine(text)
                If lineBreak Then
                    _infoText.AppendLine()
                End If

                ' Once TryExecute has set an event log ID, every call saves the full result text
                ' to the event log notes, which costs one database write per call. Calls made
                ' before that are not saved.
                If _eventLogID.HasValue Then
                    _jobExecutionResult.Information = InfoText
                    DataLayer.EventLog_Notes.Save(_eventLogID, _jobExecutionResult.ResultText)
                End If
            End SyncLock
        End Sub

        Protected Sub AddError(ByVal errorMessage As String)
            AddError(errorMessage, False)
        End Sub

        Protected Sub AddWarning(ByVal warningMessage As String, Optional ByVal isValidation As Boolean = False)
            _warningList.Add(New JobWarning(warningMessage))
            ' Warnings always appear bold in the info text, prefixed VALIDATION or WARNING.
            AddInfo($"{If(isValidation, VALIDATIONPREFIX, WARNINGPREFIX)}{warningMessage}", , True)
        End Sub

        Protected Sub AddSummary(ByVal summaryMessage As String)
            _summaryList.Add(New JobSummary(summaryMessage))
        End Sub

        Private Sub AddError(ByVal errorMessage As String, ByVal isCriticalError As Boolean)
            ' The error list drives the final status. The same message also goes to the info text
            ' in bold.
            _ErrorList.Add(New JobError(errorMessage, isCriticalError))
            AddInfo($"{If(isCriticalError, CRITICALERRORPREFIX, ERRORPREFIX)}{errorMessage}", , True)
        End Sub


        '''<Summary>
        ''' Declares a function to return a PARAMETERTEXT value, with a variable type - the 3 possible parameter types are currently string, DateTime? and int.  Note that the type must be set manually.  However, it is possible to re-use the GetParameter function for int types to return booleans, since anything but a 0 can be assumed to be the same as true - all others should be false.
        ''' If a variable is a string, but has a value like DateRange, GetParameter shouldn't be called to return the value of a parameter that will then be Parsed to a DateTime.  Rather, you should call GetParameter to return that parameter on a string type, extract the string value, and Parse it manually to a Date Type.
        ''' </Summary>
        ''' <param name="fieldName">Name of the variable that will return a value from the Schedule Job Parameter Text.</param>
        ''' <typeparam name="T">
        ''' This is a typical function declaration, where the value has to be specifically declared as string, DateTime, bool, int (or int?) while when it is called, the function name must be followed by the name of the variable to be set as a Tuple to the end of GetParameter in brackets.
        ''' The Function checks the form of Parameter Text, it is either key/value text (i.e. @x = yada yada @y = some more yada) or JSON (i.e. {"@Variable" : "Value"}
        ''' Then the function checks first for a currently empty array in case all parameters have been set to blank, which would mean there should be no output, this string is then parsed specifically to the return, and to the type specified.
        ''' If a string conversion fails (it shouldn't, since it can't be both empty and Parseable into a string), it returns nothing too, but the fact it will then be populated with nothing and then return nothing is redundant, so we shouldn't have any issue.
        ''' </typeparam>
        Public Function GetParameter(Of T)(fieldName As String) As T
            If ParameterText Is Nothing Then
                Return Nothing
            End If

            ' The key/value form needs "@name = " exactly, case-sensitive, with single spaces
            ' around "=". Otherwise text starting with "{" must be JSON or JObject.Parse throws,
            ' and other text gives the default. In JSON the key is matched with or without the
            ' leading "@", ignoring case.
            Dim search As String = $"@{fieldName} = "
            Dim value As Object
            If ParameterText.ToString.Contains(search) Then
                Dim index As Integer = ParameterText.IndexOf(search) + search.Length
                value = TrimBeforeFirst(ParameterText.Substring(index, ParameterText.Length - index), "@").Trim()
            ElseIf ParameterText.TrimStart().StartsWith("{") Then
                Dim json As JObject = JObject.Parse(ParameterText)

                value = If(json.GetValue("@" & fieldName, StringComparison.OrdinalIgnoreCase), json.GetValue(fieldName, StringComparison.OrdinalIgnoreCase))?.Value(Of String)
            Else
                value = Nothing
            End If

            ' A missing or empty value, or the literal "NULL", gives the default of T, for example
            ' 0 for Integer.
            If value Is Nothing OrElse value.ToString = "" OrElse value.ToString = "NULL" Then
                Return Nothing
            Else
                If GetType(T) = GetType(String) Then
                    Return value
                ElseIf GetType(T) = GetType(DateTime?) Then
                    ' Only this exact layout parses. HH is the 24-hour field (00-23), and other
                    ' text throws FormatException here instead of returning Nothing.
                    Return CType(CObj(DateTime.ParseExact(value.ToString, "MM/dd/yyyy HH:mm:ss", Globalization.DateTimeFormatInfo.InvariantInfo)), T)
                Else
                    Dim returnValue As T
                    ' Other types go through their TypeConverter, and a value that does not
                    ' convert gives the default of T.
                    If TryParse(value.ToString, returnValue) Then
                        Return returnValue
                    End If
                End If
            End If

            Return Nothing

        End Function

        '''<Summary>
        ''' Checks that the value of the defined variable type (i.e. string, DateTime, bool, int) can be gotten from the relevant variable from GetParameter.
        ''' If not, It returns nothing.  (Note that it is possible to re-use the GetParameter function for int types to return booleans, since anything but a 0 can be assumed to be the same as true - all others should be false.)
        ''' If a variable is a string, but has a value like DateRange, GetParameter shouldn't be called to return the value of a parameter that will then be Parsed to a DateTime.  Rather, you should call GetParameter to return that parameter on a string type, extract the string value, and Parse it manually to a Date Type.
        ''' </Summary>
        Public Function TryParse(Of T)(s As String, ByRef value As T) As Boolean
            Dim converter As System.ComponentModel.TypeConverter = System.ComponentModel.TypeDescriptor.GetConverter(GetType(T))
            Try
                ' Any exception from the converter is caught, which leaves value at its default
                ' and returns False.
                value = DirectCast(converter.ConvertFromString(s), T)
                Return True
            Catch
                value = Nothing
                Return False
            End Try
        End Function

    End Class

End Namespace
