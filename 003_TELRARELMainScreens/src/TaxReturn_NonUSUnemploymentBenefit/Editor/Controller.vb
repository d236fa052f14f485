' Connects the editor's button, grid and combo box events to their BusinessLogic handlers in its
' constructor, and keeps no state of its own.
Imports TELRAREL.Common
Imports TELRAREL.Common.BusinessLogic
Imports TELRAREL.Common.Enums
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports RalnoRo.WinForms.Controls

Namespace TaxReturn_NonUSUnemploymentBenefit.Editor
Public Class Controller

#Region "Constructors"

    Sub New(config As Configuration)

        ' This reads config.Fields and config.BusinessLogic, so Configuration must create both
        ' first. Each construction adds the handlers again, so building a second Controller on the
        ' same fields would run every handler twice.
        With config

            AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click

            AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

            AddHandler .Fields.Main_AddTaxUnemploymentBenefitButton.Click, AddressOf .BusinessLogic.MAIN_ADDTAXUNEMPLOYMENTBENEFITBUTTON_Click

            AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick

            AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick

            AddHandler .Fields.NonUSUnemploymentBenefitYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.NonUSUnemploymentBenefitYNAnswerIDComboBox_SelectedValueChanged

        End With

    End Sub

#End Region


End Class
End Namespace
