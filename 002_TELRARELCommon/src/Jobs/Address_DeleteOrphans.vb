' Runs one database procedure through RENNONOR.DataLayer.Address_DeleteOrphans and turns its
' ProcResult into the job result. The procedure call is logged before it runs.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Jobs.Models

Namespace Jobs
    Public Class Address_DeleteOrphans
        Inherits BaseJob

#Region "Constructors"

        Public Sub New(
            jobExecution As JobExecution)

            MyBase.New(jobExecution)

        End Sub

#End Region

#Region "Methods"

        Public Overrides Function Execute() As JobExecutionResult

            AddInfo("EXEC usp_ProcessAddress_DeleteOrphans", False, False)

            ' OVERRIDEQUERYTIMEOUT is read from the schedule row with Field(Of Integer), so that
            ' column must hold a value before the call can start.
            Dim procResult As ProcResult = RENNONOR.DataLayer.Address_DeleteOrphans.Execute(
                Me._jobExecution.DBScheduleJobDataRow.Field(Of Integer)(DBScheduleJob.Fields.OVERRIDEQUERYTIMEOUT))

            If Not procResult.Success Then
                Return Me.Fail(procResult, Nothing)
            Else
                ' Information text is logged only on success, because a failed result goes
                ' straight to Fail.
                If procResult.HasInformation Then
                    AddInfo(procResult.InformationString, True, False)
                End If
                Return JobCompletionResult
            End If

        End Function

#End Region

    End Class
End Namespace
