' Builds every control of the in-house KPI list screen over service lines: header labels, one grid
' tab with Save and Cancel buttons, and a grid. All setup happens in the constructor, in a fixed
' order. The grid's columns are first assigned to the shared Grid_Columns structure, and only then
' is the grid created from that type. The stored configuration is used at the end, when the tab
' strip's key handlers are set. The Grid_DATA module holds one cache item shared by all callers
' and reports whether it can still be used, dropping it once it is gone or expired.
Imports System.Collections.Generic
Imports System.Drawing
Imports System.Windows.Forms
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Classes
Imports TELRAREL.Common.DAL
Imports Telerik.WinControls.UI
Imports STR = TELRAREL.Common.Helpers.AppVariables.ServiceLine
Imports SHR = TELRAREL.Common.Helpers.AppVariables.Shared

Namespace ServiceLine.List
    Public Class Fields
        Implements IFields

        ''' <summary>
        ''' Kept only to pass to Tabs.UseCustomKeyHandlers as the constructor's last step.
        ''' </summary>
        Private ReadOnly _Cfg As Configuration

#Region "Component Declarations"
        Public Property HeaderPanelTitleLabel As Controls.Labels.Label _
            Implements IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As Controls.Labels.Label _
            Implements IFields.HeaderPanelSubTitleLabel
        Public Property HeaderPanelUserInfoLabel As Controls.Labels.Label _
            Implements IFields.HeaderPanelUserInfoLabel

        Public Property AppScreenID As Integer? = 4711
        Public Property Tabs As TabStrip

        Public Property GridTab As Tab
        Public Property GridSaveButton As Controls.Buttons.Button
        Public Property GridCancelButton As Controls.Buttons.Button

        Public Property Grid As Controls.Grids.Grid

        ''' <summary>
        ''' The grid gets this type through GetType, not an instance, so every column must be
        ''' assigned before the Grid constructor runs. The columns are Shared properties, so each
        ''' new Fields instance overwrites the columns set up by an earlier one.
        ''' </summary>
        Friend Structure Grid_Columns

#Region "Control Columns"

            Public Shared Property COLUMN_ISVALID As GridColumn

            Public Shared Property COLUMN_HASCHANGED As GridColumn

            Public Shared Property COLUMN_ISDELETED As GridColumn

            Public Shared Property COLUMN_ERRORFLAG As GridColumn

            Public Shared Property COLUMN_ERRORBUTTON As GridColumn

            Public Shared Property COLUMN_ERRORTEXT As GridColumn

#End Region

#Region "Data Fields"

            ''' <summary>
            ''' Named from the Silos.ServiceLine.Fields constants, so they stay tied to the data
            ''' layer's field names.
            ''' </summary>
            Public Shared Property ServiceLineID As GridColumn

            Public Shared Property ServiceLineName As GridColumn

            Public Shared Property InHouseKPIDays As GridColumn

#End Region

        End Structure
#End Region

        ''' <summary>
        ''' Order matters here: the columns must exist before the Grid is created, and GridTab must
        ''' exist before the TabStrip that lists it.
        ''' </summary>
        Public Sub New(configuration As Configuration)
            _Cfg = configuration

#Region "Fields Properties"

            HeaderPanelTitleLabel = New Controls.Labels.Label With {
              .Font = StyleHelper.GetFont(14, False),
              .ForeColor = Color.White,
              .Caption = "In House KPI"}

            HeaderPanelSubTitleLabel = New Controls.Labels.Label With {
              .Font = StyleHelper.GetFont(12, False),
              .ForeColor = Color.Yellow}

            ' The caption is built once, at construction, as "DisplayName - UserRole" from
            ' WFSV.CurrentUser. It is not refreshed if the user changes later.
            HeaderPanelUserInfoLabel = New Controls.Labels.Label With {
              .Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
              .AutoSize = False,
              .Font = StyleHelper.GetFont(8.25, False),
              .ForeColor = Color.White,
              .TextAlignment = ContentAlignment.TopRight}


#Region "Tabs"

            GridTab = New Tab With {.Name = "Grid", .Caption = "In House KPI"}
            ' Only members of this security group get the tab. The same group name is repeated on
            ' the Save button, the columns and the grid.
            GridTab.ControlPermissions.SecurityGroup = "Project Data Admin"

            ' Unlike the Save button, Cancel has no security group, so it is not tied to "Project
            ' Data Admin".
            GridCancelButton = New Controls.Buttons.Button With {.Name = "CancelButton", .Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}
            GridSaveButton = New Controls.Buttons.Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
            GridSaveButton.ControlPermissions.SecurityGroup = "Project Data Admin"

#End Region

#Region "Grid"

            ' All six bookkeeping columns use PermissionType.Hidden, so the user never sees them
            ' even though the grid works with them.
            Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.GridColumn, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.GridColumn, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.GridColumn, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.GridColumn, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The only bookkeeping column given a value of 21 in its fourth argument and pinned to
            ' the left, which sets it apart from the other five.
            Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.GridColumn, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.GridColumn, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Hidden, yet it carries the same field the Grid constructor below takes as its key.
            Grid_Columns.ServiceLineID = New GridColumn(Silos.ServiceLine.Fields.SERVICELINEID, ColumnType.SystemTextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ServiceLineName = New GridColumn(Silos.ServiceLine.Fields.SERVICELINENAME, ColumnType.GridColumn, "Line of Service", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Project Data Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' This is the only column with PermissionType.ReadWrite, so it is the only one the
            ' user can edit. vbCrLf splits its header over two lines. It is right-aligned and uses
            ' the "n0" numeric format, which shows whole numbers with group separators and no
            ' decimals. It also passes 0 and 2000000000 in the argument positions after the
            ' security group's neighbours.
            Grid_Columns.InHouseKPIDays = New GridColumn(Silos.ServiceLine.Fields.INHOUSEKPIDAYS, ColumnType.SystemTextBox, "In House" & vbCrLf & "KPI Days", 60, PinnedColumnPosition.None, PermissionType.ReadWrite, False, False, False, True, Nothing, 0, 2000000000, "Project Data Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)

            ' SERVICELINEID is passed again here, next to GetType(Grid_Columns), which is why that
            ' column must be assigned first.
            Grid = New Controls.Grids.Grid("Grid", GetType(Grid_Columns),
                                        Silos.ServiceLine.Fields.SERVICELINEID, PermissionType.ReadWrite, False, False, False, False, False, False, "Project Data Admin", False, Nothing, Nothing, Nothing, False, False)

#End Region

            ' "Grid" matches GridTab.Name, and GridTab is the only tab in the strip.
            Tabs = New TabStrip(New List(Of Tab)({GridTab}), "Grid")
            Tabs.UseCustomKeyHandlers(_Cfg)
#End Region
        End Sub

    End Class

    Module Grid_DATA

        ''' <summary>
        ''' A module property, so one value is shared by every caller in the application. IsValid
        ''' may reset it to Nothing.
        ''' </summary>
        Public Property CacheItem As CacheItem

        ''' <summary>
        ''' The result is False when the item is missing, no longer in the service line cache, or
        ''' expired. An ExpiryDateTime exactly equal to Date.Now already counts as expired, because
        ''' the test is &lt;=.
        ''' </summary>
        Public Function IsValid() As Boolean
            If CacheItem Is Nothing Then
                Return False
            ElseIf (Not RENNONOR.DataLayer.ServiceLine.CacheExists(CacheItem.CacheItemID)) Or (CacheItem.ExpiryDateTime <= Date.Now) Then
                CacheItem = Nothing
                Return False
            End If

            Return True
        End Function

    End Module
End Namespace
