' Holds two editor hooks that share one configuration: after initialisation one presets a combo
' value on new records only, and the other, raised with event arguments, derives the two-year
' ownership flag from two date pickers, clears three dependent answers when the flag is off, then
' refreshes business-logic state.
Imports RalnoRo.WinForms.Base
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.ViewProperty
Imports TELRAREL.Main.[Shared]

Namespace TaxCapitalGainProperty.Editor

    Public Class CustomMethods
        Inherits RalnoRo.WinForms.Base.CustomMethods

        Private ReadOnly _cfg As Configuration

        Friend Sub New(config As Configuration)
            _cfg = config
        End Sub


        Friend Function PostInitialise() As ICustomMethodResult

            With _cfg.Fields

                ' Only a record without an ID gets the preset, so an existing record keeps its
                ' stored type.
                If Not .TaxCapitalGainPropertyID.HasValue Then
                    If .InclSpouse_IsNo = True Then
                        .TSJTypeIDComboBox.SelectedValue = 1
                    End If
                End If

            End With

            Return New CustomMethodSuccess()

        End Function

        Friend Function CalcIsOwned2Years(sender As Object, e As EventArgs) As ICustomMethodResult

            With _cfg.Fields

                Dim saleDate As Date? = CType(.SaleDateDatePicker, RalnoRo.WinForms.Controls.DateTimePickers.DateTimePicker).Value
                Dim purchaseDate As Date? = CType(.PurchaseDateDatePicker, RalnoRo.WinForms.Controls.DateTimePickers.DateTimePicker).Value

                If saleDate Is Nothing Then
                    .IsOwned2YearsCheckBox.IsChecked = False
                ElseIf purchaseDate Is Nothing Then
                    .IsOwned2YearsCheckBox.IsChecked = False
                Else
                    ' DateDiff with DateInterval.Year counts calendar-year boundaries crossed, not
                    ' whole years elapsed: a December purchase and a January sale two years later
                    ' give 2.
                    .IsOwned2YearsCheckBox.IsChecked = DateDiff(DateInterval.Year, purchaseDate.Value, saleDate.Value) >= 2
                End If

                ' A missing date and a short holding both reach this branch and clear the answers.
                If Not .IsOwned2YearsCheckBox.IsChecked Then
                    .PrimaryResidenceYNAnswerIDComboBox.SelectedValue = Nothing
                    .OtherSaleYNAnswerIDComboBox.SelectedValue = Nothing
                    .HomeExclusionYNAnswerIDComboBox.SelectedValue = Nothing
                End If

                ' Runs after the flag and answers are set, so the refresh sees their new values.
                _cfg.BusinessLogic.RefreshState()

            End With

            Return New CustomMethodSuccess()

        End Function

    End Class

End Namespace
