Namespace TaxGift_ToPerson.Editor
Public Class CustomMethods
    Inherits RalnoRo.WinForms.Base.CustomMethods

    Private ReadOnly _cfg As Configuration

    Friend Sub New(config As Configuration)
        _cfg = config
    End Sub

    Friend Function PostInitialise() As TELRAREL.Common.Structures.ICustomMethodResult
        With _cfg.Fields

            'Set the values related to married filing joint/spouse here, based on the value in the database
            'it was set with "IF" statements in the LoadAddEdit procextension, which was not ready for it
            'due to multi field loading

            If .TaxGiftID.HasValue = False Then

                '---------------------------------------------------------------------------setting defaults on the Add form and not the Edit Form
                'for Merlin 383

                If .InclSpouse_IsNo Then
                    ' Reached only for an unsaved gift (no TaxGiftID) that excludes the spouse;
                    ' saved gifts keep the joint/spouse type loaded from the database.
                    .TSJTypeIDComboBox.SelectedValue = 1
                End If

            End If

        End With

        ' Always reports success, whether or not a default was set.
        Return New TELRAREL.Common.Structures.CustomMethodSuccess
    End Function

End Class
End Namespace
