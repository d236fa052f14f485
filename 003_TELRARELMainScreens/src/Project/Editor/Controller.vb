Option Explicit On
Option Infer Off
Option Strict On

Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.TextBoxes
Namespace Project.Editor
    ''' <summary>
    ''' Connects the editor screen's controls, reached through a Configuration's Fields, to matching
    ''' handlers on that Configuration's BusinessLogic, so the controller keeps no state of its own
    ''' and the reactions to clicks, text edits, toggles and combo-box selections run in
    ''' BusinessLogic.
    ''' </summary>
    Public Class Controller

#Region "Constructor"

        ''' <summary>
        ''' Each field event is routed to one BusinessLogic handler. The config must already hold
        ''' Fields and BusinessLogic when this runs. Handlers are never removed, so a second
        ''' Controller on the same config would make every event fire twice.
        ''' </summary>
        Public Sub New(config As Configuration)
            ' Fields and BusinessLogic are read as each handler is added, so events stay bound to
            ' the BusinessLogic instance config held at that moment, even if it is replaced later.
            With config
                AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
                AddHandler .Fields.CCHFormIDTextBox.TextChanged, AddressOf .BusinessLogic.CCHFormIDTextBox_TextChanged
                ' The client selector has two routes: typing in it raises one handler, and its
                ' companion button raises a different one.
                AddHandler .Fields.ClientIDSelector.TextChanged, AddressOf .BusinessLogic.ClientIDSelector_TextChanged
                AddHandler .Fields.ClientIDSelector_Button.Click, AddressOf .BusinessLogic.ClientIDSelectorButton_Click
                AddHandler .Fields.FormQtyTextBox.TextChanged, AddressOf .BusinessLogic.FormQtyTextBox_TextChanged
                AddHandler .Fields.IsUrgentCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsUrgentCheckBox_ToggleStateChanged
                AddHandler .Fields.NotesTextBox.TextChanged, AddressOf .BusinessLogic.NotesTextBox_TextChanged
                ' Combo boxes are hooked through SelectedValueChanged, while text boxes use
                ' TextChanged, so the two kinds of field report changes through different events.
                AddHandler .Fields.ProjectComplexityIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProjectComplexityIDComboBox_SelectedValueChanged
                AddHandler .Fields.ProjectComplexityNotesTextBox.TextChanged, AddressOf .BusinessLogic.ProjectComplexityNotesTextBox_TextChanged
                AddHandler .Fields.ProjectNameTextBox.TextChanged, AddressOf .BusinessLogic.ProjectNameTextBox_TextChanged
                AddHandler .Fields.ProjectTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProjectTypeIDComboBox_SelectedValueChanged
                ' The from and to tax years get separate handlers, and nothing here keeps the two
                ' values in step.
                AddHandler .Fields.TaxYearFromComboBox.SelectedValueChanged, AddressOf .BusinessLogic.TaxYearFromComboBox_SelectedValueChanged
                AddHandler .Fields.TaxYearToComboBox.SelectedValueChanged, AddressOf .BusinessLogic.TaxYearToComboBox_SelectedValueChanged
                AddHandler .Fields.FilingMethodIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.FilingMethodIDComboBox_SelectedValueChanged
                AddHandler .Fields.ParentProjectIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ParentProjectIDComboBox_SelectedValueChanged
            End With
        End Sub
#End Region

    End Class

End Namespace
