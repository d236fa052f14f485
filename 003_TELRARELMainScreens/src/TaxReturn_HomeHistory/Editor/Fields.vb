' Builds every control the tax home history editor screen is made of, all inside the constructor:
' two header labels, a close button, an add button and a grid whose columns are held as Shared
' properties of the nested Grid_Columns structure. The column definitions are assigned first and
' the Grid is created last from GetType(Grid_Columns), so the Grid gets only the type and can
' reach the columns only through those Shared properties. Because the columns are Shared,
' constructing a second Fields replaces the definitions seen through every instance. The remaining
' public properties hold screen state, such as the tax return being shown and nullable flags that
' stay Nothing until something sets them.
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Grids

Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.DAL.Framework

Namespace TaxReturn_HomeHistory.Editor
    ''' <summary>
    ''' IFields requires only the three header label properties, which are the only members marked
    ''' Implements; every other member belongs to this screen alone.
    ''' </summary>
    Public Class Fields : Implements RalnoRo.WinForms.Interfaces.IFields

        ''' <summary>
        ''' Set once from the constructor argument; ReadOnly means it can't be replaced after
        ''' construction.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Sub New(configuration As Configuration)
            _cfg = configuration

            ' The title is the only label given a fixed caption, with a 14-point font in white to
            ' stand out on the header panel.
            HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {
                .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False),
                .ForeColor = System.Drawing.Color.White,
                .Caption = "Tax Home History"
            }

            ' No caption is set here, so the subtitle stays blank until other code fills it in; it
            ' uses a smaller 12-point font in yellow to set it apart from the title.
            HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {
                .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12, False, False),
                .ForeColor = System.Drawing.Color.Yellow
            }

            ' The ampersand in "&Close" follows the WinForms mnemonic convention, marking C as the
            ' access key.
            MainCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {.Name = "CancelButton", .Caption = "&Close"}
            MainCancelButton.Height = 29
            MainCancelButton.DefaultTabStop = False

            ' Marked as a data action and bound to the same security group string that the display
            ' columns and the Grid receive, so all of them are configured against one group name.
            Main_AddTaxHomeHistoryButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {.Caption = "&Add Tax Home", .Name = "AddTaxHomeHistory"}
            Main_AddTaxHomeHistoryButton.Height = 23
            Main_AddTaxHomeHistoryButton.IsDataAction = True
            Main_AddTaxHomeHistoryButton.ControlPermissions.SecurityGroup = "TDO Submissions"


            ' A String constant that is Nothing, passed wherever a string argument is left unset
            ' so the long positional argument lists stay aligned; non-string slots get Nothing
            ' directly.
            Const NA As String = Nothing
            ' COLUMN_ISVALID, COLUMN_HASCHANGED and COLUMN_ISDELETED, like the three error columns
            ' below, are unbound text columns with no caption and Configured permission, built
            ' with otherwise identical arguments.
            Grid_Columns.COLUMN_ISVALID = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ISVALID",
                                                                                                      ColumnType.UnBoundText, NA, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None,
                                                                                                      RalnoRo.WinForms.Security.PermissionType.Configured, False, False, False, False,
                                                                                                      Nothing, Nothing, Nothing, NA, ColumnSummaryType.None, NA, False, Nothing,
                                                                                                      ContentAlignment.MiddleLeft, NA, NA, Nothing, NA, NA, Nothing)
            Grid_Columns.COLUMN_HASCHANGED = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_HASCHANGED",
                                                                                                      ColumnType.UnBoundText, NA, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None,
                                                                                                      RalnoRo.WinForms.Security.PermissionType.Configured, False, False, False, False,
                                                                                                      Nothing, Nothing, Nothing, NA, ColumnSummaryType.None, NA, False, Nothing,
                                                                                                      ContentAlignment.MiddleLeft, NA, NA, Nothing, NA, NA, Nothing)
            Grid_Columns.COLUMN_ISDELETED = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ISDELETED",
                                                                                                      ColumnType.UnBoundText, NA, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None,
                                                                                                      RalnoRo.WinForms.Security.PermissionType.Configured, False, False, False, False,
                                                                                                      Nothing, Nothing, Nothing, NA, ColumnSummaryType.None, NA, False, Nothing,
                                                                                                      ContentAlignment.MiddleLeft, NA, NA, Nothing, NA, NA, Nothing)

            ' The error columns follow the same pattern; only COLUMN_ERRORBUTTON departs from it,
            ' further down.
            Grid_Columns.COLUMN_ERRORFLAG = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORFLAG",
                                                                                                      ColumnType.UnBoundText, NA, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None,
                                                                                                      RalnoRo.WinForms.Security.PermissionType.Configured, False, False, False, False,
                                                                                                      Nothing, Nothing, Nothing, NA, ColumnSummaryType.None, NA, False, Nothing,
                                                                                                      ContentAlignment.MiddleLeft, NA, NA, Nothing, NA, NA, Nothing)
            ' The one bookkeeping column pinned to the left, and the only one passing 21 where its
            ' siblings pass Nothing.
            Grid_Columns.COLUMN_ERRORBUTTON = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORBUTTON",
                                                                                                      ColumnType.UnBoundText, NA, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left,
                                                                                                      RalnoRo.WinForms.Security.PermissionType.Configured, False, False, False, False,
                                                                                                      Nothing, Nothing, Nothing, NA, ColumnSummaryType.None, NA, False, Nothing,
                                                                                                      ContentAlignment.MiddleLeft, NA, NA, Nothing, NA, NA, Nothing)
            Grid_Columns.COLUMN_ERRORTEXT = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORTEXT",
                                                                                                      ColumnType.UnBoundText, NA, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None,
                                                                                                      RalnoRo.WinForms.Security.PermissionType.Configured, False, False, False, False,
                                                                                                      Nothing, Nothing, Nothing, NA, ColumnSummaryType.None, NA, False, Nothing,
                                                                                                      ContentAlignment.MiddleLeft, NA, NA, Nothing, NA, NA, Nothing)


            ' The two ID columns use ColumnType.UnBound rather than UnBoundText and take their
            ' names from the TaxHomeHistory_List.Fields constants instead of literals, so the
            ' names come from the same source the data list uses.
            Grid_Columns.TaxHomeHistoryID = New RalnoRo.WinForms.Controls.Grids.GridColumn(TaxHomeHistory_List.Fields.TAXHOMEHISTORYID,
                                                                                                      RalnoRo.WinForms.Controls.Grids.ColumnType.UnBound, NA, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None,
                                                                                                      RalnoRo.WinForms.Security.PermissionType.Configured, False, False, False, False,
                                                                                                      Nothing, Nothing, Nothing, NA, ColumnSummaryType.None, NA, False, Nothing,
                                                                                                      ContentAlignment.MiddleLeft, NA, NA, Nothing, NA, NA, Nothing)
            Grid_Columns.TaxReturnID = New RalnoRo.WinForms.Controls.Grids.GridColumn(TaxHomeHistory_List.Fields.TAXRETURNID,
                                                                                                      RalnoRo.WinForms.Controls.Grids.ColumnType.UnBound, NA, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None,
                                                                                                      RalnoRo.WinForms.Security.PermissionType.Configured, False, False, False, False,
                                                                                                      Nothing, Nothing, Nothing, NA, ColumnSummaryType.None, NA, False, Nothing,
                                                                                                      ContentAlignment.MiddleLeft, NA, NA, Nothing, NA, NA, Nothing)
            ' Display columns have ReadOnly permission, a caption and the security group;
            ' TSJTypeName and CountryName pass 25 and 50 in a later slot where the date columns
            ' pass Nothing.
            Grid_Columns.TSJTypeName = New RalnoRo.WinForms.Controls.Grids.GridColumn(TaxHomeHistory_List.Fields.TSJTYPENAME,
                                                                                                      RalnoRo.WinForms.Controls.Grids.ColumnType.UnBoundText, "Taxpayer or Spouse", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None,
                                                                                                      RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False,
                                                                                                      25, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, NA, False, Nothing,
                                                                                                      ContentAlignment.MiddleLeft, NA, NA, Nothing, NA, NA, Nothing)
            Grid_Columns.CountryName = New RalnoRo.WinForms.Controls.Grids.GridColumn(TaxHomeHistory_List.Fields.COUNTRYNAME,
                                                                                                      ColumnType.UnBoundText, "Country", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None,
                                                                                                      RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False,
                                                                                                      50, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, NA, False, Nothing,
                                                                                                      ContentAlignment.MiddleLeft, NA, NA, Nothing, NA, NA, Nothing)
            ' Both date columns pass the .NET custom format "dd MMM yyyy" twice: a two-digit day,
            ' the abbreviated month name and a four-digit year. They also pass 90 in the fourth
            ' slot and are centred, while the other columns are left-aligned.
            Grid_Columns.StartDate = New RalnoRo.WinForms.Controls.Grids.GridColumn(TaxHomeHistory_List.Fields.STARTDATE,
                                                                                                      ColumnType.UnBoundText, "Start Date", 90, Telerik.WinControls.UI.PinnedColumnPosition.None,
                                                                                                      RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False,
                                                                                                      Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, NA, False, Nothing,
                                                                                                      ContentAlignment.MiddleCenter, NA, NA, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
            Grid_Columns.EndDate = New RalnoRo.WinForms.Controls.Grids.GridColumn(TaxHomeHistory_List.Fields.ENDDATE,
                                                                                                      ColumnType.UnBoundText, "End Date", 90, Telerik.WinControls.UI.PinnedColumnPosition.None,
                                                                                                      RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False,
                                                                                                      Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, NA, False, Nothing,
                                                                                                      ContentAlignment.MiddleCenter, NA, NA, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)

            ' The only button column, whose name is a literal rather than a field constant. It is
            ' pinned to the right, granted FullControl, and is the only column passing True in the
            ' first Boolean slot.
            Grid_Columns.EditTaxHomeHistoryButton = New RalnoRo.WinForms.Controls.Grids.GridColumn("GRID_EDITTAXHOMEHISTORYBUTTON",
                                                                                                      RalnoRo.WinForms.Controls.Grids.ColumnType.UnBoundButton, ">>", 29, Telerik.WinControls.UI.PinnedColumnPosition.Right,
                                                                                                      RalnoRo.WinForms.Security.PermissionType.FullControl, True, False, False, False,
                                                                                                      Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, NA, False, Nothing,
                                                                                                      ContentAlignment.MiddleLeft, NA, NA, Nothing, NA, NA, Nothing)

            ' Created after every Grid_Columns property is assigned, so the column definitions are
            ' already populated when the Grid receives the structure's type. It takes the
            ' TAXHOMEHISTORYID field name and FullControl permission.
            Grid = New RalnoRo.WinForms.Controls.Grids.Grid("Grid", GetType(Grid_Columns), TaxHomeHistory_List.Fields.TAXHOMEHISTORYID,
                                                                RalnoRo.WinForms.Security.PermissionType.FullControl,
                                                                False, False, False, False, False, False, "TDO Submissions", False, NA, NA, NA, False, True)
        End Sub

        ''' <summary>
        ''' A structure with only Shared properties carries no per-instance data; it serves as a
        ''' type the Grid can be handed, with the column definitions living in the Shared
        ''' properties.
        ''' </summary>
        Friend Structure Grid_Columns
            ''' <summary>
            ''' Shared means one copy for the whole application: every Fields instance reads, and
            ''' each constructor call rewrites, these same values.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn


            Public Shared Property TaxHomeHistoryID As GridColumn
            Public Shared Property TaxReturnID As GridColumn
            Public Shared Property TSJTypeName As GridColumn
            Public Shared Property CountryName As GridColumn
            Public Shared Property StartDate As GridColumn
            Public Shared Property EndDate As GridColumn
            Public Shared Property EditTaxHomeHistoryButton As GridColumn
        End Structure

        ''' <summary>
        ''' Assigned in the constructor, as is the subtitle label below.
        ''' </summary>
        Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
        ''' <summary>
        ''' The constructor never creates this label, so it is Nothing until other code assigns it.
        ''' </summary>
        Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel
        ''' <summary>
        ''' Nullable, yet initialised with a value, so it is Nothing only if a caller clears it.
        ''' </summary>
        Public Property AppScreenID As Integer? = 5843

        ''' <summary>
        ''' Created in the constructor with Height 29; the add button below gets Height 23.
        ''' </summary>
        Public Property MainCancelButton As Button

        Public Property Main_AddTaxHomeHistoryButton As Button
        ''' <summary>
        ''' Nullable Booleans give three states, so Nothing, meaning not yet determined, stays
        ''' distinct from an explicit False.
        ''' </summary>
        Public Property HasTaxHomeHistory As Boolean? = Nothing
        Public Property IsNotValidNationality As Boolean? = Nothing

        ''' <summary>
        ''' Nothing until a caller sets it; nothing in this class fills it in.
        ''' </summary>
        Public Property TaxReturnID As Integer? = Nothing
        Public Property TaxReturnStatusID_IsFinal As Boolean? = Nothing
        ''' <summary>
        ''' Assigned last in the constructor, after the Shared column definitions it depends on.
        ''' </summary>
        Public Property Grid As Grid

    End Class

End Namespace
