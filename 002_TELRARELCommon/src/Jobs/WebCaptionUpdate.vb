' Updates web captions through WebHelper while keeping the IsWebCaptionUpdate setting, handled by
' Config_WebCaptionUpdate, in step. The setting is given False before the update starts. If the
' update reports a critical error, it is given True again and the job fails.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Jobs.Models
Imports TELRAREL.Common.Reports

Namespace Jobs

    Public Class WebCaptionUpdate
        Inherits BaseJob

#Region "Constructors"

        Public Sub New(
            jobExecution As JobExecution)

            MyBase.New(jobExecution)

        End Sub

#End Region

#Region "Methods"

        Public Overrides Function Execute() As JobExecutionResult

            AddInfo("Clearing IsWebCaptionUpdate ...", True, False)

            Dim procResult As ProcResult = RENNONOR.DataLayer.Config_WebCaptionUpdate.Execute(False)

            If Not procResult.Success Then
                Return Me.Fail(procResult, Nothing)
            Else
                AddInfo("Updating Web Captions ...", True, False)
                ' Calls the UpdateCaptions action of CaptionHelper through WebHelper.GetResult.
                Dim helperResult As Structures.JobHelperResult = WebHelper.GetResult(
                    "CaptionHelper",
                    "UpdateCaptions")
                If helperResult.IsCriticalError Then
                    AddInfo("Resetting IsWebCaptionUpdate ...", True, False)

                    ' If restoring the setting also fails, the job fails with that ProcResult and
                    ' the caption error is not returned.
                    procResult = RENNONOR.DataLayer.Config_WebCaptionUpdate.Execute(True)

                    If Not procResult.Success Then
                        Return Me.Fail(procResult, Nothing)
                    Else
                        Return Me.Fail(helperResult, Nothing)
                    End If
                Else
                    Return JobCompletionResult
                End If
            End If

        End Function

#End Region

    End Class

End Namespace
