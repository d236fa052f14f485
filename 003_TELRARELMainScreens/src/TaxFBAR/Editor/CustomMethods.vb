' Two editor hooks act on the shared _cfg.Fields record: one presets TSJTypeIDComboBox on records
' without a TaxFBARID, the other sets the savings account type from the selected country and
' account-type rows.
Imports TELRAREL.Common
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.Structures

Namespace TaxFBAR.Editor

    Public Class CustomMethods
        Inherits RalnoRo.WinForms.Base.CustomMethods

        Private ReadOnly _cfg As Configuration

        Friend Sub New(config As Configuration)
            _cfg = config
        End Sub

        Friend Function PostInitialise() As ICustomMethodResult

            With _cfg.Fields

                ' A missing TaxFBARID limits the default to unsaved records, so a loaded value is
                ' never overwritten.
                If Not .TaxFBARID.HasValue Then

                    If .InclSpouse_IsNo Then

                        .TSJTypeIDComboBox.SelectedValue = 1

                    End If

                End If

            End With

            Return New CustomMethodSuccess()

        End Function

        Friend Function UpdateTaxPreferredSavingsAccountTypeID(sender As Object, e As EventArgs) As ICustomMethodResult

            Dim record As Fields = _cfg.Fields

            Dim isCountryUSA As Boolean? = record.CountryIDComboBox.SelectedDataRow?.Field(Of Boolean)(Silos.Country.Fields.ISUKORCANADA)
            ' Not on Nothing stays Nothing, so with no country row selected this has no value.
            Dim isNotCountryUSA As Boolean? = Not isCountryUSA

            If Not isNotCountryUSA.HasValue OrElse isNotCountryUSA Then
                ' No selected row gives Nothing here, which becomes False.
                Dim isAccTypeFBAR As Boolean = record.FBARAccountTypeIDComboBox.SelectedDataRow?.Field(Of Boolean)(Silos.FBARAccountType.Fields.ISTPSA)

                ' The HasValue test drops the Nothing case let through above, so 4 is set only
                ' when a country row with its flag False is selected and the account-type flag is
                ' True.
                If isAccTypeFBAR AndAlso isNotCountryUSA.HasValue Then

                    record.TaxPreferredSavingsAccountTypeIDComboBox.SelectedValue = 4
                End If
            End If

            Return New CustomMethodSuccess()

        End Function

    End Class

End Namespace
