Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes

Namespace TaxReturn_FEIE.Editor
''' <summary>
''' Connects the editor's save and cancel buttons and its four combo boxes to matching BusinessLogic
''' handlers, all taken from one Configuration. The class keeps no fields, so after construction the
''' wiring lives only in the controls' event lists.
''' </summary>
Public Class Controller

    ''' <summary>
    ''' Handlers are attached once per Controller; Configuration creates only one, so each click or
    ''' selection change reaches BusinessLogic exactly once.
    ''' </summary>
    Public Sub New(config As Configuration)
        With config
            ' Each AddressOf binds to the BusinessLogic instance config holds at this moment, so
            ' later replacing it does not move the handlers.
            AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
            AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

            ' Applicant and spouse answer boxes get separate handlers, so each change reaches only
            ' its own method.
            AddHandler .Fields.FEIEYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.FEIEYNAnswerIDComboBox_SelectedValueChanged
            AddHandler .Fields.SpouseFEIEYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.SpouseFEIEYNAnswerIDComboBox_SelectedValueChanged

            ' The year boxes follow the same one-handler-per-person split as the answer boxes.
            AddHandler .Fields.FEIEYearComboBox.SelectedValueChanged, AddressOf .BusinessLogic.FEIEYearComboBox_SelectedValueChanged
            AddHandler .Fields.SpouseFEIEYearComboBox.SelectedValueChanged, AddressOf .BusinessLogic.SpouseFEIEYearComboBox_SelectedValueChanged
        End With
    End Sub

End Class
End Namespace
