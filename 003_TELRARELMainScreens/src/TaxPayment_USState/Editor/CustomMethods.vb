' Adds a post-initialisation step to the US-state tax payment editor, working on the
' configuration's Fields. For a new record where the spouse is excluded, it preselects the filer
' type.
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.DTO.CM_TELRAREL
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Global.Methods
Namespace TaxPayment_USState.Editor
    Public Class CustomMethods
        Inherits RalnoRo.WinForms.Base.CustomMethods
        Private ReadOnly _cfg As Configuration

        Friend Sub New(config As Configuration)
            _cfg = config
        End Sub

#Region "Events"
        Friend Function PostInitialise() As ICustomMethodResult

            Dim fields As Fields = _cfg.Fields

            ' A missing TaxPaymentID is treated as a new record, so existing records keep their
            ' stored filer type.
            If fields.TaxPaymentID Is Nothing Then
                ' A Nothing InclSpouse_IsNo skips the default, as does a False value.
                If fields.InclSpouse_IsNo IsNot Nothing AndAlso fields.InclSpouse_IsNo Then
                    fields.TSJTypeIDComboBox.SelectedValue = 1 ' Primary.
                End If
            End If

            ' Success is returned whether or not a default was applied.
            Return New CustomMethodSuccess

        End Function


#End Region

    End Class
End Namespace
