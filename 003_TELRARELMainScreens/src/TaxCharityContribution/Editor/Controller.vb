' Declares an add/edit flag pair and a controller whose constructor routes the dialog's button
' clicks and field change events to handlers on the configuration's BusinessLogic.
Namespace TaxCharityContribution.Editor
''' <summary>
''' Immutable: both flags can be set only through the constructor.
''' </summary>
Public Structure State
    
    Public Sub New(Add As Boolean, Edit As Boolean)
        Me.Add = Add
        Me.Edit = Edit
    End Sub 
    Public ReadOnly Property Add As Boolean
    Public ReadOnly Property Edit As Boolean
End Structure

Public Class Controller
    ''' <summary>
    ''' Needs config.Fields and config.BusinessLogic already built. The handlers are attached once
    ''' here and are not removed by this class.
    ''' </summary>
    Public Sub New(config as configuration)
        With config
            AddHandler .Fields.MainDeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click
            AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
            AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
            AddHandler .Fields.Main_EditAddressButton.Click, AddressOf .BusinessLogic.MAIN_EDITADDRESSBUTTON_Click
            AddHandler .Fields.CharityNameTextBox.TextChanged, AddressOf .BusinessLogic.CharityNameTextBox_TextChanged
            AddHandler .Fields.CostAmtTextBox.TextChanged, AddressOf .BusinessLogic.CostAmtTextBox_TextChanged
            AddHandler .Fields.DonationDateDatePicker.ValueChanged, AddressOf .BusinessLogic.DonationDateDatePicker_ValueChanged
            AddHandler .Fields.FairMarketValueTextBox.TextChanged, AddressOf .BusinessLogic.FairMarketValueTextBox_TextChanged
            AddHandler .Fields.NotesTextBox.TextChanged, AddressOf .BusinessLogic.NotesTextBox_TextChanged
            AddHandler .Fields.PropertyAcquiredDateDatePicker.ValueChanged, AddressOf .BusinessLogic.PropertyAcquiredDateDatePicker_ValueChanged
        End With
    End Sub
End Class
End Namespace
