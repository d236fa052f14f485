' Cancels the editor dialog by setting its DialogResult to Cancel before closing the form, so the
' caller sees a cancelled result.
Imports RalnoRo.WinForms.Base

Namespace TaxReturn_AdvanceChildTaxCredit.Editor

    Partial Public Class BusinessLogic

        Public Sub CancelButton_Click(sender As Object, e As EventArgs)

            With _cfg.Fields
                DirectCast(_cfg.DialogForm, Form).DialogResult = DialogResult.Cancel
                DirectCast(_cfg.DialogForm, Form).Close()
            End With

        End Sub

    End Class

End Namespace
