' Builds the controls of an annual exchange-rate import screen and exposes them as properties:
' header labels, a "Valid Rows" and an "Invalid Rows" tab, five action buttons and one grid per
' tab. The constructor is the only method and does all the work in a fixed order. It creates the
' labels, tabs and buttons, then fills the shared column properties of two nested structures. Next
' it builds each grid from its structure's type, and last it wraps the two tabs in a tab strip and
' hands that strip the stored configuration. The column structures hold Shared properties, so
' every instance of the class writes to and reads from one common set of column objects.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Plumbing
Imports RalnoRo.WinForms.Plumbing.SquirrelTypes
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Silos
Imports System.Drawing
Imports Telerik.WinControls.UI

Namespace ExchangeRateImport.Details
    ''' <summary>
    ''' Only the three header-label properties carry Implements clauses for Interfaces.IFields;
    ''' every other public member belongs to this class alone and is reached through the concrete
    ''' type.
    ''' </summary>
    Public Class Fields
        Implements Interfaces.IFields

        ''' <summary>
        ''' Kept from the constructor argument and read once, at the end of the constructor, when
        ''' the tab strip's key handlers are set up.
        ''' </summary>
        Private ReadOnly _cfg As Configuration


        ''' <summary>
        ''' The title, subtitle and user-info labels all get their fonts and colours in the
        ''' constructor, so callers receive styled labels rather than bare ones.
        ''' </summary>
        Public Property HeaderPanelTitleLabel As Label Implements Interfaces.IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As Label Implements Interfaces.IFields.HeaderPanelSubTitleLabel
        Public Property HeaderPanelUserInfoLabel As Label Implements Interfaces.IFields.HeaderPanelUserInfoLabel


        ''' <summary>
        ''' Defaults to 5850 on every new instance, and nothing in this class changes it.
        ''' </summary>
        Public Property AppScreenID As Integer? = 5850

        Public Property Tabs As TabStrip

        ''' <summary>
        ''' Both tabs are created in the constructor and passed to the tab strip in this order,
        ''' valid first and invalid second.
        ''' </summary>
        Public Property ExchangeRate_ValidImportTab As Tab
        Public Property ExchangeRate_InvalidImportTab As Tab


        ''' <summary>
        ''' All five buttons are 29 high and are assigned to the "Admin" security group right after
        ''' they are created.
        ''' </summary>
        Public Property CommitImportButton As Button
        Public Property CancelImportButton As Button
        Public Property DiscardInvalidRowsButton As Button
        Public Property ExportExchangeRateDate_InvalidImportButton As Button
        Public Property ViewExchangeRateDateButton As Button


        ''' <summary>
        ''' These three-state flags start as Nothing, which keeps "not yet known" apart from True
        ''' and False; nothing in this class sets them.
        ''' </summary>
        Public Property HasExchangeRateImport As Boolean? = Nothing
        Public Property HasInvalidImport As Boolean? = Nothing
        Public Property HasValidImport As Boolean? = Nothing

        ''' <summary>
        ''' These counts also start as Nothing rather than 0, so an import with no rows can be told
        ''' apart from one that has not been counted.
        ''' </summary>
        Public Property InvalidCount As Integer? = Nothing
        Public Property ValidCount As Integer? = Nothing

        ''' <summary>
        ''' Each grid is built only after every column of its structure has been assigned.
        ''' </summary>
        Public Property ExchangeRate_ValidImportGrid As Grid
        Public Property ExchangeRate_InvalidImportGrid As Grid

        ''' <summary>
        ''' The order of steps matters. The column properties must be filled before each Grid is
        ''' created from its structure type, and both tabs must exist before they go into the
        ''' TabStrip list. The configuration is used only after the strip exists.
        ''' </summary>
        Public Sub New(ByVal configuration As Configuration)
            _cfg = configuration

            ' Only this label gets a fixed caption here; it is drawn at font size 14 in white.
            HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14, False, False),
                                                    .ForeColor = Color.White,
                                                    .Caption = "Annual Exchange Rates Import"}

            ' The subtitle gets a font and a yellow colour but no caption, so its text has to be
            ' set elsewhere before it shows anything.
            HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12, False, False),
                                                       .ForeColor = Color.Yellow}

            ' The caption is joined once, when the object is built, as display name, " - " and
            ' role, for example "Name - Admin". A later change to WFSV.CurrentUser does not reach
            ' this label unless the caption is reassigned.
            HeaderPanelUserInfoLabel = New Label With {.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
                                                       .AutoSize = False,
                                                       .Font = StyleHelper.GetFont(8.25, False, False),
                                                       .ForeColor = Color.White,
                                                       .TextAlignment = ContentAlignment.TopRight}


            ' The Name "ExchangeRate_ValidImport" is the same string passed to the TabStrip
            ' constructor below, so renaming the tab means changing both places.
            ExchangeRate_ValidImportTab =
            New Tab With {.Name = "ExchangeRate_ValidImport",
                          .Caption = "Valid Rows"}
            ExchangeRate_ValidImportTab.ControlPermissions.SecurityGroup = "Admin"

            ExchangeRate_InvalidImportTab =
            New Tab With {.Name = "ExchangeRate_InvalidImport",
                          .Caption = "Invalid Rows"}
            ExchangeRate_InvalidImportTab.ControlPermissions.SecurityGroup = "Admin"


            ' In the Windows Forms convention the & marks the next letter as an access key. The
            ' five captions use e, l, a, d and g, so a new or edited caption should not reuse
            ' those letters.
            CommitImportButton = New Button With {.Caption = "Add / Updat&e Annual Exchange Rates", .Name = "CommitImport", .Height = 29, .IsDataAction = False}
            CommitImportButton.ControlPermissions.SecurityGroup = "Admin"


            CancelImportButton = New Button With {.Caption = "Cance&l Import", .Name = "CancelImport", .Height = 29, .IsDataAction = False}
            CancelImportButton.ControlPermissions.SecurityGroup = "Admin"

            ' This is the only button built with IsDataAction = True; the other four pass False.
            DiscardInvalidRowsButton = New Button With {.Caption = "Disc&ard Invalid Row(s)", .Name = "DiscardInvalidRows", .Height = 29, .IsDataAction = True}
            DiscardInvalidRowsButton.ControlPermissions.SecurityGroup = "Admin"

            ExportExchangeRateDate_InvalidImportButton =
            New Button With {.Caption = "Export Invali&d Annual Exchange Rates to Excel", .Name = "ExportExchangeRateDate_InvalidImport", .Height = 29, .IsDataAction = False}

            ExportExchangeRateDate_InvalidImportButton.ControlPermissions.SecurityGroup = "Admin"

            ViewExchangeRateDateButton = New Button With {.Caption = "Annual Exchan&ge Rates >>", .Name = "ViewExchangeRateDate", .Height = 29, .IsDataAction = False}
            ViewExchangeRateDateButton.ControlPermissions.SecurityGroup = "Admin"

            ' The six COLUMN_* columns are identical in both grids: text, hidden, unpinned except
            ' the error button, with no caption. Because the target properties are Shared,
            ' constructing a second instance replaces these column objects for every instance.
            ExchangeRate_ValidImportGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ExchangeRate_ValidImportGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ExchangeRate_ValidImportGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ExchangeRate_ValidImportGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Unlike its neighbours, this hidden column has a width of 21 and is pinned left.
            ExchangeRate_ValidImportGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ExchangeRate_ValidImportGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' This column is hidden and bound to the IMPORTID field, which is the same field name
            ' later passed to the Grid constructor.
            ExchangeRate_ValidImportGrid_Columns.ImportID = New GridColumn(ExchangeRate_ValidImport.Fields.IMPORTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The two formats agree for whole numbers. Excel row 12 shows as "12" and a five-digit
            ' row as "12345", with no group separators. The column is pinned left alongside the
            ' separator that follows.
            ExchangeRate_ValidImportGrid_Columns.RowNo = New GridColumn(ExchangeRate_ValidImport.Fields.ROWNO, ColumnType.Numeric, "Excel" & vbCrLf & "Row No", 60, PinnedColumnPosition.Left, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "################0", "d0", Nothing)
            ' This five-wide separator column is pinned left next to RowNo. The invalid grid has
            ' no separator, and its RowNo is not pinned.
            ExchangeRate_ValidImportGrid_Columns.PostSeparator131473 = New GridColumn("PostSeparator131473", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.Left, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The caption is split in two by vbCrLf. This call passes 3 in the position where the
            ' invalid grid's CurrencyCode passes 10.
            ExchangeRate_ValidImportGrid_Columns.CurrencyCode = New GridColumn(ExchangeRate_ValidImport.Fields.CURRENCYCODE, ColumnType.Text, "Currency" & vbCrLf & "Code", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 3, Nothing, Nothing, "Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ExchangeRate_ValidImportGrid_Columns.CalendarYear = New GridColumn(ExchangeRate_ValidImport.Fields.CALENDARYEAR, ColumnType.Numeric, "Calendar" & vbCrLf & "Year", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "################0", "d0", Nothing)
            ' Both format strings give four decimals with group separators. A rate of 1234.5 shows
            ' as "1,234.5000" and 0.85 shows as "0.8500". The year-end rate column below uses the
            ' same pair.
            ExchangeRate_ValidImportGrid_Columns.ExchangeRate = New GridColumn(ExchangeRate_ValidImport.Fields.EXCHANGERATE, ColumnType.Numeric, "Annual Average" & vbCrLf & "Exchange Rate", 90, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.0000", "n4", Nothing)
            ' Passes 25 in the position where the invalid grid's two source-name columns pass 50.
            ExchangeRate_ValidImportGrid_Columns.ExchangeRateSourceName = New GridColumn(ExchangeRate_ValidImport.Fields.EXCHANGERATESOURCENAME, ColumnType.Text, "Annual Average" & vbCrLf & "Exchange Rate Source", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ExchangeRate_ValidImportGrid_Columns.TreasuryExchangeRate = New GridColumn(ExchangeRate_ValidImport.Fields.TREASURYEXCHANGERATE, ColumnType.Numeric, "Year End" & vbCrLf & "Exchange Rate", 90, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.0000", "n4", Nothing)
            ExchangeRate_ValidImportGrid_Columns.TreasuryExchangeRateSourceName = New GridColumn(ExchangeRate_ValidImport.Fields.TREASURYEXCHANGERATESOURCENAME, ColumnType.Text, "Year End" & vbCrLf & "Exchange Rate Source", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' The grid receives the column set only as a Type, together with the IMPORTID field
            ' name and PermissionType.Edit. Every column in this grid is ReadOnly or Hidden, and
            ' none of them is Edit.
            ExchangeRate_ValidImportGrid = New Grid(NameOf(ExchangeRate_ValidImportGrid), GetType(ExchangeRate_ValidImportGrid_Columns), ExchangeRate_ValidImport.Fields.IMPORTID, PermissionType.Edit, False, False, False, False, False, False, "Admin", False, Nothing, Nothing, Nothing, False, False)

            ' These six hidden bookkeeping columns repeat the valid grid's definitions exactly but
            ' fill the other structure's properties.
            ExchangeRate_InvalidImportGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ExchangeRate_InvalidImportGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ExchangeRate_InvalidImportGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ExchangeRate_InvalidImportGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ExchangeRate_InvalidImportGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ExchangeRate_InvalidImportGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ExchangeRate_InvalidImportGrid_Columns.ImportID = New GridColumn(ExchangeRate_InvalidImport.Fields.IMPORTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Same formats as the valid grid's RowNo, but unpinned, and no separator column
            ' follows it.
            ExchangeRate_InvalidImportGrid_Columns.RowNo = New GridColumn(ExchangeRate_InvalidImport.Fields.ROWNO, ColumnType.Numeric, "Excel" & vbCrLf & "Row No", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "################0", "d0", Nothing)
            ' The caption here is one line, "Currency Code", while the valid grid splits it over
            ' two, and the call passes 10 where the valid grid passes 3.
            ExchangeRate_InvalidImportGrid_Columns.CurrencyCode = New GridColumn(ExchangeRate_InvalidImport.Fields.CURRENCYCODE, ColumnType.Text, "Currency Code", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 10, Nothing, Nothing, "Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ExchangeRate_InvalidImportGrid_Columns.CalendarYear = New GridColumn(ExchangeRate_InvalidImport.Fields.CALENDARYEAR, ColumnType.Numeric, "Calendar" & vbCrLf & "Year", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "################0", "d0", Nothing)
            ExchangeRate_InvalidImportGrid_Columns.ExchangeRate = New GridColumn(ExchangeRate_InvalidImport.Fields.EXCHANGERATE, ColumnType.Numeric, "Annual Average" & vbCrLf & "Exchange Rate", 90, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.0000", "n4", Nothing)
            ExchangeRate_InvalidImportGrid_Columns.ExchangeRateSourceName = New GridColumn(ExchangeRate_InvalidImport.Fields.EXCHANGERATESOURCENAME, ColumnType.Text, "Annual Average" & vbCrLf & "Exchange Rate Source", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ExchangeRate_InvalidImportGrid_Columns.TreasuryExchangeRate = New GridColumn(ExchangeRate_InvalidImport.Fields.TREASURYEXCHANGERATE, ColumnType.Numeric, "Year End" & vbCrLf & "Exchange Rate", 90, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.0000", "n4", Nothing)
            ExchangeRate_InvalidImportGrid_Columns.TreasuryExchangeRateSourceName = New GridColumn(ExchangeRate_InvalidImport.Fields.TREASURYEXCHANGERATESOURCENAME, ColumnType.Text, "Year End" & vbCrLf & "Exchange Rate Source", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Two error columns come from two different fields. The short message is visible and
            ' passes 103 in the length-style position, while the full ERRORMESSAGE column is
            ' hidden.
            ExchangeRate_InvalidImportGrid_Columns.ShortErrorMessage = New GridColumn(ExchangeRate_InvalidImport.Fields.SHORTERRORMESSAGE, ColumnType.Text, "Error Message", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 103, Nothing, Nothing, "Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ExchangeRate_InvalidImportGrid_Columns.ErrorMessage = New GridColumn(ExchangeRate_InvalidImport.Fields.ERRORMESSAGE, ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' This is the only button-type column and the only Edit column. It is also the only
            ' column passing True as its first Boolean flag, and it is pinned right. Its name is a
            ' literal string, not one of the ExchangeRate_InvalidImport.Fields constants used by
            ' the data columns.
            ExchangeRate_InvalidImportGrid_Columns.ViewErrorMessageButton = New GridColumn("EXCHANGERATE_INVALIDIMPORTGRID_VIEWERRORMESSAGEBUTTON", ColumnType.Button, "Error Details >>", 121, PinnedColumnPosition.Right, PermissionType.Edit, True, False, False, False, Nothing, Nothing, Nothing, "Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Built exactly like the valid grid apart from its name, its column structure and its
            ' Fields class.
            ExchangeRate_InvalidImportGrid = New Grid(NameOf(ExchangeRate_InvalidImportGrid), GetType(ExchangeRate_InvalidImportGrid_Columns), ExchangeRate_InvalidImport.Fields.IMPORTID, PermissionType.Edit, False, False, False, False, False, False, "Admin", False, Nothing, Nothing, Nothing, False, False)


            ' The list order sets the order of the tabs in the strip. The second argument is the
            ' Name string of the valid tab.
            Tabs = New TabStrip(New List(Of Tab) From {ExchangeRate_ValidImportTab, ExchangeRate_InvalidImportTab},
                                "ExchangeRate_ValidImport")


            ' Runs last, after both tabs are inside the strip, and is the only use of the stored
            ' configuration.
            Tabs.UseCustomKeyHandlers(_cfg)
        End Sub

        ''' <summary>
        ''' This structure holds no instance data; all 15 of its properties are Shared and are all
        ''' assigned in the constructor, so any instance of the structure sees the same columns.
        ''' </summary>
        Friend Structure ExchangeRate_ValidImportGrid_Columns
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn

            ''' <summary>
            ''' The nine data-related columns follow the six bookkeeping ones, in the same order in
            ''' which the constructor assigns them.
            ''' </summary>
            Public Shared Property ImportID As GridColumn
            Public Shared Property RowNo As GridColumn
            Public Shared Property PostSeparator131473 As GridColumn
            Public Shared Property CurrencyCode As GridColumn
            Public Shared Property CalendarYear As GridColumn
            Public Shared Property ExchangeRate As GridColumn
            Public Shared Property ExchangeRateSourceName As GridColumn
            Public Shared Property TreasuryExchangeRate As GridColumn
            Public Shared Property TreasuryExchangeRateSourceName As GridColumn
        End Structure


        ''' <summary>
        ''' This structure has 17 Shared properties, all assigned in the constructor. They are the
        ''' valid grid's set without the separator, plus two error-message columns and the
        ''' error-details button.
        ''' </summary>
        Friend Structure ExchangeRate_InvalidImportGrid_Columns

            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn

            Public Shared Property ImportID As GridColumn
            Public Shared Property RowNo As GridColumn
            Public Shared Property CurrencyCode As GridColumn
            Public Shared Property CalendarYear As GridColumn
            Public Shared Property ExchangeRate As GridColumn
            Public Shared Property ExchangeRateSourceName As GridColumn
            Public Shared Property TreasuryExchangeRate As GridColumn
            Public Shared Property TreasuryExchangeRateSourceName As GridColumn

            ''' <summary>
            ''' The short message is the visible column, while the full message stays hidden in the
            ''' grid.
            ''' </summary>
            Public Shared Property ShortErrorMessage As GridColumn
            Public Shared Property ErrorMessage As GridColumn

            ''' <summary>
            ''' The column's name is a literal string instead of a field constant, and it is the
            ''' only column whose type is Button.
            ''' </summary>
            Public Shared Property ViewErrorMessageButton As GridColumn

        End Structure
    End Class
End Namespace
