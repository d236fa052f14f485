' Wires the editor's controls to BusinessLogic: the constructor, given a Configuration whose
' Fields and BusinessLogic already exist, attaches save, cancel, notes-text and both
' combo-selection events. Handlers are never removed, so each construction adds another set;
' Initialise builds it only while _controller is Nothing.
Option Explicit On
Option Strict On

Imports TELRAREL.Common.Constants
Imports TELRAREL.Common.Structures
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Constants

Namespace TaxReturn_ISA.Editor
Public Class Controller

    Sub New(config As Configuration)

        'Link Controller to Business Logic through Event Handlers
        'Establish Event Handlers for the Screen

        With config

            '* Main Screen Events
            '* --------------------
            AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
            AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

            '* --------------------

            AddHandler .Fields.ISANotesTextBox.TextChanged, AddressOf .BusinessLogic.ISANotesTextBox_TextChanged
            AddHandler .Fields.ISATypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ISATypeIDComboBox_SelectedValueChanged
            AddHandler .Fields.ISAYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ISAYNAnswerIDComboBox_SelectedValueChanged

        End With

    End Sub

End Class
End Namespace
