' When TaxSelfEmploymentID has no value and InclSpouse_IsNo is true, PostInitialise sets the
' TSJTypeIDComboBox selection to 1; it always returns success.
Imports TELRAREL.Common.Structures

Namespace TaxSelfEmployment_US.Editor
Public Class CustomMethods
    Inherits RalnoRo.WinForms.Base.CustomMethods
    Private ReadOnly _cfg As Configuration
    Friend Sub New(config As Configuration)
        _cfg = config
    End Sub
    Friend Function PostInitialise() As ICustomMethodResult
        With _cfg.Fields
            If Not .TaxSelfEmploymentID.HasValue Then
                ' GetValueOrDefault treats an unset InclSpouse_IsNo as False, so the selection
                ' stays as it is.
                If .InclSpouse_IsNo.GetValueOrDefault() Then
                    .TSJTypeIDComboBox.SelectedValue = 1
                End If
            End If
        End With

        Return New CustomMethodSuccess()
    End Function
End Class
End Namespace
