' Attaches the editor's save and cancel button clicks and the combo box's value changes to the
' BusinessLogic handlers.
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Enums

Namespace TaxReturn_USStudentLoan.Editor

#Region " Controller "

    Public Class Controller

        ''' <summary>
        ''' Reads Fields and BusinessLogic from the configuration, so both must already exist;
        ''' Initialise creates them before this.
        ''' </summary>
        Public Sub New(ByVal config As Configuration)
            With config

                AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click

                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

                AddHandler .Fields.USStudentLoanYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.USStudentLoanYNAnswerIDComboBox_SelectedValueChanged

            End With
        End Sub

    End Class

#End Region

End Namespace
