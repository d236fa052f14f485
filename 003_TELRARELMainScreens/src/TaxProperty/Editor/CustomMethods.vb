' Fills in starting answers for a new tax property record, and after the address dialog looks up
' the chosen country to record whether it is the UK, clearing the rented answer otherwise, before
' refreshing business logic state.
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports TELRAREL.Main.Screens.Address

Namespace TaxProperty.Editor

    Public Class CustomMethods
        Inherits RalnoRo.WinForms.Base.CustomMethods

        Private ReadOnly _cfg As Configuration

        Friend Sub New(config As Configuration)
            _cfg = config
        End Sub

        Friend Function PostInitialise() As ICustomMethodResult

            With _cfg.Fields
                ' Defaults apply only when no tax property ID is set, so existing records keep
                ' their stored answers.
                If Not .TaxPropertyID.HasValue Then
                    ' default defaults
                    .EverRentedYNAnswerIDComboBox.SelectedValue = 1  ' no

                    If .InclSpouse_IsNo = True Then
                        ' Let's set this case in stone as they're all going to be the same anyway
                        .TSJTypeIDComboBox.SelectedValue = 1
                    End If
                End If
            End With

            Return New CustomMethodSuccess()

        End Function

        Friend Function MAIN_EDITADDRESSBUTTON_PostNav(sender As Object, e As EventArgs, dialogFields As Address.Editor.Fields) As ICustomMethodResult
            With _cfg.Fields
                ' A failed lookup or any result other than one row returns an error, leaving the
                ' UK flag unchanged.
                Dim r = RENNONOR.DataLayer.Country.Get(dialogFields.CountryIDComboBox.SelectedValue, False, False, False, Nothing)
                If Not r.Success Then Return New CustomMethodError(r)
                If Not r.IsSingleRow Then Return New CustomMethodSingleRowDataError(r)

                .CountryID_IsUK = r.Data.Rows(0).Field(Of Boolean)(Common.DAL.Silos.Country.Fields.ISUK)
                If .CountryID_IsUK <> True Then .EverRentedYNAnswerIDComboBox.SelectedValue = Nothing

                ' Runs last so the refreshed state sees the new flag and combo value.
                _cfg.BusinessLogic.RefreshState()

            End With
            Return New CustomMethodSuccess()
        End Function

    End Class

End Namespace
