' After a save on the tax company editor, checks whether the save succeeded and, if so, reminds
' the user to report income in the Self Employment section when any of three answers is set; the
' result object returns to the base framework.
Option Explicit On
Option Infer On
Option Strict On

Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms
Imports TELRAREL.Common
Imports TELRAREL.Common.Structures
Imports TELRAREL.Main.Screens.TaxCompany

Namespace TaxCompany.Editor

Public Class CustomMethods
    Inherits RalnoRo.WinForms.Base.CustomMethods

    ''' <summary>
    ''' Set once at construction; its Fields give the combo boxes read after each save.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Friend Sub New(config As Configuration)
        _cfg = config
    End Sub 'New

#Region " Methods from parent object. "

#Region " Custom - w/ Confirm "

    Friend Function Main_PostSave(sender As Object, e As System.EventArgs, isTabSuccess As Boolean) As ICustomMethodResult

        Dim Fields As Fields = _cfg.Fields

        If Not isTabSuccess Then
            'The transaction failed. Do nothing.
            Return New CustomMethodCancel()
        Else

            ' OrElse stops at the first combo with a value of 1, so the reminder appears at most
            ' once per save.
            If Fields.TreatAsFDEYNAnswerIDComboBox.SelectedValue = 1 OrElse
               Fields.CompleteBeforeApril15YNAnswerIDComboBox.SelectedValue = 1 OrElse
               Fields.ExtensionYNAnswerIDComboBox.SelectedValue = 1 Then

                Helpers.MessageBoxHelper.ShowOK("You should also include information about your income from this company in the Self Employment section of this questionnaire.", False)

            End If

            ' Success is returned whether or not the reminder was shown.
            Return New CustomMethodSuccess()

        End If

    End Function 'Main_PostSave



#End Region 'Custom - w/ Confirm

#End Region 'Methods from parent object.

End Class 'CustomMethods

End Namespace
