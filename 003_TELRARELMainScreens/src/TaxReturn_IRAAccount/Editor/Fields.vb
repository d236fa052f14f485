' Defines the controls and grid layout for an IRA contributions editor screen. The constructor
' builds the header labels, the Close, Save and Add buttons, and the yes/no combo box, and ties
' the data-changing ones to the "TDO Submissions" security group. Nullable properties hold the
' client and tax return context the screen works on. Grid_Columns declares every grid column as a
' shared GridColumn, and its type is handed to the Grid constructor together with the contribution
' ID field as the row key.
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports TELRAREL.Common.DAL.Silos
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition

Namespace TaxReturn_IRAAccount.Editor
Partial Public Class Fields
    Implements IFields

#Region " Constructors - Initialisations "

    ''' <summary>
    ''' Set once in the constructor and read-only afterwards, so each Fields instance keeps the
    ''' configuration it was created with.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Only the title and subtitle header labels are created here, so HeaderPanelUserInfoLabel
    ''' stays Nothing until something else assigns it.
    ''' </summary>
    Sub New(configuration As Configuration)
        _cfg = configuration
        Me.HeaderPanelTitleLabel = New Label With {
            .Font = StyleHelper.GetFont(14, False, False),
            .ForeColor = Color.White,
            .Caption = "IRA Contributions"
        }
        Me.HeaderPanelSubTitleLabel = New Label With {
            .Font = StyleHelper.GetFont(12, False, False),
            .ForeColor = Color.Yellow
        }

        ' Unlike Save and Add, the Close button gets no security group and no IsDataAction flag.
        Me.MainCancelButton = New Button With {
            .Name = "CancelButton",
            .Caption = "&Close",
            .Height = 29,
            .DefaultTabStop = False
        }

        Me.MainSaveButton = New Button With {
            .IsDataAction = True,
            .Caption = "&Save",
            .Height = 29,
            .DefaultTabStop = False
        }
        ' Save and Add are both marked as data actions and both fall under "TDO Submissions", so
        ' the same group governs every button that changes data.
        Me.MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"

        Me.Main_AddTaxIRAContributionButton = New Button With {
            .Caption = "&Add IRA Contribution",
            .Name = "AddTaxIRAContribution",
            .Height = 23,
            .IsDataAction = True
        }
        Me.Main_AddTaxIRAContributionButton.ControlPermissions.SecurityGroup = "TDO Submissions"

        Me.IRAAccountYNAnswerIDComboBox = New ComboBox() With {.Name = "IRAAccountYNAnswerIDComboBox", .Height = 23}
        Me.IRAAccountYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        ' The combo alone gets an explicit design permission of SeeEnable, while its label only
        ' gets the group.
        Me.IRAAccountYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.SeeEnable
        Me.IRAAccountYNAnswerIDComboBox_Label = New Label With {
            .Caption = "IRA Contributions?:"
        }
        Me.IRAAccountYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"


    End Sub
#End Region

#Region " Headers "
    Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel

    Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel

    Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel
#End Region

#Region " Screen "
    Property AppScreenID As Integer? = 4865
#End Region

#Region " Main "

    Property MainSaveButton As Button
    Property MainCancelButton As Button

    Property Main_AddTaxIRAContributionButton As Button
#End Region

#Region " Properties "


    ''' <summary>
    ''' Each context value starts as Nothing, which is distinct from 0 or False, so a value that was
    ''' never loaded can be told apart from a real one.
    ''' </summary>
    Property ClientID As Integer? = Nothing
    Property HasTaxIRAContribution As Boolean? = Nothing
    Property IRADataYNAnswerID As Integer? = Nothing

    Public Property IsNotValidNationality As Boolean? = Nothing

    Property TaxReturnID As Integer? = Nothing
    Property TaxReturnStatusID_IsFinal As Boolean? = Nothing
#End Region


    Property IRAAccountYNAnswerIDComboBox_Label As Label
    Property IRAAccountYNAnswerIDComboBox As ComboBox


    ''' <summary>
    ''' Shared property initializers run once for the structure type, so every Fields instance
    ''' shares the same GridColumn objects.
    ''' </summary>
    Friend Structure Grid_Columns
        ''' <summary>
        ''' These six bookkeeping columns have no header text and Write permission, and only the
        ''' error button has a fixed width (21) and a left pin.
        ''' </summary>
        Public Shared Property COLUMN_ISVALID As GridColumn = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Write)
        Public Shared Property COLUMN_HASCHANGED As GridColumn = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Write)
        Public Shared Property COLUMN_ISDELETED As GridColumn = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Write)
        Public Shared Property COLUMN_ERRORFLAG As GridColumn = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Write)
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Write)
        Public Shared Property COLUMN_ERRORTEXT As GridColumn = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Write)


        ''' <summary>
        ''' These ID columns take their names from the TaxIRAContribution_List field constants, so
        ''' they line up with the list's fields.
        ''' </summary>
        Public Shared Property TaxIRAContributionID As GridColumn = New GridColumn(TaxIRAContribution_List.Fields.TAXIRACONTRIBUTIONID, ColumnType.ID, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Write)
        Public Shared Property TaxReturnID As GridColumn = New GridColumn(TaxIRAContribution_List.Fields.TAXRETURNID, ColumnType.ID, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Write)
        Public Shared Property TrafficLightID As GridColumn = New GridColumn(TaxIRAContribution_List.Fields.TRAFFICLIGHTID, ColumnType.ID, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Write)

        Public Shared Property IRATypeName As GridColumn = New GridColumn(TaxIRAContribution_List.Fields.IRATYPENAME, ColumnType.Text, "IRA Type", Nothing, PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, 25, , , "TDO Submissions")
        ''' <summary>
        ''' vbCrLf splits the header over two lines, and the cell is right-aligned at width 90.
        ''' Under the standard "n2" format, 1234.5 shows as "1,234.50" in an en-US culture.
        ''' </summary>
        Public Shared Property ContributionAmt As GridColumn = New GridColumn(TaxIRAContribution_List.Fields.CONTRIBUTIONAMT, ColumnType.ID, "Contribution" & vbCrLf & "Amount (USD)", 90, PinnedColumnPosition.None, PermissionType.Read, False, False, False, False,,,,
                                                                             "TDO Submissions", , , , , ContentAlignment.MiddleRight, , , , "#####,###,###,###,##0.00", "n2")
        Public Shared Property TSJTypeName As GridColumn = New GridColumn(TaxIRAContribution_List.Fields.TSJTYPENAME, ColumnType.Text, "Contributor", Nothing, PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, 25, , , "TDO Submissions")


        ''' <summary>
        ''' A 5-wide separator pinned right sits in front of the Status and edit-button columns,
        ''' which are also pinned right.
        ''' </summary>
        Public Shared Property PreSeparator122698 As GridColumn = New GridColumn("PreSeparator122698", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.Right, PermissionType.Read)
        Public Shared Property QuestionStatusName As GridColumn = New GridColumn(TaxIRAContribution_List.Fields.QUESTIONSTATUSNAME, ColumnType.Text, "Status", Nothing, PinnedColumnPosition.Right, PermissionType.Read, False, False, False, False, 20, , , "TDO Submissions")

        ''' <summary>
        ''' The "&gt;&gt;" button column is 29 wide and uses SeeEnable, not Read, so its enabled
        ''' state is governed by the "TDO Submissions" group.
        ''' </summary>
        Public Shared Property EditTaxIRAContributionButton As GridColumn = New GridColumn("GRID_EDITTAXIRACONTRIBUTIONBUTTON", ColumnType.Button, ">>", 29, PinnedColumnPosition.Right, PermissionType.SeeEnable, True, , , , , , , "TDO Submissions")

    End Structure

    ''' <summary>
    ''' The row key is TAXIRACONTRIBUTIONID, the same field the TaxIRAContributionID column is built
    ''' on.
    ''' </summary>
    Public Property Grid As New Grid("Grid", GetType(Grid_Columns), TaxIRAContribution_List.Fields.TAXIRACONTRIBUTIONID, PermissionType.SeeEnable, , , True, , , , "TDO Submissions", , , , , False, True)
End Class
End Namespace
