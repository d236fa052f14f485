' Builds and exposes the controls an improvement editor lays out: header labels, Close/Save/Delete
' buttons, and an input control with a caption label for each editable value. The constructor
' creates every control up front with its limits, display format, required flag and permission
' settings, so callers only need to read the properties afterwards. The setters still allow any
' control to be replaced. The three nullable ID properties are plain holders with no side effects,
' unlike their counterparts on SpawnParameters. Save, Delete, every input and every field label
' share one security group, while Close and the header labels have none.
Namespace TaxCapitalGainPropertyImprovement.Editor

    Public Class Fields
        Implements RalnoRo.WinForms.Interfaces.IFields

        ''' <summary>
        ''' Set once from the constructor argument; being ReadOnly, it cannot be reassigned after
        ''' construction.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Of the three header labels only the title and subtitle are created by the constructor,
        ''' so HeaderPanelUserInfoLabel stays Nothing until a caller assigns it.
        ''' </summary>
        Private _HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
        Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
            Get
                Return _HeaderPanelTitleLabel
            End Get
            Set(ByVal value As RalnoRo.WinForms.Controls.Labels.Label)
                _HeaderPanelTitleLabel = value
            End Set
        End Property
        Private _HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
        Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
            Get
                Return _HeaderPanelSubTitleLabel
            End Get
            Set(ByVal value As RalnoRo.WinForms.Controls.Labels.Label)
                _HeaderPanelSubTitleLabel = value
            End Set
        End Property
        Private _HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label
        Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel
            Get
                Return _HeaderPanelUserInfoLabel
            End Get
            Set(ByVal value As RalnoRo.WinForms.Controls.Labels.Label)
                _HeaderPanelUserInfoLabel = value
            End Set
        End Property

        ''' <summary>
        ''' Defaults to a fixed screen number; because it is nullable and settable, the owner of
        ''' this object can overwrite or clear it.
        ''' </summary>
        Private _AppScreenID As Integer? = 5502
        Public Property AppScreenID As Integer?
            Get
                Return _AppScreenID
            End Get
            Set(ByVal value As Integer?)
                _AppScreenID = value
            End Set
        End Property

        Private _MainSaveButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property MainSaveButton As RalnoRo.WinForms.Controls.Buttons.Button
            Get
                Return _MainSaveButton
            End Get
            Set(ByVal value As RalnoRo.WinForms.Controls.Buttons.Button)
                _MainSaveButton = value
            End Set
        End Property
        Private _MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button
            Get
                Return _MainCancelButton
            End Get
            Set(ByVal value As RalnoRo.WinForms.Controls.Buttons.Button)
                _MainCancelButton = value
            End Set
        End Property
        Private _MainDeleteButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property MainDeleteButton As RalnoRo.WinForms.Controls.Buttons.Button
            Get
                Return _MainDeleteButton
            End Get
            Set(ByVal value As RalnoRo.WinForms.Controls.Buttons.Button)
                _MainDeleteButton = value
            End Set
        End Property

        ''' <summary>
        ''' Plain holders for the record keys. Setting them has no other effect, whereas the
        ''' matching SpawnParameters properties also turn HasSpawnCallValue on.
        ''' </summary>
        Private _TaxCapitalGainPropertyID As Integer? = Nothing
        Public Property TaxCapitalGainPropertyID As Integer?
            Get
                Return _TaxCapitalGainPropertyID
            End Get
            Set(ByVal value As Integer?)
                _TaxCapitalGainPropertyID = value
            End Set
        End Property
        Private _TaxCapitalGainPropertyImprovementID As Integer? = Nothing
        Public Property TaxCapitalGainPropertyImprovementID As Integer?
            Get
                Return _TaxCapitalGainPropertyImprovementID
            End Get
            Set(ByVal value As Integer?)
                _TaxCapitalGainPropertyImprovementID = value
            End Set
        End Property
        Private _TaxReturnID As Integer? = Nothing
        Public Property TaxReturnID As Integer?
            Get
                Return _TaxReturnID
            End Get
            Set(ByVal value As Integer?)
                _TaxReturnID = value
            End Set
        End Property

        ''' <summary>
        ''' The currency combo has no caption label property, so the constructor creates only its
        ''' input control.
        ''' </summary>
        Private _CurrencyIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        Public Property CurrencyIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
            Get
                Return _CurrencyIDComboBox
            End Get
            Set(ByVal value As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox)
                _CurrencyIDComboBox = value
            End Set
        End Property
        ''' <summary>
        ''' Each remaining input is paired with a _Label property holding its caption, and the
        ''' constructor creates both members of each pair together.
        ''' </summary>
        Private _ImprovementAmtTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property ImprovementAmtTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
            Get
                Return _ImprovementAmtTextBox_Label
            End Get
            Set(ByVal value As RalnoRo.WinForms.Controls.Labels.Label)
                _ImprovementAmtTextBox_Label = value
            End Set
        End Property
        ''' <summary>
        ''' Typed over Decimal, so the amount is held as an exact decimal value rather than binary
        ''' floating point.
        ''' </summary>
        Private _ImprovementAmtTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
        Public Property ImprovementAmtTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
            Get
                Return _ImprovementAmtTextBox
            End Get
            Set(ByVal value As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal))
                _ImprovementAmtTextBox = value
            End Set
        End Property
        Private _ImprovementDateDatePicker_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property ImprovementDateDatePicker_Label As RalnoRo.WinForms.Controls.Labels.Label
            Get
                Return _ImprovementDateDatePicker_Label
            End Get
            Set(ByVal value As RalnoRo.WinForms.Controls.Labels.Label)
                _ImprovementDateDatePicker_Label = value
            End Set
        End Property
        Private _ImprovementDateDatePicker As RalnoRo.WinForms.Controls.DateTimePickers.DatePicker
        Public Property ImprovementDateDatePicker As RalnoRo.WinForms.Controls.DateTimePickers.DatePicker
            Get
                Return _ImprovementDateDatePicker
            End Get
            Set(ByVal value As RalnoRo.WinForms.Controls.DateTimePickers.DatePicker)
                _ImprovementDateDatePicker = value
            End Set
        End Property
        Private _ImprovementTypeIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property ImprovementTypeIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
            Get
                Return _ImprovementTypeIDComboBox_Label
            End Get
            Set(ByVal value As RalnoRo.WinForms.Controls.Labels.Label)
                _ImprovementTypeIDComboBox_Label = value
            End Set
        End Property
        Private _ImprovementTypeIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        Public Property ImprovementTypeIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
            Get
                Return _ImprovementTypeIDComboBox
            End Get
            Set(ByVal value As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox)
                _ImprovementTypeIDComboBox = value
            End Set
        End Property
        Private _OtherImprovementTextTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property OtherImprovementTextTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
            Get
                Return _OtherImprovementTextTextBox_Label
            End Get
            Set(ByVal value As RalnoRo.WinForms.Controls.Labels.Label)
                _OtherImprovementTextTextBox_Label = value
            End Set
        End Property
        Private _OtherImprovementTextTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property OtherImprovementTextTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
            Get
                Return _OtherImprovementTextTextBox
            End Get
            Set(ByVal value As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox)
                _OtherImprovementTextTextBox = value
            End Set
        End Property
        Private _PropertyShortAddressTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property PropertyShortAddressTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
            Get
                Return _PropertyShortAddressTextBox_Label
            End Get
            Set(ByVal value As RalnoRo.WinForms.Controls.Labels.Label)
                _PropertyShortAddressTextBox_Label = value
            End Set
        End Property
        Private _PropertyShortAddressTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property PropertyShortAddressTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
            Get
                Return _PropertyShortAddressTextBox
            End Get
            Set(ByVal value As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox)
                _PropertyShortAddressTextBox = value
            End Set
        End Property

        ''' <summary>
        ''' Each statement configures only the control it has just created, so the order of creation
        ''' carries no dependencies between controls.
        ''' </summary>
        Public Sub New(configuration As Configuration)

            _cfg = configuration

            ' The title gets font size argument 14 and white text with a fixed caption. The
            ' subtitle gets 12 and yellow text but no caption, so its text must be supplied later.
            _HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
                        .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False),
                        .ForeColor = Color.White,
                        .Caption = "Real Property Improvement"
                        }
            _HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
                            .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12, False, False),
                            .ForeColor = Color.Yellow
                            }
            ' Close has a name but no security group and no data-action flag. Save and Delete have
            ' IsDataAction set and are assigned to the security group. All three share height 29
            ' and have DefaultTabStop turned off.
            _MainCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
            _MainSaveButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
            _MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"
            _MainDeleteButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.IsDataAction = True, .Caption = "&Delete", .Height = 29, .DefaultTabStop = False}
            _MainDeleteButton.ControlPermissions.SecurityGroup = "TDO Submissions"
            ' Required, and editable under DeleteUpdateEdit like most inputs. Nothing here fills
            ' its items; its lookup cache handle is kept separately in SCREENDATA.
            _CurrencyIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "CurrencyIDComboBox", .IsRequired = True, .Height = 23}
            _CurrencyIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            _CurrencyIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.DeleteUpdateEdit
            ' Accepts values from 0 up to 100,000,000,000 and displays them with format n2. For
            ' example, an entry of 1234.5 shows as 1,234.50 in a culture that groups with commas
            ' and uses a dot for decimals. MaxLength 28 limits the entered text length.
            _ImprovementAmtTextBox = New RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {.Name = "ImprovementAmtTextBox", .IsRequired = True, .MinValue = 0.0R, .MaxValue = 100000000000.0R, .MaxLength = 28, .FormatString = "n2", .Height = 23}
            _ImprovementAmtTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            _ImprovementAmtTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.DeleteUpdateEdit
            ' Captions ending in an asterisk belong to controls with IsRequired set. The Other
            ' Improvement caption has none because its text box is optional.
            _ImprovementAmtTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Improvement Amt: *"}
            _ImprovementAmtTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
            ' Bounds are given as strings, and values are shown with the pattern dd MMM yyyy: a
            ' two-digit day, an abbreviated month name and a four-digit year.
            _ImprovementDateDatePicker = New RalnoRo.WinForms.Controls.DateTimePickers.DatePicker With {.Name = "ImprovementDateDatePicker", .IsRequired = True, .MinValue = "01/01/1900", .MaxValue = "01/01/2050", .FormatString = "dd MMM yyyy", .Height = 23}
            _ImprovementDateDatePicker.ControlPermissions.SecurityGroup = "TDO Submissions"
            _ImprovementDateDatePicker.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.DeleteUpdateEdit
            _ImprovementDateDatePicker_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Improvement Date: *"}
            _ImprovementDateDatePicker_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
            ' Configured the same way as the currency combo: required, height 23 and
            ' DeleteUpdateEdit. It also has its own cache handle in SCREENDATA.
            _ImprovementTypeIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "ImprovementTypeIDComboBox", .IsRequired = True, .Height = 23}
            _ImprovementTypeIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            _ImprovementTypeIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.DeleteUpdateEdit
            _ImprovementTypeIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Improvement Type: *"}
            _ImprovementTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
            ' Optional free text capped at 50 characters; it is the only input here without
            ' IsRequired.
            _OtherImprovementTextTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "OtherImprovementTextTextBox", .MaxLength = 50, .Height = 23}
            _OtherImprovementTextTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            _OtherImprovementTextTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.DeleteUpdateEdit
            _OtherImprovementTextTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Other Improvement:"}
            _OtherImprovementTextTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
            ' Required like the other inputs, but its design permission type is Delete rather than
            ' the DeleteUpdateEdit given to every other input.
            _PropertyShortAddressTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "PropertyShortAddressTextBox", .IsRequired = True, .Height = 23}
            _PropertyShortAddressTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            _PropertyShortAddressTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Delete
            _PropertyShortAddressTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Real Property Capital Gain: *"}
            _PropertyShortAddressTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

        End Sub

    End Class

End Namespace
