' After initialisation of a new filing (no TaxStateFilingID), preselects value 1 in the TSJTypeID
' combo when InclSpouse_IsNo is True, then always reports success.
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Helpers

Namespace TaxStateFiling.Editor
Public Class CustomMethods
  Inherits RalnoRo.WinForms.Base.CustomMethods
  ReadOnly _cfg As Configuration
  Friend Sub New(ByVal config As Configuration)
    _cfg = config
  End Sub
  Friend Function PostInitialise() As ICustomMethodResult
    With _cfg.Fields
      If Not .TaxStateFilingID.HasValue Then
        If .InclSpouse_IsNo = True Then
          .TSJTypeIDComboBox.SelectedValue = 1
        End If
      End If
    End With
    Return New CustomMethodSuccess()
  End Function

End Class
End Namespace
