Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Base
Imports TELRAREL.Common.DAL
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition

Namespace TaxReturn_NonUSEmploymentStockOption.Editor
Public Class Fields
    Implements IFields

#Region "Controls"
#Region "Header Panel Fields"
    Public Property HeaderPanelTitleLabel As Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel
#End Region
#Region "Panel Fields"
#Region "Main"
    Public Property AppScreenID As Integer? = 4901
    Public Property MainCancelButton As Button
    Public Property Main_AddTaxEmploymentStockOption_NonUSButton As Button
#End Region
#Region "Variables"
    Public Property HasTaxEmploymentStockOption_NonUS As Boolean? = Nothing
    Public Property IsNotValidNationality As Boolean? = Nothing
    Public Property TaxReturnID As Integer? = Nothing
    Public Property TaxReturnStatusID_IsFinal As Boolean? = Nothing
    Public Property VersionNo As Integer? = Nothing
#End Region
#End Region
#End Region

#Region "Grid"
    Public Property Grid As Grid
#End Region

#Region "Constructor"
    Private ReadOnly _cfg As Configuration

    Public Sub New(configuration As Configuration)
        _cfg = configuration

        HeaderPanelTitleLabel = New Label() With {
            .Font = StyleHelper.GetFont(14.0F, False, False),
            .ForeColor = Color.White,
            .Caption = "Non-US Employment Equity-based Compensation"
        }
        HeaderPanelSubTitleLabel = New Label() With {
            .Font = StyleHelper.GetFont(12.0F, False, False),
            .ForeColor = Color.Yellow
        }

        MainCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
        Main_AddTaxEmploymentStockOption_NonUSButton = New Button With {.Caption = "&Add Equity-based Compensation", .Name = "AddTaxEmploymentStockOption_NonUS", .Height = 23, .IsDataAction = True}
        Main_AddTaxEmploymentStockOption_NonUSButton.ControlPermissions.SecurityGroup = "TDO Submissions"

        Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        Grid_Columns.TaxEmploymentStockOptionID = New GridColumn(Silos.TaxEmploymentStockOption_NonUSList.Fields.TAXEMPLOYMENTSTOCKOPTIONID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.TaxReturnID = New GridColumn(Silos.TaxEmploymentStockOption_NonUSList.Fields.TAXRETURNID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.CompositeEmployerName = New GridColumn(Silos.TaxEmploymentStockOption_NonUSList.Fields.COMPOSITEEMPLOYERNAME, ColumnType.Text, "Employer", Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, 100, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.CompositeCompensationTypeName = New GridColumn(Silos.TaxEmploymentStockOption_NonUSList.Fields.COMPOSITECOMPENSATIONTYPENAME, ColumnType.Text, "Compensation" & vbCrLf & "Type", Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, 28, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.GrantDate = New GridColumn(Silos.TaxEmploymentStockOption_NonUSList.Fields.GRANTDATE, ColumnType.Text, "Grant" & vbCrLf & "Date", 90, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
        Grid_Columns.VestDate = New GridColumn(Silos.TaxEmploymentStockOption_NonUSList.Fields.VESTDATE, ColumnType.Text, "Vest" & vbCrLf & "Date", 90, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
        Grid_Columns.ExerciseDate = New GridColumn(Silos.TaxEmploymentStockOption_NonUSList.Fields.EXERCISEDATE, ColumnType.Text, "Exercise" & vbCrLf & "Date", 90, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
        Grid_Columns.NoOfShares = New GridColumn(Silos.TaxEmploymentStockOption_NonUSList.Fields.NOOFSHARES, ColumnType.Numeric, "No of" & vbCrLf & "Shares", 90, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)
        Grid_Columns.PostSeparator122458 = New GridColumn("PostSeparator122458", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.CurrencyCode = New GridColumn(Silos.TaxEmploymentStockOption_NonUSList.Fields.CURRENCYCODE, ColumnType.Text, "", Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, 3, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.GrantPrice = New GridColumn(Silos.TaxEmploymentStockOption_NonUSList.Fields.GRANTPRICE, ColumnType.Numeric, "Grant" & vbCrLf & "Price", 90, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)
        Grid_Columns.USDGrantPrice = New GridColumn(Silos.TaxEmploymentStockOption_NonUSList.Fields.USDGRANTPRICE, ColumnType.Numeric, "Fair Market" & vbCrLf & "Value (USD)", 90, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)
        Grid_Columns.CompositeGrantExchangeRateDateText = New GridColumn(Silos.TaxEmploymentStockOption_NonUSList.Fields.COMPOSITEGRANTEXCHANGERATEDATETEXT, ColumnType.Text, "Exchange" & vbCrLf & "Rate (Grant)", Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, 75, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.PostSeparator131409 = New GridColumn("PostSeparator131409", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ExercisePrice = New GridColumn(Silos.TaxEmploymentStockOption_NonUSList.Fields.EXERCISEPRICE, ColumnType.Numeric, "Exercise" & vbCrLf & "Price", 90, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)
        Grid_Columns.USDExercisePrice = New GridColumn(Silos.TaxEmploymentStockOption_NonUSList.Fields.USDEXERCISEPRICE, ColumnType.Numeric, "Exercise" & vbCrLf & "Price (USD)", 90, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)
        Grid_Columns.CompositeExerciseExchangeRateDateText = New GridColumn(Silos.TaxEmploymentStockOption_NonUSList.Fields.COMPOSITEEXERCISEEXCHANGERATEDATETEXT, ColumnType.Text, "Exchange" & vbCrLf & "Rate (Exercise)", Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, 75, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        Grid_Columns.EditTaxEmploymentStockOption_NonUSButton = New GridColumn("GRID_EDITTAXEMPLOYMENTSTOCKOPTION_NONUSBUTTON", ColumnType.Button, ">>", 29, PinnedColumnPosition.Right, PermissionType.Edit, True, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        Grid = New Grid("Grid", GetType(Grid_Columns), Silos.TaxEmploymentStockOption_NonUSList.Fields.TAXEMPLOYMENTSTOCKOPTIONID, PermissionType.Edit, False, False, False, False, False, False, "TDO Submissions", False, Nothing, Nothing, Nothing, False, True)
    End Sub
#End Region

#Region "Grid Columns"
    Friend Structure Grid_Columns
#Region "Constant Columns"
        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn

#End Region

#Region "Read-Only Columns"
        Public Shared Property TaxEmploymentStockOptionID As GridColumn
        Public Shared Property TaxReturnID As GridColumn
        Public Shared Property CompositeEmployerName As GridColumn
        Public Shared Property CompositeCompensationTypeName As GridColumn
        Public Shared Property GrantDate As GridColumn
        Public Shared Property VestDate As GridColumn
        Public Shared Property ExerciseDate As GridColumn
        Public Shared Property NoOfShares As GridColumn
        Public Shared Property PostSeparator122458 As GridColumn
        Public Shared Property CurrencyCode As GridColumn
        Public Shared Property GrantPrice As GridColumn
        Public Shared Property USDGrantPrice As GridColumn
        Public Shared Property CompositeGrantExchangeRateDateText As GridColumn
        Public Shared Property PostSeparator131409 As GridColumn
        Public Shared Property ExercisePrice As GridColumn
        Public Shared Property USDExercisePrice As GridColumn
        Public Shared Property CompositeExerciseExchangeRateDateText As GridColumn

        Public Shared Property EditTaxEmploymentStockOption_NonUSButton As GridColumn

#End Region

    End Structure

#End Region

End Class
End Namespace
