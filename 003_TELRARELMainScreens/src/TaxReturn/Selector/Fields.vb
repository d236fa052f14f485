' Builds the controls for a screen that lets the user pick a tax return: header labels and
' buttons, a search box, and a grid whose columns live as shared properties on a nested structure.
' The constructor creates every column first and then passes the structure's type, not the column
' objects, to the grid, with the tax return ID field as the key. A module keeps one cache entry
' for the grid's data and checks it against the data layer and its expiry time. A spawn parameters
' class stores an optional tax return ID and raises a flag once a non-null ID is given.
Option Strict On

Imports TELRAREL.Common.DAL.Silos

Namespace TaxReturn.Selector

#Region "Fields"

''' <summary>
''' Each new instance creates fresh controls. The Grid_Columns properties are Shared, though, so
''' constructing another instance replaces the column objects for every instance.
''' </summary>
Public Class Fields
Implements RalnoRo.WinForms.Interfaces.IFields

#Region "Properties and Variables"

#Region "Header"

    Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
    ''' <summary>
    ''' The constructor never assigns this label, so it stays Nothing after construction, unlike the
    ''' title and subtitle labels.
    ''' </summary>
    Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel
    Public Property MainClearButton As RalnoRo.WinForms.Controls.Buttons.Button
    Public Property MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button
#End Region

#Region "Filter"

    Public Property SearchTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property SearchTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox

#End Region

#Region "Filter - Local Variables - Expose to Other Filter Modules"
    ''' <summary>
    ''' Both values start as Nothing, and the nullable Integer lets "no tax return chosen" differ
    ''' from an ID of zero. Nothing in this class assigns them after that.
    ''' </summary>
    Public Property TaxReturnFullName As String = Nothing
    Public Property TaxReturnID As Integer? = Nothing
#End Region

#Region "Grid"

    Public Property Grid As RalnoRo.WinForms.Controls.Grids.Grid
    Public Property Grid_Label As RalnoRo.WinForms.Controls.Labels.Label

#Region "Columns"

    ''' <summary>
    ''' The structure holds only Shared properties and is never instantiated here. The grid is
    ''' handed GetType(Grid_Columns) and reaches the column set through that type.
    ''' </summary>
    Friend Structure Grid_Columns

#Region "Objects"

        Public Shared Property TaxReturnFullName As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property TaxReturnID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property TrafficLightID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property TaxYear As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property DisplayName As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property EmailAddress As RalnoRo.WinForms.Controls.Grids.GridColumn
        ''' <summary>
        ''' Unlike the data columns, this name is a literal string rather than a data layer field
        ''' constant, because the column is a separator and not a field.
        ''' </summary>
        Public Shared Property PreSeparator105367 As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property TaxReturnStatusName As RalnoRo.WinForms.Controls.Grids.GridColumn

#End Region

#Region "Buttons"

        Public Shared Property SelectButton As RalnoRo.WinForms.Controls.Grids.GridColumn

#End Region

    End Structure

#End Region

#End Region

#End Region

#Region "Construction"

    Public Sub New(ByVal configuration As Configuration)

#Region "Header"

        HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label()
        HeaderPanelTitleLabel.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False)
        HeaderPanelTitleLabel.ForeColor = Color.White
        HeaderPanelTitleLabel.Caption = "TDO Submission"
        HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label()
        HeaderPanelSubTitleLabel.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12, False, False)
        HeaderPanelSubTitleLabel.ForeColor = Color.Yellow
        MainCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button()
        ' The ampersand marks the following letter as the access key, so Cancel uses C and Clear
        ' uses L, and the two header buttons do not compete for the same key.
        MainCancelButton.Caption = "&Cancel"
        MainCancelButton.DefaultTabStop = False
        MainClearButton = New RalnoRo.WinForms.Controls.Buttons.Button()
        MainClearButton.Caption = "C&lear"
        MainClearButton.DefaultTabStop = False
#End Region

#Region "Filter"

        SearchTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label()
        SearchTextBox_Label.Caption = "Search:"
        SearchTextBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.FullAccess
        SearchTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox()
        SearchTextBox.Name = "SearchTextBox"
        ' "Universal Full Access" is repeated as a literal in the captioned columns and in the
        ' grid below. Renaming the group means changing every occurrence.
        SearchTextBox.ControlPermissions.SecurityGroup = "Universal Full Access"
        SearchTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.FullAccess
#End Region

#Region "Grid"

        ' The first three columns pass Nothing for caption and width and use NoAccess. The
        ' captioned columns further down use ReadOnly and the shared security group instead.
        Grid_Columns.TaxReturnFullName = New RalnoRo.WinForms.Controls.Grids.GridColumn(
          TaxReturn_Search.Fields.TAXRETURNFULLNAME,
          RalnoRo.WinForms.Controls.Grids.ColumnType.TextColumn,
          Nothing, Nothing,
          Telerik.WinControls.UI.PinnedColumnPosition.None,
          RalnoRo.WinForms.Security.PermissionType.NoAccess,
          False, False, False, False, Nothing, Nothing, Nothing, Nothing,
          RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None,
          Nothing, False, Nothing,
          ContentAlignment.MiddleLeft,
          Nothing, Nothing, Nothing, Nothing, Nothing, Nothing
        )
        ' This column's field constant is the same one passed to the Grid constructor as its key
        ' field, so the two must stay in step.
        Grid_Columns.TaxReturnID = New RalnoRo.WinForms.Controls.Grids.GridColumn(
          TaxReturn_Search.Fields.TAXRETURNID,
          RalnoRo.WinForms.Controls.Grids.ColumnType.UniqueIdentifier,
          Nothing, Nothing,
          Telerik.WinControls.UI.PinnedColumnPosition.None,
          RalnoRo.WinForms.Security.PermissionType.NoAccess,
          False, False, False, False, Nothing, Nothing, Nothing, Nothing,
          RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None,
          Nothing, False, Nothing,
          ContentAlignment.MiddleLeft,
          Nothing, Nothing, Nothing, Nothing, Nothing, Nothing
        )
        Grid_Columns.TrafficLightID = New RalnoRo.WinForms.Controls.Grids.GridColumn(
          TaxReturn_Search.Fields.TRAFFICLIGHTID,
          RalnoRo.WinForms.Controls.Grids.ColumnType.UniqueIdentifier,
          Nothing, Nothing,
          Telerik.WinControls.UI.PinnedColumnPosition.None,
          RalnoRo.WinForms.Security.PermissionType.NoAccess,
          False, False, False, False, Nothing, Nothing, Nothing, Nothing,
          RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None,
          Nothing, False, Nothing,
          ContentAlignment.MiddleLeft,
          Nothing, Nothing, Nothing, Nothing, Nothing, Nothing
        )
        ' The format string is a .NET custom numeric pattern: each # is an optional digit and the
        ' final 0 is required, with no group separator. For example, 12345 renders as "12345" and
        ' 0 renders as "0" rather than blank. Right alignment suits the numeric display.
        Grid_Columns.TaxYear = New RalnoRo.WinForms.Controls.Grids.GridColumn(
          TaxReturn_Search.Fields.TAXYEAR,
          RalnoRo.WinForms.Controls.Grids.ColumnType.UniqueIdentifier,
          "Tax Year", 60,
          Telerik.WinControls.UI.PinnedColumnPosition.None,
          RalnoRo.WinForms.Security.PermissionType.ReadOnly,
          False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access",
          RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None,
          Nothing, False, Nothing,
          ContentAlignment.MiddleRight,
          Nothing, Nothing, Nothing, "################0", Nothing, Nothing
        )
        Grid_Columns.DisplayName = New RalnoRo.WinForms.Controls.Grids.GridColumn(
          TaxReturn_Search.Fields.DISPLAYNAME,
          RalnoRo.WinForms.Controls.Grids.ColumnType.TextColumn,
          "Client Name", Nothing,
          Telerik.WinControls.UI.PinnedColumnPosition.None,
          RalnoRo.WinForms.Security.PermissionType.ReadOnly,
          False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access",
          RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None,
          Nothing, False, Nothing,
          ContentAlignment.MiddleLeft,
          Nothing, Nothing, Nothing, Nothing, Nothing, Nothing
        )
        Grid_Columns.EmailAddress = New RalnoRo.WinForms.Controls.Grids.GridColumn(
          TaxReturn_Search.Fields.EMAILADDRESS,
          RalnoRo.WinForms.Controls.Grids.ColumnType.TextColumn,
          "Email Address", Nothing,
          Telerik.WinControls.UI.PinnedColumnPosition.None,
          RalnoRo.WinForms.Security.PermissionType.ReadOnly,
          False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access",
          RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None,
          Nothing, False, Nothing,
          ContentAlignment.MiddleLeft,
          Nothing, Nothing, Nothing, Nothing, Nothing, Nothing
        )
        ' This separator is 5 wide and pinned to the right. It is declared before the Status and
        ' Select columns, which are pinned right as well.
        Grid_Columns.PreSeparator105367 = New RalnoRo.WinForms.Controls.Grids.GridColumn(
          "PreSeparator105367",
          RalnoRo.WinForms.Controls.Grids.ColumnType.ColumnSeparator,
          Nothing, 5,
          Telerik.WinControls.UI.PinnedColumnPosition.Right,
          RalnoRo.WinForms.Security.PermissionType.ReadOnly,
          False, False, False, False, Nothing, Nothing, Nothing, Nothing,
          RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None,
          Nothing, False, Nothing,
          ContentAlignment.MiddleLeft,
          Nothing, Nothing, Nothing, Nothing, Nothing, Nothing
        )
        Grid_Columns.TaxReturnStatusName = New RalnoRo.WinForms.Controls.Grids.GridColumn(
          TaxReturn_Search.Fields.TAXRETURNSTATUSNAME,
          RalnoRo.WinForms.Controls.Grids.ColumnType.TextColumn,
          "Status", Nothing,
          Telerik.WinControls.UI.PinnedColumnPosition.Right,
          RalnoRo.WinForms.Security.PermissionType.ReadOnly,
          False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access",
          RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None,
          Nothing, False, Nothing,
          ContentAlignment.MiddleLeft,
          Nothing, Nothing, Nothing, Nothing, Nothing, Nothing
        )
        ' This is the only column with FullAccess and with True in the first Boolean slot. Every
        ' other column passes False there.
        Grid_Columns.SelectButton = New RalnoRo.WinForms.Controls.Grids.GridColumn(
          "GRID_SELECTBUTTON",
          RalnoRo.WinForms.Controls.Grids.ColumnType.ButtonColumn,
          "Select", 55,
          Telerik.WinControls.UI.PinnedColumnPosition.Right,
          RalnoRo.WinForms.Security.PermissionType.FullAccess,
          True, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access",
          RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None,
          Nothing, False, Nothing,
          ContentAlignment.MiddleLeft,
          Nothing, Nothing, Nothing, Nothing, Nothing, Nothing
        )

        ' Every shared column property is assigned above before this call, because the grid
        ' receives only the structure's type. Moving this line earlier would hand it a type whose
        ' column properties are still Nothing.
        Grid = New RalnoRo.WinForms.Controls.Grids.Grid("Grid", GetType(Grid_Columns), TaxReturn_Search.Fields.TAXRETURNID,
          RalnoRo.WinForms.Security.PermissionType.FullAccess,
          False, False, True, False, False, False, "Universal Full Access", False, Nothing, Nothing, Nothing, False, False)
#End Region

    End Sub


#End Region

End Class

#End Region

#Region "Grid Data Class"

''' <summary>
''' A module is shared by nature, so the application holds one cached grid data entry, and every
''' caller sees the same CacheItem.
''' </summary>
Friend Module Grid_DATA

    Public Property CacheItem As TELRAREL.Common.DAL.Framework.CacheItem = Nothing

    ''' <summary>
    ''' Returns False when no item is held. It also clears the item and returns False when the data
    ''' layer no longer reports its cache ID, or when the expiry is at or before now. For example,
    ''' an expiry exactly equal to Date.Now compares to 0 and counts as expired.
    ''' </summary>
    Public Function IsValid() As Boolean

        If CacheItem Is Nothing Then Return False

        ' Or, unlike OrElse, evaluates both operands, so CacheExists is queried even when the
        ' expiry check alone would already fail.
        If Not TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Search.CacheExists(CacheItem.CacheItemID) Or Date.Compare(CacheItem.ExpiryDateTime, Date.Now) <= 0 Then
            ' Clearing the item lets later calls return False at the null check without querying
            ' the data layer again.
            CacheItem = Nothing 'remove it
            Return False
        End If
        Return True

    End Function

End Module

#End Region

#Region "Filter SpawnParameters Class"

''' <summary>
''' Collects values through the ISpawnParameters interface. The only value held here is a tax return
''' ID, and its setter keeps HasSpawnCallValue in step.
''' </summary>
Public Class SpawnParameters
    Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

    Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
    ''' <summary>
    ''' No member of this class sets this flag, so it keeps its False default unless a caller
    ''' assigns it.
    ''' </summary>
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

    Private _TaxReturnID As Integer? = Nothing
    Public Property TaxReturnID As Integer?
        Set(value As Integer?)
            _TaxReturnID = value
            ' The flag is raised on a non-null value but never lowered. Setting 5 and then Nothing
            ' leaves TaxReturnID as Nothing while HasSpawnCallValue stays True.
            If value IsNot Nothing Then HasSpawnCallValue = True
        End Set
        Get
            Return _TaxReturnID
        End Get
    End Property

End Class

#End Region

End Namespace
