' Builds every control of a screen that imports daily exchange rates and splits the result into
' valid and invalid rows: header labels, two tabs, five buttons and two ViewOnly grids. Each
' grid's columns live as Shared properties of a nested Friend structure. The constructor fills
' those properties first and then gives only the structure's type to the Grid, so columns must be
' assigned before their grid is built. The tab strip is built last from both tabs and gets
' keyboard handling from the Configuration stored at the start. The nullable count and flag
' properties start as Nothing and are not set here.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings

Imports TELRAREL.Common.CLS.Enums
Imports TELRAREL.Common.DAL.Silos

Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition


Namespace ExchangeRateDateImport.Details
  ''' <summary>
  ''' Only the three header label properties carry Implements clauses, so they are the whole of what
  ''' IFields exposes. Code that holds just an IFields reference sees no tabs, buttons, grids or
  ''' result properties.
  ''' </summary>
  Public Class Fields
    Implements IFields


    ''' <summary>
    ''' Used only at the end of the constructor, where it goes to Tabs.UseCustomKeyHandlers. It is
    ''' ReadOnly, so the value assigned at the start of New is fixed for the life of the instance.
    ''' </summary>
    Private ReadOnly _cfg As Configuration


    ''' <summary>
    ''' Order matters: _cfg is stored first because the last step needs it, and each grid's columns
    ''' are assigned before that grid is created. Because the column structures hold Shared
    ''' properties, building a second instance replaces those column objects for every instance.
    ''' </summary>
    Public Sub New(configuration As Configuration)

      _cfg = configuration


      '==== Header Panel
      HeaderPanelTitleLabel = New Label With {
        .Font = StyleHelper.GetFont(14, False, False),
        .ForeColor = Color.White,
        .Caption = "Daily Exchange Rates Import"
      }

      ' Unlike the title, this label gets no Caption here, so it starts empty until other code
      ' sets its text.
      HeaderPanelSubTitleLabel = New Label With {
        .Font = StyleHelper.GetFont(12, False, False),
        .ForeColor = Color.Yellow
      }

      ' The text is read from WFSV.CurrentUser once, when the fields are built. It is joined as
      ' display name, a spaced hyphen and role, so a later change of user does not show. AutoSize
      ' is off, so TopRight alignment places the text at the right of the label's fixed bounds.
      HeaderPanelUserInfoLabel = New Label With {
        .Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
        .AutoSize = False,
        .Font = StyleHelper.GetFont(8.25, False, False),
        .ForeColor = Color.White,
        .TextAlignment = ContentAlignment.TopRight
      }

      '==== Tabs (Header)
      ExchangeRateDate_ValidImportTab = New Tab() With {
        .Name = "ExchangeRateDate_ValidImport",
        .Caption = "Valid Rows"
      }
      ' Both tabs use the Admin security group. So do every button, both grids and each visible
      ' data column below, so changing the group means editing all of those places.
      ExchangeRateDate_ValidImportTab.ControlPermissions.SecurityGroup = "Admin"

      ExchangeRateDate_InvalidImportTab = New Tab() With {
        .Name = "ExchangeRateDate_InvalidImport",
        .Caption = "Invalid Rows"
      }
      ExchangeRateDate_InvalidImportTab.ControlPermissions.SecurityGroup = "Admin"

      '==== Button
      CommitImportButton = New Button With {
        .Caption = "Add Dail&y Exchange Rates",
        .Name = "CommitImport",
        .Height = 29,
        .IsDataAction = False
      }
      ' Each button caption puts an ampersand before one letter to mark its access key: y, n, D, x
      ' and g across the five buttons. A new caption needs a letter not already taken.
      CommitImportButton.ControlPermissions.SecurityGroup = "Admin"

      CancelImportButton = New Button With {
        .Caption = "Ca&ncel Import",
        .Name = "CancelImport",
        .Height = 29,
        .IsDataAction = False
      }
      CancelImportButton.ControlPermissions.SecurityGroup = "Admin"

      DiscardInvalidRowsButton = New Button With {
        .Caption = "&Discard Invalid Row(s)",
        .Name = "DiscardInvalidRows",
        .Height = 29,
        .IsDataAction = True
      }
      ' This is the only button built with IsDataAction True; the other four pass False.
      DiscardInvalidRowsButton.ControlPermissions.SecurityGroup = "Admin"

      ExportExchangeRateDate_InvalidImportButton = New Button With {
        .Caption = "E&xport Invalid Daily Exchange Rates to Excel",
        .Name = "ExportExchangeRateDate_InvalidImport",
        .Height = 29,
        .IsDataAction = False
      }
      ExportExchangeRateDate_InvalidImportButton.ControlPermissions.SecurityGroup = "Admin"

      ViewExchangeRateDateButton = New Button With {
        .Caption = "Daily Exchan&ge Rates >>",
        .Name = "ViewExchangeRateDate",
        .Height = 29,
        .IsDataAction = False
      }
      ViewExchangeRateDateButton.ControlPermissions.SecurityGroup = "Admin"

      '==== Result Grids

      '======================================================================================================
      '   Valid Import
      '======================================================================================================

      ExchangeRateDate_ValidImportGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' Together with COLUMN_ISVALID above, these six COLUMN_ columns are declared the same way in
      ' both grids: text, hidden, no caption. COLUMN_ERRORBUTTON is the exception, as the only one
      ' passing 21 in the fourth slot and pinned left. Their names are literal strings rather than
      ' Fields constants, so a rename has to match anything that looks them up by that string.
      ExchangeRateDate_ValidImportGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ExchangeRateDate_ValidImportGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ExchangeRateDate_ValidImportGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ExchangeRateDate_ValidImportGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ExchangeRateDate_ValidImportGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      ' Hidden, yet bound to the same ExchangeRateDate_ValidImport.Fields.IMPORTID that the Grid
      ' receives as its third argument. Changing one without the other makes the column and the
      ' grid refer to different fields.
      ExchangeRateDate_ValidImportGrid_Columns.ImportID = New GridColumn(ExchangeRateDate_ValidImport.Fields.IMPORTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' vbCrLf splits the caption into a two-line header. Both format arguments print whole
      ' numbers without grouping: the custom pattern and d0 each turn 1234 into 1234, and row 1
      ' stays 1. This grid pins RowNo left ahead of the separator; the invalid grid leaves RowNo
      ' unpinned.
      ExchangeRateDate_ValidImportGrid_Columns.RowNo = New GridColumn(ExchangeRateDate_ValidImport.Fields.ROWNO, ColumnType.Numeric, "CSV" & vbCrLf & "Row No", 60, PinnedColumnPosition.Left, PermissionType.Visible, False, False, False, False, Nothing, Nothing, Nothing, "Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "################0", "d0", Nothing)
      ' The separator takes a literal name instead of a Fields constant and has no security group.
      ' It is pinned left with RowNo, so the two sit together in the left pinned area.
      ExchangeRateDate_ValidImportGrid_Columns.PostSeparator131012 = New GridColumn("PostSeparator131012", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.Left, PermissionType.Visible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      ' This column passes 3 in the eleventh slot. ExchangeRateSourceName passes 25 there, and in
      ' the invalid grid CurrencySeriesName passes 50 and ShortErrorMessage 103. Every other
      ' column passes Nothing in that slot.
      ExchangeRateDate_ValidImportGrid_Columns.CurrencyCode = New GridColumn(ExchangeRateDate_ValidImport.Fields.CURRENCYCODE, ColumnType.Text, "Currency", Nothing, PinnedColumnPosition.None, PermissionType.Visible, False, False, False, False, 3, Nothing, Nothing, "Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' The column is typed Text but gets dd MMM yyyy for both format arguments. In .NET date
      ' formatting that means a two-digit day, abbreviated month name and four-digit year. Centre
      ' alignment sets it apart from the left-aligned text columns.
      ExchangeRateDate_ValidImportGrid_Columns.ExchangeRateDate = New GridColumn(ExchangeRateDate_ValidImport.Fields.EXCHANGERATEDATE, ColumnType.Text, "Date", 90, PinnedColumnPosition.None, PermissionType.Visible, False, False, False, False, Nothing, Nothing, Nothing, "Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
      ' Both numeric formats give four decimals with thousands grouping. Under a culture using
      ' comma and point, the custom pattern and n4 each render 1234.5 as 1,234.5000 and 0.25 as
      ' 0.2500. The caption runs over two lines because of vbCrLf.
      ExchangeRateDate_ValidImportGrid_Columns.ExchangeRateToUSD = New GridColumn(ExchangeRateDate_ValidImport.Fields.EXCHANGERATETOUSD, ColumnType.Numeric, "Exchange Rate" & vbCrLf & "(to US$ on MULTIPLY basis)", 90, PinnedColumnPosition.None, PermissionType.Visible, False, False, False, False, Nothing, Nothing, Nothing, "Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.0000", "n4", Nothing)
      ' Only the valid grid has this source column. The invalid grid shows CurrencySeriesName and
      ' error columns instead, so the two column sets are not interchangeable.
      ExchangeRateDate_ValidImportGrid_Columns.ExchangeRateSourceName = New GridColumn(ExchangeRateDate_ValidImport.Fields.EXCHANGERATESOURCENAME, ColumnType.Text, "Exchange Rate Source", Nothing, PinnedColumnPosition.None, PermissionType.Visible, False, False, False, False, 25, Nothing, Nothing, "Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      ' The grid receives the column structure's type rather than column values, along with the
      ' IMPORTID field, ViewOnly permission and the Admin group. Every positional Boolean here is
      ' False, and the invalid grid passes the same values. The two grids therefore differ only in
      ' name, column structure and the table whose IMPORTID they use.
      ExchangeRateDate_ValidImportGrid = New Grid("ExchangeRateDate_ValidImportGrid",
                                                GetType(ExchangeRateDate_ValidImportGrid_Columns),
                                                ExchangeRateDate_ValidImport.Fields.IMPORTID,
                                                PermissionType.ViewOnly,
                                                False,
                                                False,
                                                False,
                                                False,
                                                False,
                                                False,
                                                "Admin",
                                                False,
                                                Nothing,
                                                Nothing,
                                                Nothing,
                                                False,
                                                False)


      '======================================================================================================
      '   Invalid Import
      '======================================================================================================

      ExchangeRateDate_InvalidImportGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' Together with COLUMN_ISVALID above, these repeat the valid grid's six bookkeeping columns.
      ' They are separate New objects on a separate structure, so any change to one set must be
      ' copied to the other by hand.
      ExchangeRateDate_InvalidImportGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ExchangeRateDate_InvalidImportGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ExchangeRateDate_InvalidImportGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ExchangeRateDate_InvalidImportGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ExchangeRateDate_InvalidImportGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      ExchangeRateDate_InvalidImportGrid_Columns.ImportID = New GridColumn(ExchangeRateDate_InvalidImport.Fields.IMPORTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' Unlike the valid grid, RowNo is not pinned here and no separator follows it.
      ExchangeRateDate_InvalidImportGrid_Columns.RowNo = New GridColumn(ExchangeRateDate_InvalidImport.Fields.ROWNO, ColumnType.Numeric, "CSV" & vbCrLf & "Row No", 60, PinnedColumnPosition.None, PermissionType.Visible, False, False, False, False, Nothing, Nothing, Nothing, "Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "################0", "d0", Nothing)

      ' Replaces the valid grid's CurrencyCode. Like every bound column in this grid, its field
      ' constant comes from ExchangeRateDate_InvalidImport.Fields rather than the valid table's.
      ExchangeRateDate_InvalidImportGrid_Columns.CurrencySeriesName = New GridColumn(ExchangeRateDate_InvalidImport.Fields.CURRENCYSERIESNAME, ColumnType.Text, "Currency Series Name", Nothing, PinnedColumnPosition.None, PermissionType.Visible, False, False, False, False, 50, Nothing, Nothing, "Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ExchangeRateDate_InvalidImportGrid_Columns.ExchangeRateDate = New GridColumn(ExchangeRateDate_InvalidImport.Fields.EXCHANGERATEDATE, ColumnType.Text, "Date", 90, PinnedColumnPosition.None, PermissionType.Visible, False, False, False, False, Nothing, Nothing, Nothing, "Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
      ' Uses exactly the formats of the valid grid's rate column. Keeping the two in step makes a
      ' rate read the same on either tab.
      ExchangeRateDate_InvalidImportGrid_Columns.ExchangeRateToUSD = New GridColumn(ExchangeRateDate_InvalidImport.Fields.EXCHANGERATETOUSD, ColumnType.Numeric, "Exchange Rate" & vbCrLf & "(to US$ on MULTIPLY basis)", 90, PinnedColumnPosition.None, PermissionType.Visible, False, False, False, False, Nothing, Nothing, Nothing, "Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.0000", "n4", Nothing)

      ' ShortErrorMessage is the visible error column, while ErrorMessage below is hidden. The
      ' full text is part of the grid's column set without being displayed.
      ExchangeRateDate_InvalidImportGrid_Columns.ShortErrorMessage = New GridColumn(ExchangeRateDate_InvalidImport.Fields.SHORTERRORMESSAGE, ColumnType.Text, "Error Message", Nothing, PinnedColumnPosition.None, PermissionType.Visible, False, False, False, False, 103, Nothing, Nothing, "Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ExchangeRateDate_InvalidImportGrid_Columns.ErrorMessage = New GridColumn(ExchangeRateDate_InvalidImport.Fields.ERRORMESSAGE, ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      ' The name is a literal string, not a Fields constant. This is the only column of type
      ' Button, the only one passing True in the seventh slot and the only one pinned right.
      ' Unlike the hidden columns, it carries ViewOnly permission and the Admin group.
      ExchangeRateDate_InvalidImportGrid_Columns.ViewErrorMessageButton = New GridColumn("EXCHANGERATEDATE_INVALIDIMPORTGRID_VIEWERRORMESSAGEBUTTON", ColumnType.Button, "Error Details >>", 121, PinnedColumnPosition.Right, PermissionType.ViewOnly, True, False, False, False, Nothing, Nothing, Nothing, "Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      ' Built only after all its columns are assigned, with the same arguments as the valid grid
      ' apart from name, column structure and IMPORTID source.
      ExchangeRateDate_InvalidImportGrid = New Grid("ExchangeRateDate_InvalidImportGrid",
                                                GetType(ExchangeRateDate_InvalidImportGrid_Columns),
                                                ExchangeRateDate_InvalidImport.Fields.IMPORTID,
                                                PermissionType.ViewOnly,
                                                False,
                                                False,
                                                False,
                                                False,
                                                False,
                                                False,
                                                "Admin",
                                                False,
                                                Nothing,
                                                Nothing,
                                                Nothing,
                                                False,
                                                False)

      ' Created only once both tabs exist. The second argument is the string
      ' ExchangeRateDate_ValidImport, equal to the valid tab's Name, so renaming that tab means
      ' changing this string too. UseCustomKeyHandlers then receives the Configuration stored at
      ' the top of New.
      Tabs = New TabStrip(New List(Of Tab)({ExchangeRateDate_ValidImportTab, ExchangeRateDate_InvalidImportTab}), "ExchangeRateDate_ValidImport")
      '=== Enable custom keyboard
      Tabs.UseCustomKeyHandlers(_cfg)

    End Sub

    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel
    ''' <summary>
    ''' The initializer runs before the constructor body, so the value is already set while the
    ''' controls are built. This property has no Implements clause, so it is not part of IFields.
    ''' </summary>
    Public Property AppScreenID As Integer? = 5831


    '=== Tabs
    Public Property Tabs As TabStrip
    ''' <summary>
    ''' Tab and button properties have public setters. A tab replaced after construction would not
    ''' appear in the TabStrip, which was built from a list holding the original instances.
    ''' </summary>
    Public Property ExchangeRateDate_ValidImportTab As Tab
    Public Property ExchangeRateDate_InvalidImportTab As Tab

    '=== Buttons
    Public Property CommitImportButton As Button
    Public Property CancelImportButton As Button
    Public Property DiscardInvalidRowsButton As Button
    Public Property ExportExchangeRateDate_InvalidImportButton As Button
    Public Property ViewExchangeRateDateButton As Button

    '=== Result parameters/ Validation result information
    Public Property HasExchangeRateDateImport As Boolean? = Nothing
    ''' <summary>
    ''' Along with HasExchangeRateDateImport above, these start as Nothing, and nothing in this
    ''' class assigns them. Nothing therefore means not yet known and must be kept apart from False:
    ''' HasInvalidImport = False is a result, Nothing is not.
    ''' </summary>
    Public Property HasInvalidImport As Boolean? = Nothing
    Public Property HasValidImport As Boolean? = Nothing

    ''' <summary>
    ''' Same rule as the flags: Nothing means no count yet, which is distinct from a count of 0.
    ''' </summary>
    Public Property InvalidCount As Integer? = Nothing
    Public Property ValidCount As Integer? = Nothing

    '=== Valid import grid
    Public Property ExchangeRateDate_ValidImportGrid As Grid

    ''' <summary>
    ''' Every member is Shared, so the structure is not used as a value here. It is a named holder
    ''' of column definitions, and the Grid receives its type. There is one set per application
    ''' domain, shared by all Fields instances.
    ''' </summary>
    Friend Structure ExchangeRateDate_ValidImportGrid_Columns
      Public Shared Property COLUMN_ISVALID As GridColumn
      Public Shared Property COLUMN_HASCHANGED As GridColumn
      Public Shared Property COLUMN_ISDELETED As GridColumn
      Public Shared Property COLUMN_ERRORFLAG As GridColumn
      Public Shared Property COLUMN_ERRORBUTTON As GridColumn
      Public Shared Property COLUMN_ERRORTEXT As GridColumn

      ''' <summary>
      ''' The constructor assigns these in the same order they are declared: hidden key, row number
      ''' and separator, then the visible data columns.
      ''' </summary>
      Public Shared Property ImportID As GridColumn
      Public Shared Property RowNo As GridColumn
      Public Shared Property PostSeparator131012 As GridColumn

      Public Shared Property CurrencyCode As GridColumn
      Public Shared Property ExchangeRateDate As GridColumn
      Public Shared Property ExchangeRateToUSD As GridColumn
      Public Shared Property ExchangeRateSourceName As GridColumn

    End Structure

    '=== Invalid import grid
    Public Property ExchangeRateDate_InvalidImportGrid As Grid

    ''' <summary>
    ''' Mirrors the valid structure, but with no separator, CurrencySeriesName in place of
    ''' CurrencyCode and no source column. It adds three error columns, ending with the button
    ''' column.
    ''' </summary>
    Friend Structure ExchangeRateDate_InvalidImportGrid_Columns
      Public Shared Property COLUMN_ISVALID As GridColumn
      Public Shared Property COLUMN_HASCHANGED As GridColumn
      Public Shared Property COLUMN_ISDELETED As GridColumn
      Public Shared Property COLUMN_ERRORFLAG As GridColumn
      Public Shared Property COLUMN_ERRORBUTTON As GridColumn
      Public Shared Property COLUMN_ERRORTEXT As GridColumn

      Public Shared Property ImportID As GridColumn
      Public Shared Property RowNo As GridColumn

      Public Shared Property CurrencySeriesName As GridColumn
      Public Shared Property ExchangeRateDate As GridColumn
      Public Shared Property ExchangeRateToUSD As GridColumn

      Public Shared Property ShortErrorMessage As GridColumn
      Public Shared Property ErrorMessage As GridColumn

      Public Shared Property ViewErrorMessageButton As GridColumn

    End Structure

  End Class
End Namespace
