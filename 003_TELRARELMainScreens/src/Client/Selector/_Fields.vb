' Builds the controls for a client selection screen: title labels, cancel and clear buttons, a
' search box, and a grid of client search results. The constructor first fills the shared column
' definitions in Grid_Columns and then creates the grid, passing it that type and the CLIENTID
' field as its key. Grid_DATA keeps one module-wide cache entry and drops it once the entry is
' gone from the data layer or past its expiry time. TAB_MAIN_FILTER_DATA supplies the filter check
' for a Fields instance.
Namespace Client.Selector
Public Class Fields
    Implements RalnoRo.WinForms.Interfaces.IFields

#Region " Header "
    ''' <summary>
    ''' Only the title and subtitle are created in the constructor; the user info label stays
    ''' Nothing until something else assigns it.
    ''' </summary>
    Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel

#End Region

#Region "Filters"

    Public Property MainClearButton As RalnoRo.WinForms.Controls.Buttons.Button
    Public Property MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button

    Public Property HasFiltersChanged As Boolean

    'Search box
    Public Property SearchTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property SearchTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox

#End Region

    ''' <summary>
    ''' ClientID and ClientName start empty and the constructor does not set them, so code reading
    ''' them before a selection gets Nothing.
    ''' </summary>
    Public Property ClientID As Integer? = Nothing
    Public Property ClientName As String = Nothing
    Public Property Main_IsActiveFilter As Boolean
    Public Property Grid As RalnoRo.WinForms.Controls.Grids.Grid
    Public Property Grid_Label As RalnoRo.WinForms.Controls.Labels.Label

    Public Sub New(configuration As Screens.Client.Selector.Configuration)
        HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
            .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14.0F, False, False),
            .ForeColor = Color.White,
            .Caption = "Select Client"
        }
        HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
            .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12.0F, False, False),
            .ForeColor = Color.Yellow
        }

        #Region "Filters"

        'Cancel button
        MainCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
            .Caption = "&Cancel",
            .DefaultTabStop = False
        }

        'Clear button
        MainClearButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
            .Caption = "C&lear",
            .DefaultTabStop = False
        }

        'Search box
        SearchTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
        .Caption = "Search:"
    }
        ' The label gets Editable design permission but, unlike the text box, no security group.
        SearchTextBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Editable
        SearchTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
        .Name = "SearchTextBox"
    }
        ' Access to the search box is tied to the "Universal Full Access" group, the same group
        ' used on the grid and its visible columns.
        SearchTextBox.ControlPermissions.SecurityGroup = "Universal Full Access"
        SearchTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Editable
        #End Region
        ' Grid_Columns holds Shared properties, so each new Fields overwrites the columns seen by
        ' every instance; they are assigned here, before the grid is built from the Grid_Columns
        ' type. The ID column is a Hidden Identifier with no caption, width or security group, so
        ' it carries the row key without showing it.
        Fields.Grid_Columns.ClientID = New RalnoRo.WinForms.Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.Client_Search.Fields.CLIENTID, RalnoRo.WinForms.Controls.Grids.ColumnType.Identifier, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Fields.Grid_Columns.ClientRef = New RalnoRo.WinForms.Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.Client_Search.Fields.CLIENTREF, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Client ID", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Fields.Grid_Columns.ClientName = New RalnoRo.WinForms.Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.Client_Search.Fields.CLIENTNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Client / User Name", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Fields.Grid_Columns.OfficeName = New RalnoRo.WinForms.Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.Client_Search.Fields.OFFICENAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Office", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Fields.Grid_Columns.EmailAddress = New RalnoRo.WinForms.Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.Client_Search.Fields.EMAILADDRESS, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Email", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The vbCrLf puts a line break inside the header text, between "Tax Contact" and "/
        ' Coordinator".
        Fields.Grid_Columns.TaxContactUserDisplayName = New RalnoRo.WinForms.Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.Client_Search.Fields.TAXCONTACTUSERDISPLAYNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Tax Contact" & vbCrLf & "/ Coordinator", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Unlike the text columns, the active flag gets a fixed width of 60, a check box and
        ' centred alignment.
        Fields.Grid_Columns.IsActive = New RalnoRo.WinForms.Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.Client_Search.Fields.ISACTIVE, RalnoRo.WinForms.Controls.Grids.ColumnType.CheckBox, "Active?", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The select button has no DAL field behind it, so it uses its own "GRID_SELECTBUTTON"
        ' name; it is pinned to the right edge at width 55, and is the only column marked Editable
        ' and with the first Boolean flag True.
        Fields.Grid_Columns.SelectButton = New RalnoRo.WinForms.Controls.Grids.GridColumn("GRID_SELECTBUTTON", RalnoRo.WinForms.Controls.Grids.ColumnType.Button, "Select", 55, Telerik.WinControls.UI.PinnedColumnPosition.Right, RalnoRo.WinForms.Security.PermissionType.Editable, True, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The grid takes CLIENTID as its key field, the same field as the hidden Identifier
        ' column, and is given the Grid_Columns type for its column layout.
        Grid = New RalnoRo.WinForms.Controls.Grids.Grid(
            "Grid",
            GetType(Screens.Client.Selector.Fields.Grid_Columns),
            TELRAREL.Common.DAL.Silos.Client_Search.Fields.CLIENTID,
            RalnoRo.WinForms.Security.PermissionType.Editable,
            False,
            False,
            False,
            False,
            True,
            False,
            "Universal Full Access",
            False,
            Nothing,
            Nothing,
            Nothing,
            False,
            False)
    End Sub

    ''' <summary>
    ''' Being Friend and made only of Shared properties, it acts as one application-wide table of
    ''' column definitions rather than per-instance data.
    ''' </summary>
    Friend Structure Grid_Columns
        Public Shared Property ClientID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property ClientRef As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property ClientName As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property OfficeName As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property EmailAddress As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property TaxContactUserDisplayName As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsActive As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property SelectButton As RalnoRo.WinForms.Controls.Grids.GridColumn
    End Structure

End Class

''' <summary>
''' CacheItem is module-level, so one cache entry is shared by all code in the assembly that uses
''' Grid_DATA.
''' </summary>
Friend Module Grid_DATA

    Public Property CacheItem As TELRAREL.Common.DAL.Framework.CacheItem

    Public Function IsValid() As Boolean

        ' IsValid both tests and tidies: a missing entry returns False, and a stale one is set to
        ' Nothing before returning False, so later calls take this first branch.
        If (CacheItem Is Nothing) Then
            Return False
        ElseIf (TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client_Search.CacheExists(CacheItem.CacheItemID) = False) Or (CacheItem.ExpiryDateTime <= Date.Now) Then
            CacheItem = Nothing
            Return False
        End If

        Return True

    End Function

End Module

Friend Module TAB_MAIN_FILTER_DATA

    ''' <summary>
    ''' Ignores its argument and returns True for any Fields instance, so filter data is treated as
    ''' valid.
    ''' </summary>
    Public Function IsValid(fields As Fields) As Boolean

        Return True

    End Function

End Module
End Namespace
