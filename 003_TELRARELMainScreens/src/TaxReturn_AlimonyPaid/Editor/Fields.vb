' Defines, in its constructor, every control of an alimony-paid editor screen: header labels,
' Close, Save and Add buttons, a yes/no combo with its label, and a grid. The grid's columns are
' created first and stored in shared properties of the nested Grid_Columns structure. The Grid is
' then built from that structure's type, so the column assignments must run before it. Most
' data-related controls and visible columns share the "TDO Submissions" security group string. The
' screen-level nullable fields are not set here and start as Nothing.
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.DAL.Utilities
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports TELRAREL.Common.DAL.Repositories
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition

Namespace TaxReturn_AlimonyPaid.Editor
Public Class Fields : Implements IFields

#Region " Constructor "
  ''' <summary>
  ''' Assigns straight to the compiler-generated backing fields of the auto-properties (for example
  ''' _HeaderPanelTitleLabel behind HeaderPanelTitleLabel), so no property setter logic runs.
  ''' HeaderPanelUserInfoLabel is left Nothing by this constructor.
  ''' </summary>
  Public Sub New(configuration As Configuration)

    _cfg = configuration

#Region " Main Panel "

    _HeaderPanelTitleLabel = New Label() With {
      .Font = StyleHelper.GetFont(14, False, False),
      .ForeColor = Color.White,
      .Caption = "Alimony Paid"}

    ' The subtitle gets a font and colour but no caption, so its text stays empty until something
    ' assigns one.
    _HeaderPanelSubTitleLabel = New Label() With {
      .Font = StyleHelper.GetFont(12, False, False),
      .ForeColor = Color.Yellow}

    ' Close is named "CancelButton" and gets no security group, unlike Save, Add and the combo
    ' below. Its height of 29 matches Save so the two main buttons line up.
    Dim btnMainCancelButton As New Button With {
      .Name = "CancelButton",
      .Caption = "&Close"}
    btnMainCancelButton.Height = 29
    btnMainCancelButton.DefaultTabStop = False
    _MainCancelButton = btnMainCancelButton

    ' Only the data-changing buttons (Save and Add) are flagged IsDataAction and tied to the "TDO
    ' Submissions" security group.
    Dim btnSaveButton As New Button With {
      .IsDataAction = True,
      .Caption = "&Save"}
    btnSaveButton.Height = 29
    btnSaveButton.DefaultTabStop = False
    _MainSaveButton = btnSaveButton
    _MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"

    ' Height 23 matches the combo below rather than the 29 used by the main buttons.
    Dim btnAddTaxAlimony_PaidButton As New Button With {
      .Caption = "&Add Alimony Paid",
      .Name = "AddTaxAlimony_Paid"}
    btnAddTaxAlimony_PaidButton.Height = 23
    btnAddTaxAlimony_PaidButton.IsDataAction = True
    _Main_AddTaxAlimony_PaidButton = btnAddTaxAlimony_PaidButton
    _Main_AddTaxAlimony_PaidButton.ControlPermissions.SecurityGroup = "TDO Submissions"
#End Region

#Region " Do you KIDs have Tax and/or Alimony Paid Combo "
' The combo is the only standalone control whose DesignPermissionType is set explicitly, to Write.
' Its label receives only the security group.
_AlimonyPaidYNAnswerIDComboBox = New ComboBox With {
          .Name = "AlimonyPaidYNAnswerIDComboBox"}
    _AlimonyPaidYNAnswerIDComboBox.Height = 23
    _AlimonyPaidYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
    _AlimonyPaidYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Write


    _AlimonyPaidYNAnswerIDComboBox_Label = New Label With {
          .Caption = "Alimony Paid?:"}
    _AlimonyPaidYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
#End Region

#Region " Grid "
    ' Six bookkeeping columns, all Text and Hidden, built before any data column. Only
    ' COLUMN_ERRORBUTTON gets a width (21) and is pinned Left; the rest are unpinned with no
    ' width.
    Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

    ' Hidden numeric columns for the record and parent keys. TAXALIMONYID is also passed to the
    ' Grid constructor as its third argument, so this column and the grid's key use the same field
    ' name.
    Grid_Columns.TaxAlimonyID = New GridColumn(TaxAlimony_PaidList.Fields.TAXALIMONYID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.TaxReturnID = New GridColumn(TaxAlimony_PaidList.Fields.TAXRETURNID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.TrafficLightID = New GridColumn(TaxAlimony_PaidList.Fields.TRAFFICLIGHTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

    ' Visible data columns are ReadOnly, carry a caption and the "TDO Submissions" group, and are
    ' unpinned. Editing is left to the button column at the end.
    Grid_Columns.TSJTypeName = New GridColumn(TaxAlimony_PaidList.Fields.TSJTYPENAME, ColumnType.Text, "Paid by", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.CurrencyCode = New GridColumn(TaxAlimony_PaidList.Fields.CURRENCYCODE, ColumnType.Text, "", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 3, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' Both amount columns pass a grouped two-decimal pattern and "n2". Traced with the standard
    ' .NET numeric formats in a culture that groups with commas, 1234.5 renders as 1,234.50 under
    ' either pattern.
    Grid_Columns.AlimonyAmt = New GridColumn(TaxAlimony_PaidList.Fields.ALIMONYAMT, ColumnType.Numeric, "Alimony Amt", 90, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)
    ' The column type is Text, yet it passes "dd MMM yyyy" patterns, which give a two-digit day,
    ' abbreviated month name and four-digit year. It is centred, while text columns are
    ' left-aligned and amounts right-aligned.
    Grid_Columns.AgreementDate = New GridColumn(TaxAlimony_PaidList.Fields.AGREEMENTDATE, ColumnType.Text, "Agreement Date", 90, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
    Grid_Columns.SocialSecurityNo = New GridColumn(TaxAlimony_PaidList.Fields.SOCIALSECURITYNO, ColumnType.Text, "Recipient's SSN", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 11, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' The vbCrLf in the caption splits the header over two lines. The same is done for the USD
    ' amount header.
    Grid_Columns.ExchangeRateText = New GridColumn(TaxAlimony_PaidList.Fields.EXCHANGERATETEXT, ColumnType.Text, "Exchange" & vbCrLf & "Rate", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 79, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.USDAlimonyAmt = New GridColumn(TaxAlimony_PaidList.Fields.USDALIMONYAMT, ColumnType.Numeric, "USD" & vbCrLf & "Alimony Amt", 90, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)
    ' A Separator-type column 5 wide, pinned Right like the Status and edit button columns after
    ' it. It has no field name or security group.
    Grid_Columns.PreSeparator122536 = New GridColumn("PreSeparator122536", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.Right, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' Status is pinned Right along with the separator and edit button.
    Grid_Columns.QuestionStatusName = New GridColumn(TaxAlimony_PaidList.Fields.QUESTIONSTATUSNAME, ColumnType.Text, "Status", Nothing, PinnedColumnPosition.Right, PermissionType.ReadOnly, False, False, False, False, 20, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

    ' The only column with Write permission and the only one whose first boolean argument is True.
    ' It is a Button column captioned ">>" and 29 wide, matching the main buttons' height.
    Grid_Columns.EditTaxAlimony_PaidButton = New GridColumn("GRID_EDITTAXALIMONY_PAIDBUTTON", ColumnType.Button, ">>", 29, PinnedColumnPosition.Right, PermissionType.Write, True, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

    ' Receives GetType(Grid_Columns) rather than column instances, so every shared column property
    ' above must already be assigned when this runs. Grid-level permission is Write with the same
    ' security group.
    _Grid = New Grid("Grid",
                     GetType(Grid_Columns),
                     TaxAlimony_PaidList.Fields.TAXALIMONYID,
                     PermissionType.Write,
                     False,
                     False,
                     True,
                     False,
                     False,
                     False,
                     "TDO Submissions",
                     False,
                     Nothing,
                     Nothing,
                     Nothing,
                     False,
                     True)
#End Region

  End Sub
#End Region

#Region " Form-Level Constants "
  ''' <summary>
  ''' Not an IFields member, and writable, so callers can replace the fixed default.
  ''' </summary>
  Public Property AppScreenID As Integer? = 4944

  ''' <summary>
  ''' Stored once from the constructor and ReadOnly, so it cannot be swapped for another
  ''' Configuration later.
  ''' </summary>
  Private ReadOnly _cfg As Configuration
#End Region

#Region " Controls  "
  ''' <summary>
  ''' Only these three properties implement IFields; the title and subtitle are filled by the
  ''' constructor, the user-info label is not.
  ''' </summary>
  Public Property HeaderPanelTitleLabel As Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
  Public Property HeaderPanelSubTitleLabel As Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
  Public Property HeaderPanelUserInfoLabel As Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel

  ''' <summary>
  ''' The button properties are plain public members, not interface members.
  ''' </summary>
  Public Property MainSaveButton As Button
  Public Property MainCancelButton As Button


  Public Property Main_AddTaxAlimony_PaidButton As Button
#End Region

#Region " Screens Fields "


  ''' <summary>
  ''' Each screen field is nullable and starts as Nothing. Code reading them should treat Nothing as
  ''' "not supplied", distinct from False or zero.
  ''' </summary>
  Public Property ClientID As Integer? = Nothing
  Public Property HasTaxAlimony_Paid As Boolean? = Nothing
  Public Property IsNotValidNationality As Boolean? = Nothing
  Public Property TaxReturnID As Integer? = Nothing
  Public Property TaxReturnStatusID_IsFinal As Boolean? = Nothing
#End Region

#Region " Controls  "
  Public Property AlimonyPaidYNAnswerIDComboBox_Label As Label
  ''' <summary>
  ''' Holds the instance created in the constructor; reassigning the property replaces that
  ''' instance.
  ''' </summary>
  Public Property AlimonyPaidYNAnswerIDComboBox As ComboBox
  Public Property Grid As Grid
#End Region

#Region " Grid Columns "
  ''' <summary>
  ''' A Friend structure used only as a holder of Shared properties. Because they are Shared, each
  ''' new Fields instance overwrites the same column objects for every instance of the class.
  ''' </summary>
  Friend Structure Grid_Columns

    Public Shared Property COLUMN_ISVALID As GridColumn
    Public Shared Property COLUMN_HASCHANGED As GridColumn
    Public Shared Property COLUMN_ISDELETED As GridColumn
    Public Shared Property COLUMN_ERRORFLAG As GridColumn
    Public Shared Property COLUMN_ERRORBUTTON As GridColumn
    Public Shared Property COLUMN_ERRORTEXT As GridColumn

    Public Shared Property TaxAlimonyID As GridColumn
    Public Shared Property TaxReturnID As GridColumn

    Public Shared Property TrafficLightID As GridColumn


    Public Shared Property TSJTypeName As GridColumn
    Public Shared Property CurrencyCode As GridColumn
    Public Shared Property AlimonyAmt As GridColumn
    Public Shared Property AgreementDate As GridColumn
    Public Shared Property SocialSecurityNo As GridColumn
    Public Shared Property ExchangeRateText As GridColumn
    Public Shared Property USDAlimonyAmt As GridColumn
    ''' <summary>
    ''' Holds the separator column; its name matches the string passed as that column's name.
    ''' </summary>
    Public Shared Property PreSeparator122536 As GridColumn
    Public Shared Property QuestionStatusName As GridColumn


    ''' <summary>
    ''' Holds the button column, whose name string "GRID_EDITTAXALIMONY_PAIDBUTTON" differs from
    ''' this property name.
    ''' </summary>
    Public Shared Property EditTaxAlimony_PaidButton As GridColumn

  End Structure

#End Region

End Class
End Namespace
