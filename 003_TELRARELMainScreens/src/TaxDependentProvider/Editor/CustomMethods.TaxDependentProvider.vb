' Presets the TSJTypeIDComboBox to 1 after initialisation, but only when TaxDependentProviderID
' has no value and InclSpouse_IsNo is true.
Option Explicit On

Imports TELRAREL.Common
Imports TELRAREL.Common.Structures

Namespace TaxDependentProvider.Editor
Public Class CustomMethods
Inherits RalnoRo.WinForms.Base.CustomMethods

  Private ReadOnly _cfg As Configuration

  Friend Sub New(ByVal config As Configuration)

    MyBase.New()
    _cfg = config

  End Sub

  Friend Function PostInitialise() As ICustomMethodResult

    With _cfg.Fields

      If Not .TaxDependentProviderID.HasValue Then
        ' GetValueOrDefault treats a null InclSpouse_IsNo as False, so the combo box is left
        ' unchanged.
        If .InclSpouse_IsNo.GetValueOrDefault Then
          .TSJTypeIDComboBox.SelectedValue = New Integer?(1)
        End If
      End If

    End With

    Return New CustomMethodSuccess

  End Function

End Class
End Namespace
