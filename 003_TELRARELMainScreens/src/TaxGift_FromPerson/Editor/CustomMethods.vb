' After initialisation, selects 1 in TSJTypeIDComboBox when TaxGiftID has no value and
' InclSpouse_IsNo holds, then reports success.
Namespace TaxGift_FromPerson.Editor
    Public Class CustomMethods
        Inherits RalnoRo.WinForms.Base.CustomMethods

        Private ReadOnly _cfg As Configuration
        Friend Sub New(config As Configuration)
            _cfg = config
        End Sub

#Region " PostInitialise "

        Friend Function PostInitialise() As Common.Structures.ICustomMethodResult
            With _cfg.Fields
                ' When TaxGiftID has a value, the combo box is left as it is.
                If Not .TaxGiftID.HasValue Then
                    If .InclSpouse_IsNo Then
                        .TSJTypeIDComboBox.SelectedValue = New Nullable(Of Integer)(1)
                    End If
                End If
            End With

            ' Success is returned on every path, whether or not a default was set.
            Return New Common.Structures.CustomMethodSuccess
        End Function

#End Region

    End Class
End Namespace
