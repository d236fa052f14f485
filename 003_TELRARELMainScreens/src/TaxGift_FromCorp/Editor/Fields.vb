' Builds every control an editor screen for a gift from a foreign entity needs, and exposes each
' one through a public property for the screen to lay out and bind. The constructor writes
' straight into the backing fields of the auto-implemented properties, so each of those properties
' already holds a configured control when construction returns. Inputs come in pairs with a
' caption label. Every input, every caption label and both data-action buttons share one security
' group. The nullable record-state properties start as Nothing and are separate from the controls.
Option Strict On
Option Explicit On
Option Infer On

Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports TELRAREL.Common.BusinessObject


Namespace TaxGift_FromCorp.Editor

    Public Class Fields

        Implements IFields

#Region " IFields Implementation "

        ''' <summary>
        ''' Configuration handed to the constructor; read-only, so it is fixed for the life of this
        ''' instance.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Each control is created and given its display settings in one With block, then its
        ''' permission settings in the next. No control refers to another, so the blocks do not
        ''' depend on each other's order.
        ''' </summary>
        Public Sub New(ByVal configuration As Configuration)

            Me._cfg = configuration

            ' The title uses font size 14 and the subtitle below uses 12; both pass the same two
            ' False flags to GetFont, and only the title gets fixed caption text.
            Me._HeaderPanelTitleLabel = New Label
            With Me._HeaderPanelTitleLabel
                .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False)
                .ForeColor = Color.White
                .Caption = "Gift From Foreign Entity"
            End With

            ' No caption is set here; only the font and yellow colour are fixed, so the subtitle
            ' text comes from whoever assigns it.
            Me._HeaderPanelSubTitleLabel = New Label
            With Me._HeaderPanelSubTitleLabel
                .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12, False, False)
                .ForeColor = Color.Yellow
            End With

            ' Close is the only one of the three buttons given a Name and the only one with
            ' neither IsDataAction nor a security group, so it sits outside the permission setup
            ' applied to Save and Delete.
            Dim cancelButton As New Button
            With cancelButton
                .Name = "CancelButton"
                .Caption = "&Close"
                .Height = 29
                .DefaultTabStop = False
            End With
            Me._MainCancelButton = cancelButton

            ' IsDataAction marks Save as acting on data, and the block below puts it in the same
            ' security group as the input fields; Delete is set up the same way.
            Dim saveButton As New Button
            With saveButton
                .IsDataAction = True
                .Caption = "&Save"
                .Height = 29
                .DefaultTabStop = False
            End With
            With saveButton
                With saveButton.ControlPermissions
                    .SecurityGroup = "TDO Submissions"
                End With
            End With
            Me._MainSaveButton = saveButton

            Dim deleteButton As New Button
            With deleteButton
                .IsDataAction = True
                .Caption = "&Delete"
                .Height = 29
                .DefaultTabStop = False
            End With
            With deleteButton
                With deleteButton.ControlPermissions
                    .SecurityGroup = "TDO Submissions"
                End With
            End With
            Me._MainDeleteButton = deleteButton

            ' A currency selection is required; no list items are added to this combo box in this
            ' file.
            Me._CurrencyIDComboBox = New ComboBox
            With Me._CurrencyIDComboBox
                .Name = "CurrencyIDComboBox"
                .IsRequired = True
                .Height = 23
            End With
            ' Input controls also set DesignPermissionType to None alongside the shared security
            ' group, which their caption labels do not.
            With Me._CurrencyIDComboBox
                With .ControlPermissions
                    .SecurityGroup = "TDO Submissions"
                    .DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.None
                End With
            End With
            ' Captions ending in " *" match exactly the controls flagged IsRequired. The reason
            ' label has no asterisk because its text box is the one input left optional, so keep
            ' caption and flag in step when changing either.
            Me._CurrencyIDComboBox_Label = New Label
            With Me._CurrencyIDComboBox_Label
                .Caption = "Currency: *"
            End With
            With Me._CurrencyIDComboBox_Label
                With .ControlPermissions
                    .SecurityGroup = "TDO Submissions"
                End With
            End With
            ' Typed as Decimal, so the amount is held as an exact base-10 value rather than a
            ' binary floating-point one.
            Me._GiftAmtTextBox = New MaskedNumericTextBox(Of Decimal)
            With Me._GiftAmtTextBox
                .Name = "GiftAmtTextBox"
                .IsRequired = True
                ' The bounds run from 0 to 100,000,000,000, so negative amounts fall outside the
                ' accepted range.
                .MinValue = 0
                .MaxValue = 100000000000D
                .MaxLength = 28
                ' "n2" is the .NET numeric format with group separators and two decimals; under an
                ' English culture 1234.5 displays as 1,234.50.
                .FormatString = "n2"
                .Height = 23
            End With
            With Me._GiftAmtTextBox
                With .ControlPermissions
                    .SecurityGroup = "TDO Submissions"
                    .DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.None
                End With
            End With
            Me._GiftAmtTextBox_Label = New Label
            With Me._GiftAmtTextBox_Label
                .Caption = "Gift Amt: *"
            End With
            With Me._GiftAmtTextBox_Label
                With .ControlPermissions
                    .SecurityGroup = "TDO Submissions"
                End With
            End With
            Me._GiftCorpTypeIDComboBox = New ComboBox
            With Me._GiftCorpTypeIDComboBox
                .Name = "GiftCorpTypeIDComboBox"
                .IsRequired = True
                .Height = 23
            End With
            With Me._GiftCorpTypeIDComboBox
                With .ControlPermissions
                    .SecurityGroup = "TDO Submissions"
                    .DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.None
                End With
            End With
            Me._GiftCorpTypeIDComboBox_Label = New Label
            With Me._GiftCorpTypeIDComboBox_Label
                .Caption = "Corporation or Partnership?: *"
            End With
            With Me._GiftCorpTypeIDComboBox_Label
                With .ControlPermissions
                    .SecurityGroup = "TDO Submissions"
                End With
            End With
            ' The date is required and bounded by the MinValue and MaxValue set below.
            Me._GiftDateDatePicker = New DatePicker
            With Me._GiftDateDatePicker
                .Name = "GiftDateDatePicker"
                .IsRequired = True
                ' CDate parses using the current culture, but 01/01 reads the same whether the
                ' culture puts day or month first, so both bounds resolve to the first of January
                ' either way.
                .MinValue = CDate("01/01/1900")
                .MaxValue = CDate("01/01/2050")
                ' The pattern shows a two-digit day, an abbreviated month name and a four-digit
                ' year, so the seventh of March appears as 07 Mar followed by the year.
                .FormatString = "dd MMM yyyy"
                .Height = 23
            End With
            With Me._GiftDateDatePicker
                With .ControlPermissions
                    .SecurityGroup = "TDO Submissions"
                    .DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.None
                End With
            End With
            Me._GiftDateDatePicker_Label = New Label
            With Me._GiftDateDatePicker_Label
                .Caption = "Gift Date: *"
            End With
            With Me._GiftDateDatePicker_Label
                With .ControlPermissions
                    .SecurityGroup = "TDO Submissions"
                End With
            End With
            ' Description and reason both take multi-line text of at most 255 characters; only the
            ' description is flagged required.
            Me._GiftDescTextBox = New NonMaskedTextBox
            With Me._GiftDescTextBox
                .Name = "GiftDescTextBox"
                .IsRequired = True
                .MaxLength = 255
                .IsMultiLine = True
                .Height = 23
            End With
            With Me._GiftDescTextBox
                With .ControlPermissions
                    .SecurityGroup = "TDO Submissions"
                    .DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.None
                End With
            End With
            Me._GiftDescTextBox_Label = New Label
            With Me._GiftDescTextBox_Label
                .Caption = "Gift Description: *"
            End With
            With Me._GiftDescTextBox_Label
                With .ControlPermissions
                    .SecurityGroup = "TDO Submissions"
                End With
            End With
            Me._GiftReasonTextTextBox = New NonMaskedTextBox
            With Me._GiftReasonTextTextBox
                .Name = "GiftReasonTextTextBox"
                .MaxLength = 255
                .IsMultiLine = True
                .Height = 23
            End With
            With Me._GiftReasonTextTextBox
                With .ControlPermissions
                    .SecurityGroup = "TDO Submissions"
                    .DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.None
                End With
            End With
            Me._GiftReasonTextTextBox_Label = New Label
            With Me._GiftReasonTextTextBox_Label
                .Caption = "Reason for Gift:"
            End With
            With Me._GiftReasonTextTextBox_Label
                With .ControlPermissions
                    .SecurityGroup = "TDO Submissions"
                End With
            End With
            ' The corporation name is single-line, required, and capped at 255 characters like the
            ' other text boxes.
            Me._GiftToFromTextTextBox = New NonMaskedTextBox
            With Me._GiftToFromTextTextBox
                .Name = "GiftToFromTextTextBox"
                .IsRequired = True
                .MaxLength = 255
                .Height = 23
            End With
            With Me._GiftToFromTextTextBox
                With .ControlPermissions
                    .SecurityGroup = "TDO Submissions"
                    .DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.None
                End With
            End With
            Me._GiftToFromTextTextBox_Label = New Label
            With Me._GiftToFromTextTextBox_Label
                .Caption = "Corporation Name: *"
            End With
            With Me._GiftToFromTextTextBox_Label
                With .ControlPermissions
                    .SecurityGroup = "TDO Submissions"
                End With
            End With
            ' What the gift relates to is a required selection, configured the same way as the
            ' other two combo boxes.
            Me._TSJTypeIDComboBox = New ComboBox
            With Me._TSJTypeIDComboBox
                .Name = "TSJTypeIDComboBox"
                .IsRequired = True
                .Height = 23
            End With
            With Me._TSJTypeIDComboBox
                With .ControlPermissions
                    .SecurityGroup = "TDO Submissions"
                    .DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.None
                End With
            End With
            Me._TSJTypeIDComboBox_Label = New Label
            With Me._TSJTypeIDComboBox_Label
                .Caption = "Gift Relates To: *"
            End With
            With Me._TSJTypeIDComboBox_Label
                With .ControlPermissions
                    .SecurityGroup = "TDO Submissions"
                End With
            End With
        End Sub

        ''' <summary>
        ''' Only the three header labels name their IFields members through explicit Implements
        ''' clauses.
        ''' </summary>
        Public Property HeaderPanelTitleLabel() As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel() As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
        ''' <summary>
        ''' The user-info label is not created in the constructor, so it stays Nothing unless
        ''' assigned from outside.
        ''' </summary>
        Public Property HeaderPanelUserInfoLabel() As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel
        ''' <summary>
        ''' The screen identifier defaults to 4969 on every instance; being Integer? it can still be
        ''' set to Nothing.
        ''' </summary>
        Public Property AppScreenID() As Integer? = CType(4969, Integer?)
        Public Property MainSaveButton() As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property MainCancelButton() As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property MainDeleteButton() As RalnoRo.WinForms.Controls.Buttons.Button

#End Region
        ''' <summary>
        ''' Starts as Nothing rather than an empty string.
        ''' </summary>
        Public Property GiftFullName() As String = Nothing

        ''' <summary>
        ''' Record-state values default to Nothing, which their nullable types keep distinct from a
        ''' real 0 or False.
        ''' </summary>
        Public Property TaxGiftID() As Integer? = Nothing
        Public Property TaxReturnID() As Integer? = Nothing
        ''' <summary>
        ''' Flags named with _IsNo and _IsFinal have three states: True, False, or Nothing while
        ''' unset.
        ''' </summary>
        Public Property InclSpouse_IsNo() As Boolean? = Nothing
        Public Property TaxReturnStatusID_IsFinal() As Boolean? = Nothing
        Public Property VersionNo() As Integer? = Nothing
        ''' <summary>
        ''' Each label and control pair below holds the instance built in the constructor through
        ''' its backing field.
        ''' </summary>
        Public Property CurrencyIDComboBox_Label() As Label
        Public Property CurrencyIDComboBox() As ComboBox
        Public Property GiftAmtTextBox_Label() As Label
        Public Property GiftAmtTextBox() As MaskedNumericTextBox(Of Decimal)
        Public Property GiftCorpTypeIDComboBox_Label() As Label
        Public Property GiftCorpTypeIDComboBox() As ComboBox
        Public Property GiftDateDatePicker_Label() As Label
        Public Property GiftDateDatePicker() As DatePicker
        Public Property GiftDescTextBox_Label() As Label
        Public Property GiftDescTextBox() As NonMaskedTextBox
        Public Property GiftReasonTextTextBox_Label() As Label
        Public Property GiftReasonTextTextBox() As NonMaskedTextBox
        Public Property GiftToFromTextTextBox_Label() As Label
        Public Property GiftToFromTextTextBox() As NonMaskedTextBox
        Public Property TSJTypeIDComboBox_Label() As Label
        Public Property TSJTypeIDComboBox() As ComboBox
    End Class

End Namespace
