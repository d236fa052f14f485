Namespace TaxInterest_NonUS.Editor
Public Class CustomMethods
    Inherits RalnoRo.WinForms.Base.CustomMethods

    Private ReadOnly _cfg As Configuration

    Friend Sub New(ByVal config As Configuration)
        _cfg = config
    End Sub

    Friend Function PostInitialise() As Common.Structures.ICustomMethodResult

        With _cfg.Fields

            'apply recipient type default for Spouse
            If .TaxInterestID Is Nothing Then
                If .InclSpouse_IsNo = True Then .TSJTypeIDComboBox.SelectedValue = 1
            End If

        End With

        Return New Common.Structures.CustomMethodSuccess()

    End Function

    ' Don't want to display banks entire account no. for security reasons; masking should suffice.
    Friend Function BankAccountNoTextBox_Validated(ByVal sender As Object, ByVal e As System.EventArgs) As Common.Structures.ICustomMethodResult
        With _cfg.Fields
            Dim accountNo As String = .BankAccountNoTextBox.Value
            Dim mask As String = "XXXXXXXXXXXXXXXXXXXXXXXXX"
            ' Show last four digits of account no only.
            If accountNo?.Length > 4 Then
                ' PadRight lets numbers longer than the mask still get an X for every hidden
                ' character, e.g. "1234567890" becomes "XXXXXX7890". Masking an already-masked
                ' value gives the same text.
                accountNo = mask.PadRight(accountNo.Length, "X"c).Substring(0, accountNo.Length() - 4) & accountNo.Substring(accountNo.Length - 4)
            End If
            .BankAccountNoTextBox.Value = accountNo
        End With
        Return New Common.Structures.CustomMethodSuccess
    End Function

End Class
End Namespace
