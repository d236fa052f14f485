' Triggers a help text refresh through a web call and manages the config flag that requests it.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers

Namespace Jobs
	Public Class HelpTextUpdate
		Inherits BaseJob

#Region " Class Level Declarations "

#End Region

#Region " Constructors "
		Public Sub New(jobExecution As JobExecution)
			MyBase.New(jobExecution)

		End Sub
#End Region

#Region " Methods "
		Public Overrides Function Execute() As Models.JobExecutionResult
			AddInfo("Clearing IsHelpTextUpdate ...", True)
			' The flag is cleared before the web call. If the call fails, the flag is set back to
			' True; if that reset also fails, the job ends with the database error instead of the
			' web error.
			Dim result As ProcResult = RENNONOR.DataLayer.Config_HelpTextUpdate.Execute(False)
			If Not result.Success Then Return ExecuteFailure(result)

			AddInfo("Updating Help Text ...", True)
			Dim helpTextHR As Structures.JobHelperResult = Helpers.WebHelper.GetResult("Base", "HelpTextUpdate")
			If helpTextHR.IsCriticalError Then
				AddInfo("Resetting IsHelpTextUpdate ...", True)
				result = RENNONOR.DataLayer.Config_HelpTextUpdate.Execute(True)
				If Not result.Success Then Return ExecuteFailure(result)

				Return ExecuteFailure(helpTextHR)
			End If

			Return JobCompletionResult()
		End Function

#End Region

	End Class
End Namespace
