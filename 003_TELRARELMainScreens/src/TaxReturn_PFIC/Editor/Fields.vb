' Builds the controls and screen state for an editor that lists a tax return's passive foreign
' investment company entries, and exposes them through the IFields interface. The constructor
' creates the header labels, the Save and Close buttons, an add button, three Yes/No combo boxes
' with their labels, and a grid. The grid's column definitions are stored in shared properties of
' the nested Grid_Columns structure. Every column is assigned before the grid is built, because
' the grid is given the Grid_Columns type. Most data controls are tied to the same submissions
' security group, so one group setting decides who can act on this screen.
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports TELRAREL.Common.Classes
Imports TELRAREL.Common.DAL.Silos

Namespace TaxReturn_PFIC.Editor

Public Class Fields
    Implements RalnoRo.WinForms.Interfaces.IFields

    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Every control property is set here except HeaderPanelUserInfoLabel. Code that reads these
    ''' properties must run after construction.
    ''' </summary>
    Sub New(configuration As Configuration)
        _cfg = configuration

        ' The title caption is fixed. The subtitle is created with no caption, so its text has to
        ' be assigned after construction.
        HeaderPanelTitleLabel = New Label() With {.Font = StyleHelper.GetFont(14.0F, False, False), .ForeColor = Color.White, .Caption = "Passive Foreign Investment Companies"}
        HeaderPanelSubTitleLabel = New Label() With {.Font = StyleHelper.GetFont(12.0F, False, False), .ForeColor = Color.Yellow}

        ' Unlike the Save and add buttons, Close is given no security group and is not marked as a
        ' data action.
        MainCancelButton = New Button() With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}

        ' Save is marked as a data action and restricted to the submissions group. Users outside
        ' that group get it under whatever rules ControlPermissions applies.
        MainSaveButton = New Button() With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
        MainSaveButton.ControlPermissions.SecurityGroup = ApplicationManager.SecurityGroupUserTDOSubmissions

        Main_AddTaxPFICButton = New Button() With {.Caption = "&Add PFIC", .Name = "AddTaxPFIC", .Height = 23, .IsDataAction = True}
        Main_AddTaxPFICButton.ControlPermissions.SecurityGroup = ApplicationManager.SecurityGroupUserTDOSubmissions

        ' Each combo box takes the submissions group with a design permission of Open, and its
        ' label takes the same group. If a box's group is changed, its label's group should be
        ' changed with it.
        PFICCriteriaYNAnswerIDComboBox = New ComboBox() With {.Name = "PFICCriteriaYNAnswerIDComboBox", .Height = 23}
        PFICCriteriaYNAnswerIDComboBox.ControlPermissions.SecurityGroup = ApplicationManager.SecurityGroupUserTDOSubmissions
        PFICCriteriaYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Open
        PFICCriteriaYNAnswerIDComboBox_Label = New Label() With {.Caption = "PFIC Criteria Met?:"}
        PFICCriteriaYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = ApplicationManager.SecurityGroupUserTDOSubmissions

        PFICStatementYNAnswerIDComboBox = New ComboBox() With {.Name = "PFICStatementYNAnswerIDComboBox", .Height = 23}
        PFICStatementYNAnswerIDComboBox.ControlPermissions.SecurityGroup = ApplicationManager.SecurityGroupUserTDOSubmissions
        PFICStatementYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Open
        PFICStatementYNAnswerIDComboBox_Label = New Label() With {.Caption = "PFIC Statements Uploaded?:"}
        PFICStatementYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = ApplicationManager.SecurityGroupUserTDOSubmissions


        PFICYNAnswerIDComboBox = New ComboBox() With {.Name = "PFICYNAnswerIDComboBox", .Height = 23}
        PFICYNAnswerIDComboBox.ControlPermissions.SecurityGroup = ApplicationManager.SecurityGroupUserTDOSubmissions
        PFICYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Open
        PFICYNAnswerIDComboBox_Label = New Label() With {.Caption = "PFIC Accounts?:"}
        PFICYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = ApplicationManager.SecurityGroupUserTDOSubmissions

        ' These bookkeeping columns use literal names rather than data field constants and are
        ' read-only and unpinned. The exception is the error button column, which is pinned to the
        ' left edge so it stays visible while scrolling.
        Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.TextBox_ReadOnly, PinnedPosition:=Telerik.WinControls.UI.PinnedColumnPosition.None)
        Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.TextBox_ReadOnly, PinnedPosition:=Telerik.WinControls.UI.PinnedColumnPosition.None)
        Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.TextBox_ReadOnly, PinnedPosition:=Telerik.WinControls.UI.PinnedColumnPosition.None)
        Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.TextBox_ReadOnly, PinnedPosition:=Telerik.WinControls.UI.PinnedColumnPosition.None)
        Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.TextBox_ReadOnly, , 21, Telerik.WinControls.UI.PinnedColumnPosition.Left)
        Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.TextBox_ReadOnly, PinnedPosition:=Telerik.WinControls.UI.PinnedColumnPosition.None)

        ' The ID columns take their names from TaxPFIC_List.Fields constants, so they match the
        ' data source's field names. They have no caption and are integer read-only.
        Grid_Columns.TaxPFICID = New GridColumn(TaxPFIC_List.Fields.TAXPFICID, ColumnType.Integer_ReadOnly)
        Grid_Columns.TaxReturnID = New GridColumn(TaxPFIC_List.Fields.TAXRETURNID, ColumnType.Integer_ReadOnly)
        Grid_Columns.TrafficLightID = New GridColumn(TaxPFIC_List.Fields.TRAFFICLIGHTID, ColumnType.Integer_ReadOnly)

        ' The visible data columns all use ReadOnly permission, so entries are not edited in the
        ' grid. The vbCrLf inside a caption splits the header text over two lines, for example
        ' "PFIC" above "Country".
        Grid_Columns.PFICName = New GridColumn(TaxPFIC_List.Fields.PFICNAME, ColumnType.TextBox_ReadOnly, "Name of PFIC", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 100, , , ApplicationManager.SecurityGroupUserTDOSubmissions)
        Grid_Columns.TSJTypeName = New GridColumn(TaxPFIC_List.Fields.TSJTYPENAME, ColumnType.TextBox_ReadOnly, "Taxpayer" & vbCrLf & "/ Spouse / Joint", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 25, , , ApplicationManager.SecurityGroupUserTDOSubmissions)
        Grid_Columns.AccountRef = New GridColumn(TaxPFIC_List.Fields.ACCOUNTREF, ColumnType.TextBox_ReadOnly, "PFIC Account" & vbCrLf & "/Reference ID Number", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 15, , , ApplicationManager.SecurityGroupUserTDOSubmissions)
        Grid_Columns.CountryName = New GridColumn(TaxPFIC_List.Fields.COUNTRYNAME, ColumnType.TextBox_ReadOnly, "PFIC" & vbCrLf & "Country", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, , , ApplicationManager.SecurityGroupUserTDOSubmissions)
        Grid_Columns.CurrencyCode = New GridColumn(TaxPFIC_List.Fields.CURRENCYCODE, ColumnType.TextBox_ReadOnly, "PFIC" & vbCrLf & "Currency", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 3, , , ApplicationManager.SecurityGroupUserTDOSubmissions)
        Grid_Columns.QuestionStatusName = New GridColumn(TaxPFIC_List.Fields.QUESTIONSTATUSNAME, ColumnType.TextBox_ReadOnly, "Status", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 20, , , ApplicationManager.SecurityGroupUserTDOSubmissions)

        ' The edit button column gets Open permission, unlike the read-only data columns, and is
        ' pinned to the right. This keeps it clickable and in view beside each row.
        Grid_Columns.EditTaxPFICButton = New GridColumn("GRID_EDITTAXPFICBUTTON", ColumnType.Button, ">>", 29, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.Open, True, , , , , , , ApplicationManager.SecurityGroupUserTDOSubmissions)

        ' The grid takes the Grid_Columns type and the TAXPFICID field name. Because of this, the
        ' shared column properties above must already be set when this line runs.
        Grid = New Grid("Grid", GetType(Grid_Columns), Common.DAL.Silos.TaxPFIC_List.Fields.TAXPFICID, RalnoRo.WinForms.Security.PermissionType.Open, False, False, True, False, False, False, ApplicationManager.SecurityGroupUserTDOSubmissions, , , , , , True)

    End Sub

    Public Property HeaderPanelTitleLabel As Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
    ''' <summary>
    ''' Not created in the constructor, so it stays Nothing until something assigns it.
    ''' </summary>
    Public Property HeaderPanelUserInfoLabel As Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel

    ''' <summary>
    ''' Unlike the other nullable state properties, this one starts with a fixed value instead of
    ''' Nothing.
    ''' </summary>
    Public Property AppScreenID As Int32? = 4999

    Public Property MainSaveButton As Button
    Public Property MainCancelButton As Button

    '=================================================================
    ' Page Specific Controls
    '=================================================================
    Public Property Main_AddTaxPFICButton As Button

    ''' <summary>
    ''' These state values all start as Nothing and are not set in this class. The Boolean?
    ''' properties can be True, False or Nothing, so a check has to treat Nothing as a separate
    ''' case.
    ''' </summary>
    Public Property ClientID As Int32? = Nothing
    Public Property HasTaxPFIC As Boolean? = Nothing
    Public Property IsNotValidNationality As Boolean? = Nothing
    Public Property TaxReturnID As Int32? = Nothing
    Public Property TaxReturnStatusID_IsFinal As Boolean? = Nothing
    Public Property VersionNo As Int32? = Nothing

    Public Property PFICCriteriaYNAnswerIDComboBox_Label As Label
    Public Property PFICCriteriaYNAnswerIDComboBox As ComboBox

    Public Property PFICStatementYNAnswerIDComboBox_Label As Label
    Public Property PFICStatementYNAnswerIDComboBox As ComboBox

    Public Property PFICYNAnswerIDComboBox_Label As Label
    Public Property PFICYNAnswerIDComboBox As ComboBox


    Public Property Grid As Grid

    ''' <summary>
    ''' The column properties are Shared, so there is one set per application domain. Each new
    ''' Fields instance replaces the column objects for every existing instance and grid that reads
    ''' them.
    ''' </summary>
    Friend Structure Grid_Columns

        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn

        Public Shared Property TaxPFICID As GridColumn
        Public Shared Property TaxReturnID As GridColumn
        Public Shared Property TrafficLightID As GridColumn

        Public Shared Property PFICName As GridColumn
        Public Shared Property TSJTypeName As GridColumn
        Public Shared Property AccountRef As GridColumn
        Public Shared Property CountryName As GridColumn
        Public Shared Property CurrencyCode As GridColumn
        Public Shared Property QuestionStatusName As GridColumn

        Public Shared Property EditTaxPFICButton As GridColumn

    End Structure

End Class

End Namespace
