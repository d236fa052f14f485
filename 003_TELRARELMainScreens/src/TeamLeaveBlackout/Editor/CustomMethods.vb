' Holds the editor's custom pre-save check, which BusinessLogic.MainSaveButton_Click calls before
' the DataBinder saves. Main_PreSave looks up team leave between the two chosen dates and, if any
' exist, asks the user to confirm. Its result decides whether the save goes ahead.
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Helpers
Imports TELRAREL.Common.Services
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports RalnoRo.WinForms.Security

Namespace TeamLeaveBlackout.Editor
    Public Class CustomMethods
        Inherits RalnoRo.WinForms.Base.CustomMethods


        Private ReadOnly _cfg As Configuration

        Friend Sub New(ByVal config As Configuration)
            _cfg = config
        End Sub

        Friend Function Main_PreSave(ByVal sender As Object, e As System.EventArgs) As ICustomMethodResult
            With _cfg.Fields

                ' The lookup filters on the chosen date range plus two fixed flags; a failed
                ' lookup returns an error result, which blocks the save.
                Dim teamLeaves = RENNONOR.DataLayer.TeamLeave_List.Get(Nothing, Nothing, Nothing, True, False, Nothing, Nothing, .FromDateDatePicker.Value, .ToDateDatePicker.Value, Nothing)

                If (Not teamLeaves.Success) Then
                    Return New CustomMethodError(teamLeaves)
                ElseIf (Not teamLeaves.IsEmpty) Then
                    ' Any answer other than Yes returns a cancel result, which stops the save.
                    If (MessageBoxHelper.ShowYesNo($"This Team Leave Blackout period contains approved Team Leave records which will be un-approved.{vbNewLine}{vbNewLine}Are you sure you want to continue?", False) <> DialogResult.Yes) Then
                        Return New CustomMethodCancel
                    End If
                End If

                Return New CustomMethodSuccess
            End With
        End Function

    End Class
End Namespace
