' Presets a combo box and masks a bank account number by reading and writing the fields held in
' the configuration given at construction.
Imports TELRAREL.Common.Structures

Namespace TaxInterest_US.Editor
Public Class CustomMethods
  Inherits RalnoRo.WinForms.Base.CustomMethods

  Private ReadOnly _cfg As Configuration
  Friend Sub New(config As Configuration)
    _cfg = config
  End Sub

  Friend Function PostInitialise() As ICustomMethodResult

    With _cfg.Fields

      If Not .TaxInterestID.HasValue Then
        ' The combo is set to 1 only when TaxInterestID is unset and InclSpouse_IsNo is True; a
        ' null InclSpouse_IsNo counts as False.
        If .InclSpouse_IsNo.GetValueOrDefault Then
          .TSJTypeIDComboBox.SelectedValue = 1
        End If
      End If

    End With

    Return New CustomMethodSuccess

  End Function

  Friend Function BankAccountNoTextBox_Validated(sender As Object, e As EventArgs) As ICustomMethodResult

    With _cfg.Fields

      Dim value As String = .BankAccountNoTextBox.Value
      Dim replaceBy As String = "XXXXXXXXXXXXXXXXXXXXXXXXX"

      ' A null value or one of four or fewer characters is left unchanged; otherwise all but the
      ' last four characters become X, so "1234567890" becomes "XXXXXX7890".
      If value?.Length > 4 Then
        value = replaceBy.Substring(0, value.Length - 4) & value.Substring(value.Length - 4)
      End If

      .BankAccountNoTextBox.Value = value

    End With

    Return New CustomMethodSuccess

  End Function

End Class
End Namespace
