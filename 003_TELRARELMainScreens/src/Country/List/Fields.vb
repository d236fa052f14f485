' Builds the controls for a country list screen: header labels, one grid tab with save and cancel
' buttons, and a grid of country columns. The constructor does all the work. It creates the
' labels, tab and buttons first. It then fills every shared column slot of Grid_Columns before
' building the Grid from that type, so the columns are already set when the type is handed over.
' The TabStrip is created last and hooks key handling to the configuration passed in.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common
Imports Silos = TELRAREL.Common.DAL.Silos
Imports Telerik.WinControls.UI

Namespace Country.List

Public Class Fields
  Implements IFields

  ''' <summary>
  ''' Read only in the constructor, where it is handed to Tabs.UseCustomKeyHandlers.
  ''' </summary>
  Private ReadOnly _cfg As Configuration

#Region "Controls"
  Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
  Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
  Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel
  ''' <summary>
  ''' Nullable, and each instance starts with this value; the constructor never changes it.
  ''' </summary>
  Public Property AppScreenID As Integer? = 4172
  Public Property Tabs As TabStrip
  Public Property GridTab As Tab
  Public Property GridSaveButton As Button
  Public Property GridCancelButton As Button
  Public Property Grid As Grid
#End Region

#Region "Constructor"

  Public Sub New(configuration As Configuration)
    _cfg = configuration

    ' Header
    HeaderPanelTitleLabel = New Label() With {.Font = StyleHelper.GetFont(14.0F), .ForeColor = Color.White, .Caption = "Countries"}
    HeaderPanelSubTitleLabel = New Label() With {.Font = StyleHelper.GetFont(12.0F), .ForeColor = Color.Yellow}
    ' The caption is read from WFSV.CurrentUser once, at construction, so it shows whoever was
    ' current then. With AutoSize off, the label keeps its set size and the text sits top-right.
    HeaderPanelUserInfoLabel = New Label() With {.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = StyleHelper.GetFont(8.25F), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}

    ' Grid Related Screens
    GridTab = New Tab With {.Name = "Grid", .Caption = "Countries"}
    ' The same "TDO Data Admin" group string is repeated on the save button, the editable columns
    ' and the grid, so renaming the group means changing every occurrence.
    GridTab.ControlPermissions.SecurityGroup = "TDO Data Admin"
    GridCancelButton = New Button() With {.Name = "CancelButton", .Caption = "&Cancel"}
    GridCancelButton.Height = 29
    GridCancelButton.DefaultTabStop = False

    ' Unlike the cancel button, this one is flagged IsDataAction and is restricted to the admin
    ' group.
    GridSaveButton = New Button() With {.IsDataAction = True, .Caption = "&Save"}
    GridSaveButton.Height = 29
    GridSaveButton.DefaultTabStop = False
    GridSaveButton.ControlPermissions.SecurityGroup = "TDO Data Admin"

    ' These six COLUMN_* entries are text columns with no caption. They are the only ones named by
    ' string literals rather than Silos.Country.Fields.
    Grid_Columns.COLUMN_ISVALID = New _
      GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing)

    Grid_Columns.COLUMN_HASCHANGED = New _
      GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing)

    Grid_Columns.COLUMN_ISDELETED = New _
      GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing)

    Grid_Columns.COLUMN_ERRORFLAG = New _
        GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing)

    ' The only bookkeeping column given a width (21) and pinned to the left edge.
    Grid_Columns.COLUMN_ERRORBUTTON = New _
        GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left)

    Grid_Columns.COLUMN_ERRORTEXT = New _
        GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing)

    ' The Key column uses the same field as the key passed to the Grid constructor below, so the
    ' two must stay in step.
    Grid_Columns.CountryID = New _
      GridColumn(Silos.Country.Fields.CountryID, ColumnType.Key, Nothing)

    ' Has no caption, and serves as the rule column for TaxReturnTypeID.
    Grid_Columns.IsNotUS = New _
      GridColumn(Silos.Country.Fields.IsNotUS, ColumnType.CheckBox, Nothing)

    Grid_Columns.CountryName = New _
      GridColumn(Silos.Country.Fields.CountryName, ColumnType.Text, "Country Name", , , PermissionType.ReadWrite, , , , , 50, , , "TDO Data Admin")

    Grid_Columns.CCHClientCountryCode = New _
      GridColumn(Silos.Country.Fields.CCHClientCountryCode, ColumnType.Text, "CCH Client Code", , , PermissionType.ReadWrite, , , , , 3, , , "TDO Data Admin")

    Grid_Columns.CCHTaxCountryCode = New _
      GridColumn(Silos.Country.Fields.CCHTaxCountryCode, ColumnType.Text, "CCH Tax Code", , , PermissionType.ReadWrite, , , , , 2, , , "TDO Data Admin")

    ' vbCrLf splits the header over two lines to fit the width of 60. The check box is centred.
    Grid_Columns.IsBFRApproved = New _
      GridColumn(Silos.Country.Fields.IsBFRApproved, ColumnType.CheckBox, "BFR" & vbCrLf & "Approved?", 60, , PermissionType.ReadWrite, , , , , , , , "TDO Data Admin", , , , , ContentAlignment.MiddleCenter)

    Grid_Columns.IsSelfEmploymentTaxExempt = New _
      GridColumn(Silos.Country.Fields.IsSelfEmploymentTaxExempt, ColumnType.CheckBox, "Self Employment" & vbCrLf & "Tax Exempt?", 60, , PermissionType.ReadWrite, , , , , , , , "TDO Data Admin", , , , , ContentAlignment.MiddleCenter)

    Grid_Columns.HasTaxCompanySocialSecurityAgreement = New _
      GridColumn(Silos.Country.Fields.HasTaxCompanySocialSecurityAgreement, ColumnType.CheckBox, "Social Security Agreement" & vbCrLf & "for non-US Companies?", 60, , PermissionType.ReadWrite, , , , , , , , "TDO Data Admin", , , , , ContentAlignment.MiddleCenter)

    ' Of all the columns, only this one gets FullControl. The last two arguments name the
    ' TaxReturnType key field and its full-name field.
    Grid_Columns.TaxReturnTypeID = New _
      GridColumn(Silos.Country.Fields.TaxReturnTypeID, ColumnType.DropDown, "TDO Version", , , PermissionType.FullControl, , , , True, , , , "TDO Data Admin", , , , , , Silos.TaxReturnType.Fields.TaxReturnTypeID, Silos.TaxReturnType.Fields.TaxReturnTypeFullName)
    ' Set after both columns exist, which is why IsNotUS is assigned earlier in the constructor.
    Grid_Columns.TaxReturnTypeID.RuleColumn = Grid_Columns.IsNotUS

    Grid = New Grid("Grid", GetType(Grid_Columns), Silos.Country.Fields.CountryID, PermissionType.FullControl, , , , , , , "TDO Data Admin", True)
    ' The "Grid" argument matches GridTab.Name, and this tab is the strip's only one.
    Tabs = New TabStrip(New List(Of Tab) From {GridTab}, "Grid")
    ' Uses _cfg, which is assigned at the very start of the constructor.
    Tabs.UseCustomKeyHandlers(_cfg)
  End Sub

#End Region

#Region "Grid Columns"

  ''' <summary>
  ''' Holds only Shared properties, so there is one set of columns for the whole process. Each new
  ''' Fields overwrites the set that earlier instances built.
  ''' </summary>
  Friend Structure Grid_Columns

    Public Shared Property COLUMN_ISVALID As GridColumn

    Public Shared Property COLUMN_HASCHANGED As GridColumn

    Public Shared Property COLUMN_ISDELETED As GridColumn

    Public Shared Property COLUMN_ERRORFLAG As GridColumn

    Public Shared Property COLUMN_ERRORBUTTON As GridColumn

    Public Shared Property COLUMN_ERRORTEXT As GridColumn

    Public Shared Property CountryID As GridColumn

    Public Shared Property IsNotUS As GridColumn

    Public Shared Property CountryName As GridColumn

    Public Shared Property CCHClientCountryCode As GridColumn

    Public Shared Property CCHTaxCountryCode As GridColumn

    Public Shared Property IsBFRApproved As GridColumn

    Public Shared Property IsSelfEmploymentTaxExempt As GridColumn

    Public Shared Property HasTaxCompanySocialSecurityAgreement As GridColumn

    Public Shared Property TaxReturnTypeID As GridColumn

  End Structure

#End Region

End Class

End Namespace
