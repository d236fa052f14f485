' Calls RENNONOR.DataLayer.DBUser_DeleteIsNotVerified once, after logging the matching procedure
' name. It returns Fail or the completion result depending on whether the returned ProcResult
' succeeded.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Jobs.Models

Namespace Jobs
Public Class DBUser_DeleteIsNotVerified
    Inherits BaseJob

#Region "Constructors"

    Public Sub New(
        jobExecution As JobExecution)

        MyBase.New(jobExecution)

    End Sub

#End Region

#Region "Methods"

    Public Overrides Function Execute() As JobExecutionResult

        AddInfo("EXEC usp_Permissions_ProcessDBUser_DeleteIsNotVerified", False, False)

        ' The only argument is the schedule row's OVERRIDEQUERYTIMEOUT value. A null there would
        ' make Field(Of Integer) throw before the call.
        Dim procResult As ProcResult = RENNONOR.DataLayer.DBUser_DeleteIsNotVerified.Execute(
            Me._jobExecution.DBScheduleJobDataRow.Field(Of Integer)(DBScheduleJob.Fields.OVERRIDEQUERYTIMEOUT))

        If Not procResult.Success Then
            Return Me.Fail(procResult, Nothing)
        Else
            ' This is logged only when the procedure reports information.
            If procResult.HasInformation Then
                AddInfo(procResult.InformationString, True, False)
            End If
            Return JobCompletionResult
        End If

    End Function

#End Region
End Class
End Namespace
