' Connects the editor's field events to BusinessLogic handlers: Click on both buttons, TextChanged
' on the notes and override hours, and Validated on the override hours.
Namespace ProjectEfficiency.Editor

    Public Class Controller

        ''' <summary>
        ''' Needs config.Fields and config.BusinessLogic created first, as Initialise does.
        ''' </summary>
        Public Sub New(ByVal config As Configuration)
            With config
                AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
                AddHandler .Fields.NotesTextBox.TextChanged, AddressOf .BusinessLogic.NotesTextBox_TextChanged
                AddHandler .Fields.OverrideEfficiencyHoursTextBox.TextChanged, AddressOf .BusinessLogic.OverrideEfficiencyHoursTextBox_TextChanged
                AddHandler .Fields.OverrideEfficiencyHoursTextBox.Validated, AddressOf .BusinessLogic.OverrideEfficiencyHoursTextBox_Validated
            End With
        End Sub

    End Class

End Namespace
