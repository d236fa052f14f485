' Builds the controls for the state-filings editor: header labels, the Close, Save and Add State
' Filing buttons, a yes/no combo box with its label, and a grid of state filings. The constructor
' sets each control's caption, font, height and name, and ties the editable ones to the "TDO
' Submissions" security group. The grid columns are kept as shared properties on Grid_Columns, and
' the Grid is given that structure's type. Because of this, the columns must be assigned before
' the Grid is constructed. Nullable context properties such as ClientID and TaxReturnID are held
' alongside the controls for the screen to fill in.
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports TELRAREL.Common

Namespace TaxReturn_StateFiling.Editor
Public Class Fields
    Implements IFields

#Region "Constructors"

    ''' <summary>
    ''' Creates the controls in a fixed order, with the column definitions before the grid that
    ''' reads them. The passed configuration is kept in _cfg.
    ''' </summary>
    Public Sub New(configuration As Configuration)

        _cfg = configuration

        HeaderPanelTitleLabel = New Label() With {
            .Font = StyleHelper.GetFont(14, False, False),
            .ForeColor = Color.White,
            .Caption = "State Filings"
        }

        HeaderPanelSubTitleLabel = New Label() With {
            .Font = StyleHelper.GetFont(12, False, False),
            .ForeColor = Color.Yellow
        }

        MainCancelButton = New Button() With {
            .Name = "CancelButton",
            .Caption = "&Close",
            .Height = 29,
            .DefaultTabStop = False
        }

        MainSaveButton = New Button() With {
            .IsDataAction = True,
            .Caption = "&Save",
            .Height = 29,
            .DefaultTabStop = False
        }
        ' Save is flagged as a data action and placed under the same security group as the other
        ' editable controls, so the permission layer treats them alike.
        MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"

        Main_AddTaxStateFilingButton = New Button() With {
            .Caption = "&Add State Filing",
            .Name = "AddTaxStateFiling",
            .Height = 23,
            .IsDataAction = True
        }
        Main_AddTaxStateFilingButton.ControlPermissions.SecurityGroup = "TDO Submissions"

        StateFilingYNAnswerIDComboBox = New ComboBox() With {
            .Name = "StateFilingYNAnswerIDComboBox",
            .Height = 23
        }
        StateFilingYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        ' The combo box's design-time permission is ReadOnly, while its security group still comes
        ' from "TDO Submissions".
        StateFilingYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

        StateFilingYNAnswerIDComboBox_Label = New Label() With {
            .Caption = "State Filing?:"
        }
        StateFilingYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"


#Region "Grid Setup"

        ' Bookkeeping columns for validity, change, deletion and error state are hidden with
        ' PermissionType.Hide. Unlike the data columns, they are named by string literals.
        Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.String, Nothing, Nothing, , PermissionType.Hide)
        Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.String, Nothing, Nothing, , PermissionType.Hide)
        Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.String, Nothing, Nothing, , PermissionType.Hide)
        Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.String, Nothing, Nothing, , PermissionType.Hide)
        ' The error button column is the only hidden one given a width (21) and pinned to the left
        ' edge.
        Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.String, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.Hide)
        Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.String, Nothing, Nothing, , PermissionType.Hide)
        ' Both ID columns take their names from the list's field constants, so they bind to the
        ' data-layer fields. ColumnType.HiddenID keeps them out of view.
        Grid_Columns.TaxReturnID = New GridColumn(DAL.Silos.TaxStateFiling_List.Fields.TAXRETURNID, ColumnType.HiddenID, Nothing, Nothing, , PermissionType.Hide)
        Grid_Columns.TaxStateFilingID = New GridColumn(DAL.Silos.TaxStateFiling_List.Fields.TAXSTATEFILINGID, ColumnType.HiddenID, Nothing, Nothing, , PermissionType.Hide)

        ' The header "US State" & vbCrLf & "Code" puts a line break in the caption, so it shows on
        ' two lines.
        Grid_Columns.USStateCode = New GridColumn(DAL.Silos.TaxStateFiling_List.Fields.USSTATECODE, ColumnType.String, "US State" & vbCrLf & "Code", Nothing, , , , , , , 2, , , "TDO Submissions")
        Grid_Columns.TSJTypeName = New GridColumn(DAL.Silos.TaxStateFiling_List.Fields.TSJTYPENAME, ColumnType.String, "Filing requirment for", Nothing, , , , , , , 25, , , "TDO Submissions")

        ' The edit button column has the header ">>" and width 29, and is pinned to the right. Its
        ' ReadOnly permission is paired with the security group.
        Grid_Columns.EditTaxStateFilingButton = New GridColumn("GRID_EDITTAXSTATEFILINGBUTTON", ColumnType.Button, ">>", 29, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.ReadOnly, True, , , , , , , "TDO Submissions")


        ' Runs last because the grid is built from GetType(Grid_Columns) and reads the columns
        ' assigned above. TAXSTATEFILINGID is passed as the key field, matching the hidden
        ' TaxStateFilingID column.
        Grid = New Grid("Grid",
                        GetType(Grid_Columns),
                        DAL.Silos.TaxStateFiling_List.Fields.TAXSTATEFILINGID,
                        PermissionType.ReadOnly,
                        Nothing,
                        Nothing,
                        , , , ,
                        "TDO Submissions",
                        , , , ,
                        , True
        )

#End Region

    End Sub

#End Region

#Region "Variables/Properties"

    Private ReadOnly _cfg As Configuration
    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel


    ''' <summary>
    ''' The only context property here that starts with a value other than Nothing.
    ''' </summary>
    Public Property AppScreenID As Integer? = 4828
    Public Property MainSaveButton As Button
    Public Property MainCancelButton As Button
    Public Property Main_AddTaxStateFilingButton As Button
    ''' <summary>
    ''' These nullable properties start as Nothing and are not set anywhere in this class.
    ''' </summary>
    Public Property ClientID As Integer? = Nothing
    Public Property IsNotValidNationality As Boolean? = Nothing
    Public Property TaxReturnID As Integer? = Nothing
    Public Property TaxReturnStatusID_IsFinal As Boolean? = Nothing
    Public Property VersionNo As Integer? = Nothing

    Public Property StateFilingYNAnswerIDComboBox_Label As Label
    Public Property StateFilingYNAnswerIDComboBox As ComboBox

    Public Property Grid As Grid

#End Region

#Region "Grid Columns"

    ''' <summary>
    ''' The properties are Shared, so one set of columns serves every Fields instance, and each new
    ''' Fields replaces the previous definitions.
    ''' </summary>
    Friend Structure Grid_Columns
        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn
        Public Shared Property TaxReturnID As GridColumn
        Public Shared Property TaxStateFilingID As GridColumn
        Public Shared Property USStateCode As GridColumn
        Public Shared Property TSJTypeName As GridColumn
        Public Shared Property EditTaxStateFilingButton As GridColumn
    End Structure

#End Region

End Class
End Namespace
