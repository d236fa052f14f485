' Builds the controls for an FBAR (foreign financial account) editor screen: header labels, a
' Close button, an add-account button, and a grid of account rows. The constructor sets every
' column definition before it creates the grid, which receives the Grid_Columns type rather than
' the column objects. The columns are shared properties of a nested structure, so every Fields
' instance uses the same set, and each new instance replaces it. The nullable state properties
' start unset and are left for other code to fill.
Option Explicit On
Option Strict Off

Imports System.Configuration
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Interfaces
Imports TELRAREL.Common.DAL.Silos
Imports Telerik.WinControls.UI

Namespace TaxReturn_FBAR.Editor
    Public Class Fields
        Implements IFields

        ''' <summary>
        ''' Holds the configuration passed to the constructor for the life of the editor.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Sub New(configuration As Configuration)
            _cfg = configuration

            ' The title has the fixed caption "FBAR". The subtitle gets only its font and colour
            ' here, so its text must come from other code.
            HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14), .ForeColor = Color.White, .Caption = "FBAR"}
            HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12), .ForeColor = Color.Yellow}

            MainCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}

            ' The button is marked as a data action and, like the grid's columns, is tied to the
            ' "TDO Submissions" security group.
            Main_AddTaxFBARButton = New Button With {.Caption = "&Add Foreign Financial Account", .Name = "AddTaxFBAR", .Height = 23, .IsDataAction = True}
            Main_AddTaxFBARButton.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' These bookkeeping columns are named by string literals, not by TaxFBAR_List fields,
            ' and are all Hidden. The error-button column still has a width of 21 and is pinned
            ' left.
            Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Data, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden)
            Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Data, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden)
            Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Data, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden)
            Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Data, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden)
            Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Data, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden)
            Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Data, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden)

            ' The id columns come from TaxFBAR_List field names and are hidden. TaxFBARID is also
            ' the key field handed to the grid below.
            Grid_Columns.TaxFBARID = New GridColumn(TaxFBAR_List.Fields.TAXFBARID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden)
            Grid_Columns.TaxReturnID = New GridColumn(TaxFBAR_List.Fields.TAXRETURNID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden)
            Grid_Columns.TrafficLightID = New GridColumn(TaxFBAR_List.Fields.TRAFFICLIGHTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden)
            ' Each visible data column is ReadOnly, and vbNewLine splits its header over two
            ' lines. These columns pass a number in a later argument slot (100 here), while the
            ' balance columns give a width of 90 in the fourth argument.
            Grid_Columns.BankName = New GridColumn(TaxFBAR_List.Fields.BANKNAME, ColumnType.Data, "Institution" & vbNewLine & "Name", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, , , 100, , , "TDO Submissions")
            Grid_Columns.CountryName = New GridColumn(TaxFBAR_List.Fields.COUNTRYNAME, ColumnType.Data, "Country", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, , , 50, , , "TDO Submissions")
            Grid_Columns.AccountRef = New GridColumn(TaxFBAR_List.Fields.ACCOUNTREF, ColumnType.Data, "Account" & vbNewLine & "Number", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, , , 40, , , "TDO Submissions")
            Grid_Columns.AccountOwnershipTypeName = New GridColumn(TaxFBAR_List.Fields.ACCOUNTOWNERSHIPTYPENAME, ColumnType.Data, "Account" & vbNewLine & "Ownership", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, , , 35, , , "TDO Submissions")
            Grid_Columns.FBARAccountTypeName = New GridColumn(TaxFBAR_List.Fields.FBARACCOUNTTYPENAME, ColumnType.Data, "Account" & vbNewLine & "Type", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, , , 60, , , "TDO Submissions")
            ' Both balance columns are numeric and right-aligned, with two format strings. Under
            ' "n2", for example, 1234567.5 shows as 1,234,567.50.
            Grid_Columns.USDHighestPeakBalance = New GridColumn(TaxFBAR_List.Fields.USDHIGHESTPEAKBALANCE, ColumnType.Numeric, "Highest Peak Balance" & vbNewLine & "USD Amount", 90, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, , , , , , "TDO Submissions", , , , , ContentAlignment.MiddleRight, , , , "#####,###,###,###,##0.00", "n2")
            Grid_Columns.USDYearEndBalance = New GridColumn(TaxFBAR_List.Fields.USDYEARENDBALANCE, ColumnType.Numeric, "Year End Balance" & vbNewLine & "USD Amount", 90, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, , , , , , "TDO Submissions", , , , , ContentAlignment.MiddleRight, , , , "#####,###,###,###,##0.00", "n2")
            Grid_Columns.QuestionStatusName = New GridColumn(TaxFBAR_List.Fields.QUESTIONSTATUSNAME, ColumnType.Data, "Status", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, , , 20, , , "TDO Submissions")
            ' This column holds a ">>" button, not data, so its name is a literal. It is pinned
            ' right, is EditOnly, and is 29 wide.
            Grid_Columns.EditTaxFBARButton = New GridColumn("GRID_EDITTAXFBARBUTTON", ColumnType.Button, ">>", 29, PinnedColumnPosition.Right, PermissionType.EditOnly, True, , , , , , , "TDO Submissions")

            'UX
            Grid = New Grid("Grid", GetType(Grid_Columns), TaxFBAR_List.Fields.TAXFBARID, PermissionType.EditOnly, False, False, True, False, False, False, "TDO Submissions", False, , , , , True)
        End Sub

        Public Property HeaderPanelTitleLabel As Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
        ''' <summary>
        ''' No label is created for this property in the constructor, so it stays Nothing until
        ''' another caller assigns it.
        ''' </summary>
        Public Property HeaderPanelUserInfoLabel As Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel

        ''' <summary>
        ''' Every instance starts with this screen id. Because the property is nullable, it can also
        ''' be cleared.
        ''' </summary>
        Public Property AppScreenID As Integer? = 4998
        Public Property MainCancelButton As Button
        Public Property Main_AddTaxFBARButton As Button
        ''' <summary>
        ''' These flags start as Nothing so that an unset value can be told apart from False or a
        ''' real id.
        ''' </summary>
        Public Property IsNotValidNationality As Boolean? = Nothing
        Public Property TaxReturnID As Integer? = Nothing
        Public Property TaxReturnStatusID_IsFinal As Boolean? = Nothing
        ''' <summary>
        ''' The grid is created last in the constructor, after every shared column property has been
        ''' assigned.
        ''' </summary>
        Public Property Grid As Grid

        ''' <summary>
        ''' The properties are Shared, so a second Fields instance overwrites the column objects of
        ''' the first. Any grid built earlier keeps whatever objects it already took.
        ''' </summary>
        Friend Structure Grid_Columns
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn

            Public Shared Property TaxFBARID As GridColumn
            Public Shared Property TaxReturnID As GridColumn
            Public Shared Property TrafficLightID As GridColumn
            Public Shared Property BankName As GridColumn
            Public Shared Property CountryName As GridColumn
            Public Shared Property AccountRef As GridColumn
            Public Shared Property AccountOwnershipTypeName As GridColumn
            Public Shared Property FBARAccountTypeName As GridColumn
            Public Shared Property USDHighestPeakBalance As GridColumn
            Public Shared Property USDYearEndBalance As GridColumn
            Public Shared Property QuestionStatusName As GridColumn
            Public Shared Property EditTaxFBARButton As GridColumn
        End Structure

    End Class

End Namespace
