' Runs a BAK backup through JobHelper with the schedule row, the target database service and both
' credential sets. AddInfo is passed in so the helper's progress lands in the job log.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Models
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Jobs.Models
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.Structures

Namespace Jobs

	Public Class BakBackup
		Inherits BaseJob

		Sub New(jobExecution As JobExecution)
			MyBase.New(jobExecution)
		End Sub

		Public Overrides Function Execute() As JobExecutionResult
			Dim bakResult As JobHelperResult = New JobHelper(_jobExecution.DBScheduleJobDataRow, _toAppDbService, _fromAppDBCredentials, _toAppDBCredentials).BAKBackup(AddressOf AddInfo, False)
			' A critical helper result aborts the run. Anything else completes normally.
			If bakResult.IsCriticalError Then
				Return JobCriticalErrorResult(bakResult.CriticalErrorMessage)
			End If
			Return JobCompletionResult
		End Function

	End Class

End Namespace
