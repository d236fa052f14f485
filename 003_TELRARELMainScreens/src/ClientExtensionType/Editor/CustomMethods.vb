' Reacts to a change of the selected extension type by looking up the matching extension date and
' writing it to the date picker. When both a type and a tax year are present, it queries the data
' layer with them. A failed lookup, or one returning more than one row, comes back as an error
' result. One row sets the date, and no rows leaves the picker unchanged. Without both inputs the
' date is cleared.
Option Explicit On
Option Strict On
Option Infer Off

Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports RalnoRo.WinForms
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Enumerations

Namespace ClientExtensionType.Editor

    Public Class CustomMethods
        Inherits RalnoRo.WinForms.Base.CustomMethods

        Private ReadOnly _cfg As Configuration

        Friend Sub New(config As Configuration)
            _cfg = config
        End Sub


        Friend Function ExtensionTypeIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs) As ICustomMethodResult

            With _cfg.Fields

                If .ExtensionTypeIDComboBox.SelectedValue.HasValue And
                    Not .TaxYearTextBox.Value Is Nothing Then

                    Dim response As CacheItem = RENNONOR.DataLayer.ExtensionType_ExtensionDate.Get(.ExtensionTypeIDComboBox.SelectedValue, CType(.TaxYearTextBox.Value, Integer?))

                    If Not response.Success Then
                        Return New CustomMethodError(response, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Custom\ClientExtensionType.Editor\CustomMethods.vb", "ExtensionTypeIDComboBox_SelectedValueChanged")
                    End If

                    If Not response.IsEmpty Then
                        If Not response.IsSingleRow Then
                            Return New CustomMethodSingleRowDataError(response, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Custom\ClientExtensionType.Editor\CustomMethods.vb", "ExtensionTypeIDComboBox_SelectedValueChanged")
                        End If

                        .ExtensionDateDatePicker.Value = response.Data.Rows(0).Field(Of DateTime)(ExtensionType_ExtensionDate.Fields.EXTENSIONDATE)

                    End If
                Else
                    .ExtensionDateDatePicker.Value = Nothing
                End If

            End With
            ' Success is also returned when the lookup found no rows and nothing was changed.
            Return New CustomMethodSuccess

        End Function

    End Class
End Namespace
