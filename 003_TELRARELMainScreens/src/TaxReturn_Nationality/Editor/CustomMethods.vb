' Handles the clear-proforma button by resetting the proforma nationality flag and the nationality
' type selection on the configuration's fields, then returning a success result.
Option Explicit On
Option Infer Off
Option Strict On

Imports TELRAREL.Common
Imports TELRAREL.Common.Structures

Namespace TaxReturn_Nationality.Editor

Public Class CustomMethods : Inherits RalnoRo.WinForms.Base.CustomMethods

  Private ReadOnly _cfg As Configuration
  Friend Sub New(config As Configuration)
    _cfg = config
  End Sub

  ''' <summary>
  ''' Both values are reset whatever their current state, and this handler always returns success.
  ''' </summary>
  Friend Function Main_ClearProformaInfoButton_Click(sender As System.Object, e As System.EventArgs) As ICustomMethodResult
    With _cfg.Fields
      .IsProformaNationality = False
      .NationalityTypeIDComboBox.SelectedValue = Nothing
    End With

    Return New CustomMethodSuccess
  End Function

End Class

End Namespace
