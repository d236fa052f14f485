' Stand-in for TELRAREL's job manager service, a host program that is not in this repository. It
' sets up the data layer as the program's start does (App.config: the database on this machine) with
' RENNONOR.IsJobManagerService, runs once through TELRAREL.Common.Jobs.JobManager.Execute either the
' jobs that are due or flagged immediate (usp_System_GetDBScheduleJob_TaskList) or the one job whose
' JobID is given, prints each result and ends. The exit code is the number of jobs that did not
' complete.
'
'   mono JobManager.exe [JobID]
Imports System.Configuration
Imports TELRAREL.Common
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Constants
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Jobs

Public Module Program

    Public Function Main(args As String()) As Integer
        Dim connectionError As String = OpenDataLayer()
        If connectionError IsNot Nothing Then
            Console.Error.WriteLine($"The job manager could not connect to its database: {connectionError}")
            Return 1
        End If

        If args.Length > 0 Then
            Return If(Run(JobManager.Execute(jobID:=CInt(args(0)))), 0, 1)
        End If

        Dim taskList As CacheItem = RENNONOR.DataLayer.DBScheduleJob_TaskList.Get()
        If Not taskList.Success Then
            Console.Error.WriteLine(taskList.ExtendedErrorMessage)
            Return 1
        End If
        Dim failures As Integer = 0
        For Each task As DataRow In taskList.Data.Rows
            ' A job asked for now runs as Immediate; otherwise it is due on its schedule.
            Dim isImmediate As Boolean = task.Field(Of Boolean)("ISIMMEDIATE")
            Dim result = JobManager.Execute(jobID:=task.Field(Of Integer)("JOBID"),
                scheduleID:=If(isImmediate, Nothing, task.Field(Of Integer?)("SCHEDULEID")),
                schedulerID:=task.Field(Of Integer?)("SCHEDULERID"), scheduleDateTime:=Date.Now,
                schedulerName:=task.Field(Of String)("SCHEDULERNAME"), scheduleName:=task.Field(Of String)("SCHEDULENAME"))
            If Not Run(result) Then failures += 1
        Next
        Console.WriteLine($"{taskList.Data.Rows.Count} job(s) run, {failures} not completed")
        Return failures
    End Function

    ''' <summary>
    ''' The program's start (TELRAREL.Main.Program.Initialise and SignIn.OpenDataLayer) for a service:
    ''' no screens, errors to the console. Nothing when connected, otherwise the connection error.
    ''' </summary>
    Private Function OpenDataLayer() As String
        Dim settings = ConfigurationManager.AppSettings
        CustomSV.InitialiseRENNONOR()
        RENNONOR.IsJobManagerService = True
        RENNONOR.AppInstance = Enums.DBAppInstance.TELRAREL
        RENNONOR.AssemblyName = GetType(Program).Assembly.GetName().Name
        RENNONOR.HandleError = Sub(errorMessage As String) Console.Error.WriteLine(errorMessage)
        RENNONOR.GetCredentials = Function(appNamespace As String, server As String, database As String) New AppDBCredentials With {
            .APPNAMESPACE = appNamespace, .Server = server, .ServerShortName = server, .Database = database,
            .UserName = settings("DBUserName"), .Password = settings("DBPassword")}

        Dim credentials As New AppDBCredentials With {
            .APPNAMESPACE = RENNONOR.AppNamespace,
            .Server = settings("DBServer"),
            .ServerShortName = settings("DBServer"),
            .Database = settings("DBDatabase"),
            .UserName = settings("DBUserName"),
            .Password = settings("DBPassword")}
        Dim dataLayer As New AppDBService(credentials)
        RENNONOR.LastDatabaseServer = credentials.Server
        RENNONOR.DataLayer = dataLayer
        If Not dataLayer.OpenConn(credentials.Server, credentials.Database, credentials.UserName, credentials.Password) Then
            Return dataLayer.DBConnection.ConnectionError
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Prints one job's result; True when it completed (with or without warnings).
    ''' </summary>
    Private Function Run(result As Models.JobExecutionResult) As Boolean
        Console.WriteLine($"Job {result.JobID} {result.JobName}: {result.Result} (Event Log {result.EventLogID})")
        If Not String.IsNullOrEmpty(result.ResultText) Then Console.WriteLine(result.ResultText)
        Return result.Result = Enums.EventStatus.Completed OrElse result.Result = Enums.EventStatus.CompletedWithWarnings
    End Function

End Module
