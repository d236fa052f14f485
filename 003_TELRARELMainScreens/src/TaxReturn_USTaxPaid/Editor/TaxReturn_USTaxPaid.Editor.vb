' Builds, in one constructor, every control the US tax payments screen exposes: header labels,
' action buttons, three yes/no combo boxes with caption labels, a read-only overpayment amount
' box, and two grids for IRS and US state payments. Each grid's columns are first stored in Shared
' properties of a nested structure, and only then is the grid created from that structure's type,
' keyed on the payment ID field of its list. Most data controls and every visible column carry the
' same security group string, while hidden columns and separators carry none. The nullable
' properties start as Nothing and are not filled in by this class.
Imports TELRAREL.Common.DAL.Silos

Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports Telerik.WinControls.UI

Namespace TaxReturn_USTaxPaid.Editor
''' <summary>
''' Implements IFields, but only the three header label properties are bound to interface members;
''' every other property is a plain public member reached through the concrete Fields type.
''' </summary>
Public Class Fields : Implements IFields

    ''' <summary>
    ''' Configuration handed to the constructor; ReadOnly, so it can be set only inside New and
    ''' never reassigned afterwards.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Creates controls first and grid columns after them, and builds each grid only once its
    ''' columns exist. Because the column holders are Shared, constructing another Fields overwrites
    ''' the column properties seen by every instance.
    ''' </summary>
    Public Sub New(configuration As Configuration)

        _cfg = configuration

        ' Both header fonts come from StyleHelper at 14 and 12 points. Only the title gets a fixed
        ' caption here; the yellow subtitle starts with no text.
        Me.HeaderPanelTitleLabel = New Label() With {.Font = StyleHelper.GetFont(14.0F, False, False), .ForeColor = Color.White, .Caption = "US Tax Payments"}
        Me.HeaderPanelSubTitleLabel = New Label() With {.Font = StyleHelper.GetFont(12.0F, False, False), .ForeColor = Color.Yellow}

        ' Close is the only button created here with neither IsDataAction nor a security group,
        ' unlike Save and the two add buttons.
        Me.MainCancelButton = New Button() With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
        Me.MainSaveButton = New Button() With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
        ' Save sits in the same security group as the data-entry controls and grids below.
        Me.MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"

        ' Following the WinForms mnemonic convention, the ampersand marks the access key. This
        ' button takes the d of Add and the IRS button takes the A, so the two do not share a key.
        Me.Main_AddTaxPayment_USStateButton = New Button() With {.Caption = "A&dd US State Tax Payment or Refund", .Name = "AddTaxPayment_USState", .Height = 23, .IsDataAction = True}
        Me.Main_AddTaxPayment_USStateButton.ControlPermissions.SecurityGroup = "TDO Submissions"

        Me.Main_AddTaxPayment_IRSButton = New Button() With {.Caption = "&Add IRS Tax Payment", .Name = "AddTaxPayment_IRS", .Height = 23, .IsDataAction = True}
        Me.Main_AddTaxPayment_IRSButton.ControlPermissions.SecurityGroup = "TDO Submissions"

        ' Each input follows one pattern: a control named after its property, the security group,
        ' a design permission, and then a caption label that receives only the security group.
        Me.IRSYNAnswerIDComboBox = New ComboBox() With {.Name = "IRSYNAnswerIDComboBox", .Height = 23}
        Me.IRSYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        ' All three yes/no combo boxes are Editable by design, unlike the overpayment amount box
        ' below.
        Me.IRSYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Editable
        Me.IRSYNAnswerIDComboBox_Label = New Label() With {.Caption = "IRS Tax Payments?:"}
        Me.IRSYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
        Me.USStateTaxYNAnswerIDComboBox = New ComboBox() With {.Name = "USStateTaxYNAnswerIDComboBox", .Height = 23}
        Me.USStateTaxYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        Me.USStateTaxYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Editable
        Me.USStateTaxYNAnswerIDComboBox_Label = New Label() With {.Caption = "US State Tax Payments?:"}
        Me.USStateTaxYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
        ' Generic numeric box typed to Decimal with format n2, so 1234.5 displays as 1,234.50
        ' under an en-US culture. Its design permission is ReadOnly, so the amount is shown rather
        ' than entered.
        Me.USTaxPriorYearOverpaymentAmtTextBox = New MaskedNumericTextBox(Of Decimal)() With {.Name = "USTaxPriorYearOverpaymentAmtTextBox", .FormatString = "n2", .Height = 23}
        Me.USTaxPriorYearOverpaymentAmtTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        Me.USTaxPriorYearOverpaymentAmtTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
        Me.USTaxPriorYearOverpaymentAmtTextBox_Label = New Label() With {.Caption = "Prior Year Overpayment:"}
        Me.USTaxPriorYearOverpaymentAmtTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
        ' Created after the state and overpayment controls; the creation order here does not
        ' follow the order in which the properties are declared.
        Me.USTaxYNAnswerIDComboBox = New ComboBox() With {.Name = "USTaxYNAnswerIDComboBox", .Height = 23}
        Me.USTaxYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        Me.USTaxYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Editable
        Me.USTaxYNAnswerIDComboBox_Label = New Label() With {.Caption = "US Tax Payments?:"}
        Me.USTaxYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

        ' Six bookkeeping columns come first in the IRS grid, all Hidden and with no caption or
        ' security group. Their names are string literals, whereas the data columns below take
        ' field constants from the list type.
        TaxPayment_IRSGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        TaxPayment_IRSGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        TaxPayment_IRSGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        TaxPayment_IRSGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The error button column is the only bookkeeping column with a value in the fourth
        ' argument (21) and a left pin, yet it stays Hidden like the others.
        TaxPayment_IRSGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        TaxPayment_IRSGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Hidden ID columns bound to TaxPayment_IRSList field constants; TAXPAYMENTID is also the
        ' key field passed to the Grid constructor below.
        TaxPayment_IRSGrid_Columns.TaxPaymentID = New GridColumn(TaxPayment_IRSList.Fields.TAXPAYMENTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        TaxPayment_IRSGrid_Columns.TaxReturnID = New GridColumn(TaxPayment_IRSList.Fields.TAXRETURNID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' vbCrLf splits the caption over two header lines. Both dd MMM yyyy strings give a
        ' two-digit day, an abbreviated month name and a four-digit year.
        TaxPayment_IRSGrid_Columns.TaxDate = New GridColumn(TaxPayment_IRSList.Fields.TAXDATE, ColumnType.Text, "Tax" & vbCrLf & "Payment Date", 90, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
        ' The descriptive text columns carry 25 in the eleventh argument and the security group in
        ' the fourteenth; hidden columns leave both as Nothing.
        TaxPayment_IRSGrid_Columns.TSJTypeName = New GridColumn(TaxPayment_IRSList.Fields.TSJTYPENAME, ColumnType.Text, "Paid By", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        TaxPayment_IRSGrid_Columns.TaxPaymentTypeName = New GridColumn(TaxPayment_IRSList.Fields.TAXPAYMENTTYPENAME, ColumnType.Text, "Payment" & vbCrLf & "or Refund?", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Separator-type column placed between the descriptive columns and the currency and amount
        ' pair. It is ReadOnly and has no security group.
        TaxPayment_IRSGrid_Columns.PreSeparator116866 = New GridColumn("PreSeparator116866", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Blank caption and right alignment, so the code sits beside the right-aligned amount that
        ' follows. It carries 3 where the other text columns carry 25.
        TaxPayment_IRSGrid_Columns.CurrencyCode = New GridColumn(TaxPayment_IRSList.Fields.CURRENCYCODE, ColumnType.Text, "", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 3, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Amount pairs a grouped two-decimal custom mask with n2, and both render 1234.5 as
        ' 1,234.50 in an en-US culture.
        TaxPayment_IRSGrid_Columns.TaxAmt = New GridColumn(TaxPayment_IRSList.Fields.TAXAMT, ColumnType.Numeric, "Tax Amt", 90, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)

        TaxPayment_IRSGrid_Columns.PaymentBasisTypeName = New GridColumn(TaxPayment_IRSList.Fields.PAYMENTBASISTYPENAME, ColumnType.Text, "Reason" & vbCrLf & "for Payment", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Link-icon column captioned >> and pinned right. It is the only Editable column and the
        ' only one with True in the seventh argument.
        TaxPayment_IRSGrid_Columns.EditTaxPayment_IRSButton = New GridColumn("TAXPAYMENT_IRSGRID_EDITTAXPAYMENT_IRSBUTTON", ColumnType.LinkIcon, ">>", 29, PinnedColumnPosition.Right, PermissionType.Editable, True, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' The grid is built from the column structure's type only after every column above is
        ' assigned. It is keyed on TAXPAYMENTID and Editable under the same security group; the US
        ' state grid repeats this call with its own types.
        TaxPayment_IRSGrid = New Grid("TaxPayment_IRSGrid", GetType(TaxPayment_IRSGrid_Columns), TaxPayment_IRSList.Fields.TAXPAYMENTID, PermissionType.Editable, False, False, False, False, False, False, "TDO Submissions", False, Nothing, Nothing, Nothing, False, True)

        ' The same six hidden bookkeeping columns as the IRS grid, held in a separate structure so
        ' each grid gets its own column objects.
        TaxPayment_USStateGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        TaxPayment_USStateGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        TaxPayment_USStateGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        TaxPayment_USStateGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        TaxPayment_USStateGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        TaxPayment_USStateGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Field constants here come from TaxPayment_USStateList rather than the IRS list, even
        ' where the column names match.
        TaxPayment_USStateGrid_Columns.TaxPaymentID = New GridColumn(TaxPayment_USStateList.Fields.TAXPAYMENTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        TaxPayment_USStateGrid_Columns.TaxReturnID = New GridColumn(TaxPayment_USStateList.Fields.TAXRETURNID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' The column this grid has beyond the IRS grid. It carries 50 where the other text columns
        ' carry 25.
        TaxPayment_USStateGrid_Columns.USStateName = New GridColumn(TaxPayment_USStateList.Fields.USSTATENAME, ColumnType.Text, "US State", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        TaxPayment_USStateGrid_Columns.TaxDate = New GridColumn(TaxPayment_USStateList.Fields.TAXDATE, ColumnType.Text, "Tax" & vbCrLf & "Payment Date", 90, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
        ' Payment or refund comes before Paid By here, the reverse of the IRS grid; the structure
        ' declares them in this same order.
        TaxPayment_USStateGrid_Columns.TaxPaymentTypeName = New GridColumn(TaxPayment_USStateList.Fields.TAXPAYMENTTYPENAME, ColumnType.Text, "Payment" & vbCrLf & "or Refund?", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        TaxPayment_USStateGrid_Columns.TSJTypeName = New GridColumn(TaxPayment_USStateList.Fields.TSJTYPENAME, ColumnType.Text, "Paid By", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' The numeric suffix differs from the IRS separator's, so the two grids' separators keep
        ' distinct names.
        TaxPayment_USStateGrid_Columns.PreSeparator117428 = New GridColumn("PreSeparator117428", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        TaxPayment_USStateGrid_Columns.CurrencyCode = New GridColumn(TaxPayment_USStateList.Fields.CURRENCYCODE, ColumnType.Text, "", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 3, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Uses the same mask and n2 pair as the IRS amount column.
        TaxPayment_USStateGrid_Columns.TaxAmt = New GridColumn(TaxPayment_USStateList.Fields.TAXAMT, ColumnType.Numeric, "Tax Amt", 90, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)

        TaxPayment_USStateGrid_Columns.PaymentBasisTypeName = New GridColumn(TaxPayment_USStateList.Fields.PAYMENTBASISTYPENAME, ColumnType.Text, "Reason" & vbCrLf & "for Payment", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Edit link column for state rows. Its name string is distinct from the IRS edit column's
        ' name.
        TaxPayment_USStateGrid_Columns.EditTaxPayment_USStateButton = New GridColumn("TAXPAYMENT_USSTATEGRID_EDITTAXPAYMENT_USSTATEBUTTON", ColumnType.LinkIcon, ">>", 29, PinnedColumnPosition.Right, PermissionType.Editable, True, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Constructed last, after every US state column exists, with the same flags as the IRS
        ' grid.
        TaxPayment_USStateGrid = New Grid("TaxPayment_USStateGrid", GetType(TaxPayment_USStateGrid_Columns), TaxPayment_USStateList.Fields.TAXPAYMENTID, PermissionType.Editable, False, False, False, False, False, False, "TDO Submissions", False, Nothing, Nothing, Nothing, False, True)

    End Sub

    ' =============================================================================================================
    ' Header Panel Fields
    ' =============================================================================================================
    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
    ''' <summary>
    ''' Created in New without a caption, so it shows no text until one is assigned.
    ''' </summary>
    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
    ''' <summary>
    ''' Not created in the constructor, so it holds Nothing until some caller assigns a label.
    ''' </summary>
    Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

    ' =============================================================================================================
    ' Main Screen Fields
    ' =============================================================================================================
    Public Property AppScreenID As Integer? = 4873

    ''' <summary>
    ''' All four buttons are created in New, but this class wires no event handlers to them.
    ''' </summary>
    Public Property MainSaveButton As Button
    Public Property MainCancelButton As Button
    Public Property Main_AddTaxPayment_USStateButton As Button
    Public Property Main_AddTaxPayment_IRSButton As Button

    ' =============================================================================================================

    Public Property ClientID As Integer? = Nothing

    ''' <summary>
    ''' These nullable flags start as Nothing, a third state distinct from False for values not yet
    ''' supplied; nothing in this class sets them.
    ''' </summary>
    Public Property HasTaxPayment_IRS As Boolean? = Nothing
    Public Property HasTaxPayment_USState As Boolean? = Nothing
    Public Property IsNotValidNationality As Boolean? = Nothing
    ''' <summary>
    ''' A screen-level value, separate from the hidden TaxReturnID columns in both grids.
    ''' </summary>
    Public Property TaxReturnID As Integer? = Nothing
    Public Property TaxReturnStatusID_IsFinal As Boolean? = Nothing
    Public Property IRSYNAnswerIDComboBox_Label As Label
    Public Property IRSYNAnswerIDComboBox As ComboBox

    Public Property USStateTaxYNAnswerIDComboBox_Label As Label
    Public Property USStateTaxYNAnswerIDComboBox As ComboBox
    Public Property USTaxPriorYearOverpaymentAmtTextBox_Label As Label
    ''' <summary>
    ''' Typed to Decimal to match the generic MaskedNumericTextBox created in New.
    ''' </summary>
    Public Property USTaxPriorYearOverpaymentAmtTextBox As MaskedNumericTextBox(Of Decimal)
    Public Property USTaxYNAnswerIDComboBox_Label As Label
    Public Property USTaxYNAnswerIDComboBox As ComboBox

    ''' <summary>
    ''' Both grids are assigned at the end of New, after their columns.
    ''' </summary>
    Public Property TaxPayment_IRSGrid As Grid
    Public Property TaxPayment_USStateGrid As Grid

    ''' <summary>
    ''' Holds the IRS columns as Shared properties, so one set exists per application domain and
    ''' each new Fields replaces it. Friend keeps it visible only inside this assembly.
    ''' </summary>
    Friend Structure TaxPayment_IRSGrid_Columns
        ''' <summary>
        ''' The bookkeeping columns come first, declared in the same order the constructor assigns
        ''' them.
        ''' </summary>
        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn
        Public Shared Property TaxPaymentID As GridColumn
        Public Shared Property TaxReturnID As GridColumn
        Public Shared Property TaxDate As GridColumn
        Public Shared Property TSJTypeName As GridColumn
        Public Shared Property TaxPaymentTypeName As GridColumn
        ''' <summary>
        ''' The numeric suffix keeps this name distinct from the US state separator.
        ''' </summary>
        Public Shared Property PreSeparator116866 As GridColumn
        Public Shared Property CurrencyCode As GridColumn
        Public Shared Property TaxAmt As GridColumn
        Public Shared Property PaymentBasisTypeName As GridColumn
        ''' <summary>
        ''' Declared last, matching the edit column pinned to the right.
        ''' </summary>
        Public Shared Property EditTaxPayment_IRSButton As GridColumn
    End Structure

    ''' <summary>
    ''' Same layout as the IRS structure plus USStateName, with Paid By and the payment type
    ''' swapped; also Shared, so it is overwritten on each construction.
    ''' </summary>
    Friend Structure TaxPayment_USStateGrid_Columns
        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn
        Public Shared Property TaxPaymentID As GridColumn
        Public Shared Property TaxReturnID As GridColumn
        ''' <summary>
        ''' The only member without a counterpart in the IRS structure.
        ''' </summary>
        Public Shared Property USStateName As GridColumn
        Public Shared Property TaxDate As GridColumn
        Public Shared Property TaxPaymentTypeName As GridColumn
        Public Shared Property TSJTypeName As GridColumn
        Public Shared Property PreSeparator117428 As GridColumn
        Public Shared Property CurrencyCode As GridColumn
        Public Shared Property TaxAmt As GridColumn
        Public Shared Property PaymentBasisTypeName As GridColumn
        Public Shared Property EditTaxPayment_USStateButton As GridColumn
    End Structure

End Class
End Namespace
