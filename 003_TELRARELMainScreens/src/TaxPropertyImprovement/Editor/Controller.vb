' Connects the editor's button and value-change events to the matching BusinessLogic handlers in
' its constructor and keeps no state of its own. It must be constructed after the configuration's
' Fields and BusinessLogic exist, which Initialise ensures. No handler is removed here, so each
' link lasts as long as the controls do.
Option Strict On

Imports System.ComponentModel
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Structures

Namespace TaxPropertyImprovement.Editor

  Public Class Controller

    Public Sub New(config As Configuration)

      With config

        ' Register control events to this controller

        AddHandler .Fields.MainDeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click
        AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
        AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

        ' Every editable input reports its value changes; PropertyShortAddressTextBox has no
        ' handler, so changing it triggers nothing here.
        AddHandler .Fields.CurrencyIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CurrencyIDComboBox_SelectedValueChanged
        AddHandler .Fields.ImprovementAmtTextBox.TextChanged, AddressOf .BusinessLogic.ImprovementAmtTextBox_TextChanged
        AddHandler .Fields.ImprovementDateDatePicker.ValueChanged, AddressOf .BusinessLogic.ImprovementDateDatePicker_ValueChanged
        AddHandler .Fields.ImprovementTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ImprovementTypeIDComboBox_SelectedValueChanged
        AddHandler .Fields.OtherImprovementTextTextBox.TextChanged, AddressOf .BusinessLogic.OtherImprovementTextTextBox_TextChanged

      End With

    End Sub

  End Class

End Namespace
