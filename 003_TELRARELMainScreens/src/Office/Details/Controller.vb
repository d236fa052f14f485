' Connects the screen's save and cancel buttons, two combo boxes and ten text boxes to their
' handler methods on the business logic object, so user edits flow from the controls straight to
' that logic. The configuration must create its fields and business logic before building this
' controller, as Initialise does. State is a small read-only set of flags.
Option Explicit On
Option Infer Off
Imports RalnoRo.WinForms.Structures

Namespace Office.Details

  ''' <summary>
  ''' Immutable: the three flags can only be set through the constructor, and a default instance has
  ''' all of them False.
  ''' </summary>
  Public Structure State
    Public ReadOnly Property Add As Boolean
    Public ReadOnly Property Edit As Boolean
    Public ReadOnly Property IsNotEUST As Boolean

    Public Sub New(Add As Boolean, Edit As Boolean, IsNotEUST As Boolean)
      Me.Add = Add
      Me.Edit = Edit
      Me.IsNotEUST = IsNotEUST
    End Sub
  End Structure

  Public Class Controller

    ''' <summary>
    ''' Initialise only builds a Controller when none exists yet, so these handlers are attached
    ''' once per configuration rather than stacking on each re-initialise.
    ''' </summary>
    Public Sub New(config As Configuration)

      With config

        ' ------------------------------------------------------------------------------------------------------------------------------------------
        ' Buttons
        ' ------------------------------------------------------------------------------------------------------------------------------------------
        AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
        ' AddressOf captures the BusinessLogic instance that exists now, so if it were replaced
        ' later, events would still reach the old object.
        AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

        ' ------------------------------------------------------------------------------------------------------------------------------------------
        ' Combination Boxes
        ' ------------------------------------------------------------------------------------------------------------------------------------------
        AddHandler .Fields.CurrencyIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CurrencyIDComboBox_SelectedValueChanged
        ' SelectedValueChanged also fires when values are set in code, so the handlers may run
        ' while the screen is being populated as well as on user picks.
        AddHandler .Fields.EmailRemoteServerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.EmailRemoteServerIDComboBox_SelectedValueChanged

        ' ------------------------------------------------------------------------------------------------------------------------------------------
        ' TextBoxes
        ' ------------------------------------------------------------------------------------------------------------------------------------------
        AddHandler .Fields.EmailSignatureTextBox.TextChanged, AddressOf .BusinessLogic.EmailSignatureTextBox_TextChanged
        AddHandler .Fields.EngagementLetterAcceptanceTextTextBox.TextChanged, AddressOf .BusinessLogic.EngagementLetterAcceptanceTextTextBox_TextChanged
        AddHandler .Fields.EngagementLetterAcceptanceURLTextBox.TextChanged, AddressOf .BusinessLogic.EngagementLetterAcceptanceURLTextBox_TextChanged
        AddHandler .Fields.EngagementLetterInformationTextTextBox.TextChanged, AddressOf .BusinessLogic.EngagementLetterInformationTextTextBox_TextChanged
        AddHandler .Fields.EngagementLetterInformationURLTextBox.TextChanged, AddressOf .BusinessLogic.EngagementLetterInformationURLTextBox_TextChanged
        AddHandler .Fields.EngagementLetterTermsEmailTextTextBox.TextChanged, AddressOf .BusinessLogic.EngagementLetterTermsEmailTextTextBox_TextChanged
        AddHandler .Fields.EngagementLetterTermsInfoTextTextBox.TextChanged, AddressOf .BusinessLogic.EngagementLetterTermsInfoTextTextBox_TextChanged
        AddHandler .Fields.EngagementLetterTermsTextTextBox.TextChanged, AddressOf .BusinessLogic.EngagementLetterTermsTextTextBox_TextChanged
        AddHandler .Fields.EngagementLetterTermsURLTextBox.TextChanged, AddressOf .BusinessLogic.EngagementLetterTermsURLTextBox_TextChanged
        ' TextChanged fires on every keystroke, so each handler runs once per character typed.
        AddHandler .Fields.PhoneNoTextBox.TextChanged, AddressOf .BusinessLogic.PhoneNoTextBox_TextChanged

      End With

    End Sub

  End Class

End Namespace
