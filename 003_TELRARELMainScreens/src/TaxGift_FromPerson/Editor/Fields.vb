' Builds the controls and holds the record values for an editor screen where a gift or inheritance
' received from a person is entered. The constructor creates the header labels, the Close, Save
' and Delete buttons, and each data control with its caption label. Each data control and its
' label are put in the "TDO Submissions" security group, and each data control gets the LoadData
' permission type. The surrounding editor reaches everything through the public properties, so the
' constructor must run before any control is used. HeaderPanelUserInfoLabel is the one declared
' control that the constructor does not create.
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Interfaces

Namespace TaxGift_FromPerson.Editor
Public Class Fields
    Implements IFields

        ''' <summary>
        ''' Set once from the constructor argument; ReadOnly keeps it from being replaced
        ''' afterwards.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

#Region "Main Fields"

        ''' <summary>
        ''' These three header labels come from IFields, so code that only knows the interface can
        ''' still reach and show them.
        ''' </summary>
        Public Property HeaderPanelTitleLabel As Labels.Label Implements IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As Labels.Label Implements IFields.HeaderPanelSubTitleLabel
        Public Property HeaderPanelUserInfoLabel As Labels.Label Implements IFields.HeaderPanelUserInfoLabel

    ''' <summary>
    ''' Unlike the record values below, this nullable ID starts with a fixed value rather than
    ''' Nothing.
    ''' </summary>
    Public Property AppScreenID As Integer? = 4968

        ''' <summary>
        ''' The constructor creates these three buttons; only Save and Delete are given a security
        ''' group.
        ''' </summary>
        Public Property MainSaveButton As Button
        Public Property MainCancelButton As Button
        Public Property MainDeleteButton As Button

#End Region


        ''' <summary>
        ''' None of these record values is set by the constructor, so each stays Nothing until other
        ''' code assigns it.
        ''' </summary>
        Public Property GiftFullName As String = Nothing

        Public Property TaxGiftID As Integer? = Nothing
        Public Property TaxReturnID As Integer? = Nothing
        ''' <summary>
        ''' Nullable Booleans carry three states: True, False, and Nothing when no value has been
        ''' set.
        ''' </summary>
        Public Property InclSpouse_IsNo As Boolean? = Nothing
        Public Property TaxRelationshipID_IsOther As Boolean? = Nothing
        Public Property TaxReturnStatusID_IsFinal As Boolean? = Nothing
        
        Public Property VersionNo As Integer? = Nothing

        Public Sub New(configuration As Configuration)

            _cfg = configuration

            ' Font size 14 in white with a fixed caption; the subtitle below uses size 12 in
            ' yellow and gets no caption here.
            HeaderPanelTitleLabel = New Labels.Label With {
                .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False),
                .ForeColor = Color.White,
                .Caption = "Gift or Inheritance From Person"
            }

            HeaderPanelSubTitleLabel = New Labels.Label With {
                .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12, False, False),
                .ForeColor = Color.Yellow
            }

            ' Cancel gets a Name but no security group. By WinForms convention the ampersand in
            ' "&Close" marks the access-key letter, and DefaultTabStop False applies to all three
            ' buttons.
            MainCancelButton = New Button With {
                .Name = "CancelButton",
                .Caption = "&Close",
                .Height = 29,
                .DefaultTabStop = False
            }

            ' IsDataAction is set only on Save and Delete, which are also the only buttons
            ' restricted to the security group.
            MainSaveButton = New Button With {
                .IsDataAction = True,
                .Caption = "&Save",
                .Height = 29,
                .DefaultTabStop = False
            }
            MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"
            
            MainDeleteButton = New Button With {
                .IsDataAction = True,
                .Caption = "&Delete",
                .Height = 29,
                .DefaultTabStop = False
            }
            MainDeleteButton.ControlPermissions.SecurityGroup = "TDO Submissions"
            
            ' Every data control follows the same steps: create it with a Name, height 23 and its
            ' limits, set the security group and the LoadData permission type, then create its
            ' label in the same group. A trailing asterisk in a label's caption matches IsRequired
            ' True on its control.
            CurrencyIDComboBox = New ComboBoxes.ComboBox With {
                .Name = "CurrencyIDComboBox" _
            , .IsRequired = True,.Height = 23}
                    
            CurrencyIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            CurrencyIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.LoadData
                
            CurrencyIDComboBox_Label = New Labels.Label With {.Caption="Currency: *"}
            CurrencyIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
            
            ' Values are limited to 0 through 100,000,000,000. The "n2" format shows two decimal
            ' places with group separators, so 1234.5 shows as 1,234.50 under a culture that uses
            ' commas and points.
            GiftAmtTextBox = New RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {
                .Name = "GiftAmtTextBox" _
            , .IsRequired = True, .MinValue = 0, .MaxValue = 100000000000D, .MaxLength = 28, .FormatString = "n2",.Height = 23}
                    
            GiftAmtTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            GiftAmtTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.LoadData
                
            GiftAmtTextBox_Label = New Labels.Label With {.Caption="Gift Amt: *"}
            GiftAmtTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
            
            ' CDate reads these strings with the current culture, but day and month are both 01,
            ' so each bound is 1 January in both day-first and month-first cultures. "dd MMM yyyy"
            ' shows a two-digit day, an abbreviated month name and a four-digit year.
            GiftDateDatePicker = New RalnoRo.WinForms.Controls.DateTimePickers.DatePicker With {
                .Name = "GiftDateDatePicker" _
            , .IsRequired = True, .MinValue = CDate("01/01/1900"), .MaxValue = CDate("01/01/2050"), .FormatString = "dd MMM yyyy",.Height = 23}
                    
            GiftDateDatePicker.ControlPermissions.SecurityGroup = "TDO Submissions"
            GiftDateDatePicker.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.LoadData
                
            GiftDateDatePicker_Label = New Labels.Label With {.Caption="Gift Date: *"}
            GiftDateDatePicker_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
            
            ' Required multi-line text of up to 255 characters.
            GiftDescTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
                .Name = "GiftDescTextBox" _
            , .IsRequired = True, .MaxLength = 255, .IsMultiLine = True,.Height = 23}
                    
            GiftDescTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            GiftDescTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.LoadData
                
            GiftDescTextBox_Label = New Labels.Label With {.Caption="Gift Description: *"}
            GiftDescTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
            
            ' Optional field: there is no IsRequired and no asterisk in its label, but it keeps
            ' the same 255-character multi-line setup as the description.
            GiftReasonTextTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
                .Name = "GiftReasonTextTextBox" _
            , .MaxLength = 255, .IsMultiLine = True,.Height = 23}
                    
            GiftReasonTextTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            GiftReasonTextTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.LoadData
                
            GiftReasonTextTextBox_Label = New Labels.Label With {.Caption="Reason for Gift:"}
            GiftReasonTextTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
            
            ' Required single-line text; its label says "From Name", which differs from the
            ' control's name.
            GiftToFromTextTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
                .Name = "GiftToFromTextTextBox" _
            , .IsRequired = True, .MaxLength = 255,.Height = 23}
                    
            GiftToFromTextTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            GiftToFromTextTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.LoadData
                
            GiftToFromTextTextBox_Label = New Labels.Label With {.Caption="From Name: *"}
            GiftToFromTextTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
            
            ' Optional single-line text; nothing here links it to the relationship combo box or to
            ' the TaxRelationshipID_IsOther flag.
            OtherRelationshipTextTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
                .Name = "OtherRelationshipTextTextBox" _
            , .MaxLength = 255,.Height = 23}
                    
            OtherRelationshipTextTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            OtherRelationshipTextTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.LoadData
                
            OtherRelationshipTextTextBox_Label = New Labels.Label With {.Caption="Other Relationship:"}
            OtherRelationshipTextTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
            
            ' Required combo box; no items are loaded here.
            TaxRelationshipIDComboBox = New ComboBoxes.ComboBox With {
                .Name = "TaxRelationshipIDComboBox" _
            , .IsRequired = True,.Height = 23}
                    
            TaxRelationshipIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            TaxRelationshipIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.LoadData
                
            TaxRelationshipIDComboBox_Label = New Labels.Label With {.Caption="Relationship Type: *"}
            TaxRelationshipIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
            
            ' Required combo box captioned "Gift Relates To"; like the other combo boxes, it gets
            ' no data source in this constructor.
            TSJTypeIDComboBox = New ComboBoxes.ComboBox With {
                .Name = "TSJTypeIDComboBox" _
            , .IsRequired = True,.Height = 23}
                    
            TSJTypeIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            TSJTypeIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.LoadData
                
            TSJTypeIDComboBox_Label = New Labels.Label With {.Caption="Gift Relates To: *"}
            TSJTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
            
        End Sub

    ''' <summary>
    ''' The control properties are declared after the constructor but are filled inside it, so each
    ''' is Nothing until construction finishes.
    ''' </summary>
    Public Property CurrencyIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property CurrencyIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    Public Property GiftAmtTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    ''' <summary>
    ''' Generic over Decimal, so MinValue, MaxValue and the entered value are Decimals, which keeps
    ''' amounts free of floating-point rounding.
    ''' </summary>
    Public Property GiftAmtTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
    Public Property GiftDateDatePicker_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property GiftDateDatePicker As RalnoRo.WinForms.Controls.DateTimePickers.DatePicker
    Public Property GiftDescTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property GiftDescTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property GiftReasonTextTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property GiftReasonTextTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property GiftToFromTextTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property GiftToFromTextTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property OtherRelationshipTextTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property OtherRelationshipTextTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property TaxRelationshipIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property TaxRelationshipIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    Public Property TSJTypeIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property TSJTypeIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
End Class
End Namespace
