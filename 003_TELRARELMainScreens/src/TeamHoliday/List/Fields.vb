' Builds every control the holiday list screen uses, all inside the constructor: header and
' filter-panel labels and buttons, two required filter combo boxes, an add button, grid column
' definitions and the grid, and a tab strip holding the grid tab. The order of construction
' matters. Every Grid_Columns property is assigned before the Grid is created from that
' structure's type. GridTab exists before the TabStrip is built around it, and the tab strip
' exists before its key handlers are attached. The editing controls are tied to the "User Data
' Admin" security group, while the filter labels and combo boxes use the design-mode permission
' type.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Helpers
Imports TELRAREL.Common

Namespace TeamHoliday.List
   Public Class Fields
      Implements Interfaces.IFields

#Region " Interface "

      ''' <summary>
      ''' Stored from the constructor argument and read in this class only when the tab strip's
      ''' custom key handlers are attached at the end of construction.
      ''' </summary>
      Private ReadOnly _cfg As Configuration

#Region " Filter Fields "

      ''' <summary>
      ''' Only the three header labels are declared as implementing IFields; the filter-panel
      ''' buttons and labels below are plain public properties.
      ''' </summary>
      Public Overloads Property HeaderPanelTitleLabel As Label Implements Interfaces.IFields.HeaderPanelTitleLabel

      Public Overloads Property HeaderPanelSubTitleLabel As Label Implements Interfaces.IFields.HeaderPanelSubTitleLabel

      Public Overloads Property HeaderPanelUserInfoLabel As Label Implements Interfaces.IFields.HeaderPanelUserInfoLabel

      Public Overloads Property FilterPanelClearButton As Button

      Public Overloads Property FilterPanelFilterButton As Button

      Public Overloads Property FilterPanelExpandedFilterLabel As Label

      Public Overloads Property FilterPanelCollapsedFilterLabel As Label

      Public Overloads Property FilterPanelCollapseButton As Button

      Public Overloads Property FilterPanelExpandButton As Button

      Public Overloads Property Filter_ValidationLabel As Label

      ''' <summary>
      ''' Should be set to the AppScreen ID.
      ''' </summary>
      Public Overloads Property AppScreenID As Integer?

#End Region

#Region " TabStrip "

      ''' <summary>
      ''' Backing field for Tabs; the property passes values straight through with no checks, so
      ''' Nothing is stored as given.
      ''' </summary>
      Private _Tabs As TabStrip

      Public Overloads Property Tabs As TabStrip
         Get
            Return _Tabs
         End Get
         Set(value As TabStrip)
            _Tabs = value
         End Set
      End Property

#Region " Tabs Implementation "

      ''' <summary>
      ''' The default Tab on First Load.
      ''' </summary>
      Public Property GridTab As Tab

#End Region

#End Region

#End Region

#Region " Grid Tab "

#Region " Module-Specific Property Fields "


      ''' <summary>
      ''' Created in the constructor as a data action restricted to the "User Data Admin" security
      ''' group.
      ''' </summary>
      Public Property AddTeamHolidayButton As Button

      ''' <summary>
      ''' Both filter combo boxes are built with IsRequired and IsFilter set, and their labels carry
      ''' a trailing "*" in the caption.
      ''' </summary>
      Public Property HolidayYearFilterComboBox As ComboBox

      Public Property HolidayYearFilterComboBox_Label As Label

      Public Property LocationIDFilterComboBox As ComboBox

      Public Property LocationIDFilterComboBox_Label As Label

#End Region

#Region " Grids "

      ''' <summary>
      ''' The columns are Shared properties, so they belong to the type rather than to a Fields
      ''' instance; constructing a second Fields replaces the columns any earlier instance assigned.
      ''' </summary>
      Friend Structure Grid_Columns
         Public Shared Property COLUMN_ISVALID As GridColumn
         Public Shared Property COLUMN_HASCHANGED As GridColumn
         Public Shared Property COLUMN_ISDELETED As GridColumn
         Public Shared Property COLUMN_ERRORFLAG As GridColumn
         Public Shared Property COLUMN_ERRORBUTTON As GridColumn
         Public Shared Property COLUMN_ERRORTEXT As GridColumn
         Public Shared Property HolidayYear As GridColumn
         Public Shared Property LocationID As GridColumn
         Public Shared Property TeamHolidayID As GridColumn
         Public Shared Property TrafficLightID As GridColumn
         Public Shared Property HolidayName As GridColumn
         Public Shared Property HolidayDate As GridColumn
         Public Shared Property IsBlackout As GridColumn

         ''' <summary>
         ''' A button column rather than a data field, so its name is a literal string instead of a
         ''' DAL field constant.
         ''' </summary>
         Public Shared Property EditTeamHolidayButton As GridColumn

      End Structure

      ''' <summary>
      ''' Assigned last in the Grid region of the constructor, after every Grid_Columns property has
      ''' been filled.
      ''' </summary>
      Public Overloads Property Grid As Grid

#End Region

#End Region

#Region " Constructor "


      Public Sub New(configuration As Configuration)

         ' Set before anything else in the constructor as a fixed screen identifier.
         Me.AppScreenID = 4700

         _cfg = configuration

#Region " Filter Panels "

         Me.HeaderPanelTitleLabel = New Label With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14), .ForeColor = Color.White, .Caption = "Public Holidays"}
         Me.HeaderPanelSubTitleLabel = New Label With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12), .ForeColor = Color.Yellow}
         ' The caption is concatenated once at construction as display name, " - ", then role, so
         ' a later change of current user does not update it.
         Me.HeaderPanelUserInfoLabel = New Label With {.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(8.25), .ForeColor = Color.White, .TextAlignment = Drawing.ContentAlignment.TopRight}

         Me.FilterPanelExpandedFilterLabel = New Label With {.Caption = "Filters", .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14), .ForeColor = Color.White}
         ' Same caption and font as the expanded label, but drawn vertically; the pair is switched
         ' by the collapse and expand buttons declared above.
         Me.FilterPanelCollapsedFilterLabel = New Label With {.Caption = "Filters", .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14), .ForeColor = Color.White, .TextOrientation = Windows.Forms.Orientation.Vertical}

         Me.FilterPanelCollapseButton = New Button With {.Caption = "<<", .Height = 29}
         Me.FilterPanelExpandButton = New Button With {.Caption = ">>", .Height = 29}

         Me.FilterPanelFilterButton = New Button With {.Caption = "&Filter", .Height = 29}
         Me.FilterPanelClearButton = New Button With {.Caption = "C&lear", .Height = 29}
         ' Starts with an empty caption, so it shows no text until other code sets one.
         Me.Filter_ValidationLabel = New Label With {.Caption = "", .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(8, True), .ForeColor = Color.FromArgb(255, 247, 91)}

         ' The filter labels share the design-mode permission type with the filter combo boxes and
         ' their labels.
         Me.FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.DesignMode
         Me.FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.DesignMode
         Me.Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.DesignMode

#End Region

#Region " Tabs "

#Region " Tab "

         ' The name "Grid" matches the second argument passed when the TabStrip is built, and the
         ' tab is restricted to "User Data Admin".
         Me.GridTab = New Tab With {.Name = "Grid", .Caption = "Public Holidays"}
         Me.GridTab.ControlPermissions.SecurityGroup = "User Data Admin"
#End Region

#End Region

#Region " Grid Tab "

#Region " Module-Specific Property Fields "

         Me.AddTeamHolidayButton = New Button With {.Caption = "&Add Holiday", .Name = "AddTeamHoliday", .Height = 29}
         Me.AddTeamHolidayButton.IsDataAction = True
         Me.AddTeamHolidayButton.ControlPermissions.SecurityGroup = "User Data Admin"
         Me.HolidayYearFilterComboBox = New ComboBox With {.Name = "HolidayYearFilterComboBox", .IsRequired = True, .IsFilter = True, .Height = 23}
         Me.HolidayYearFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.DesignMode
         Me.HolidayYearFilterComboBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Year: *"}
         Me.HolidayYearFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.DesignMode
         Me.LocationIDFilterComboBox = New ComboBox With {.Name = "LocationIDFilterComboBox", .IsRequired = True, .IsFilter = True, .Height = 23}
         Me.LocationIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.DesignMode
         Me.LocationIDFilterComboBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Work Location: *"}
         Me.LocationIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.DesignMode

#End Region

#Region " Grid "

#Region " Columns "
         ' Six bookkeeping text columns with no caption. Only COLUMN_ERRORBUTTON differs, with
         ' width 21 and pinned to the left.
         Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None)
         Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None)
         Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None)
         Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None)
         Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left)
         Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None)

         ' Numeric columns with no caption, each named from a DAL TeamHoliday_List field constant
         ' so the names match the data source.
         Grid_Columns.HolidayYear = New GridColumn(DAL.Silos.TeamHoliday_List.Fields.HOLIDAYYEAR, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None)
         Grid_Columns.LocationID = New GridColumn(DAL.Silos.TeamHoliday_List.Fields.LOCATIONID, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None)
         Grid_Columns.TeamHolidayID = New GridColumn(DAL.Silos.TeamHoliday_List.Fields.TEAMHOLIDAYID, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None)
         Grid_Columns.TrafficLightID = New GridColumn(DAL.Silos.TeamHoliday_List.Fields.TRAFFICLIGHTID, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None)


         ' The first of three visible data columns, each given a caption, the EnabledForAll
         ' permission type and the "User Data Admin" group.
         Grid_Columns.HolidayName = New GridColumn(DAL.Silos.TeamHoliday_List.Fields.HOLIDAYNAME, ColumnType.Text, "Public Holiday Name", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.EnabledForAll, False, False, False, False, 50, Nothing, Nothing, "User Data Admin")
         ' Typed as Text but given the custom .NET pattern "ddd dd MMM yyyy" twice, meaning
         ' abbreviated weekday, two-digit day, abbreviated month name and four-digit year, centred
         ' in a 120-wide column.
         Grid_Columns.HolidayDate = New GridColumn(DAL.Silos.TeamHoliday_List.Fields.HOLIDAYDATE, ColumnType.Text, "Holiday Date", 120, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.EnabledForAll, False, False, False, False, Nothing, Nothing, Nothing, "User Data Admin", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "ddd dd MMM yyyy", "ddd dd MMM yyyy")
         ' A centred checkbox column 60 wide, built with the same argument layout as HolidayDate
         ' up to the alignment.
         Grid_Columns.IsBlackout = New GridColumn(DAL.Silos.TeamHoliday_List.Fields.ISBLACKOUT, ColumnType.Checkbox, "Blackout?", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.EnabledForAll, False, False, False, False, Nothing, Nothing, Nothing, "User Data Admin", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleCenter)


         ' Pinned right at width 29 with the design-mode permission type, matching the height of
         ' the other buttons on the screen.
         Grid_Columns.EditTeamHolidayButton = New GridColumn("GRID_EDITTEAMHOLIDAYBUTTON", ColumnType.Button, ">>", 29, Telerik.WinControls.UI.PinnedColumnPosition.Right, Security.PermissionType.DesignMode, True, False, False, False, Nothing, Nothing, Nothing, "User Data Admin")

#End Region

         ' Receives the Grid_Columns type rather than column values, plus the TEAMHOLIDAYID field
         ' constant that the TeamHolidayID column also uses.
         Grid = New Grid("Grid", GetType(Grid_Columns), DAL.Silos.TeamHoliday_List.Fields.TEAMHOLIDAYID,
                          Security.PermissionType.DesignMode,
                          False, False, True, False, False, False,
                          "User Data Admin", False, Nothing, Nothing, Nothing, False, False)
#End Region

#End Region

         ' The list holds only GridTab, and "Grid" matches that tab's Name.
         Me.Tabs = New TabStrip(New List(Of Tab) From {Me.GridTab}, "Grid")

         ' Must follow the Tabs assignment: before it, _Tabs is Nothing and this call would throw
         ' a NullReferenceException.
         Me.Tabs.UseCustomKeyHandlers(_cfg)


      End Sub

#End Region

   End Class

End Namespace
