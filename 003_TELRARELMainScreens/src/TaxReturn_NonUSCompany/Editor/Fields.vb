' Builds, in one constructor, the controls for a non-US company ownership editor screen: header
' labels, the Close, Save and Add Company buttons, question combo boxes each paired with a caption
' label, a multiline notes box, and a grid of tax companies. The class implements IFields, so the
' header labels can be reached through that interface as well as directly. Grid columns live in
' shared properties of the nested Grid_Columns structure and are all assigned before the grid is
' created, because the grid receives only that structure's type. Screen state such as ClientID,
' TaxReturnID and VersionNo is held in nullable properties that start as Nothing and that nothing
' in this class sets.
Option Explicit On
Option Infer Off
Option Strict On

Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Silos
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Security
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition

Namespace TaxReturn_NonUSCompany.Editor

    ''' <summary>
    ''' Holds each control as a public settable property; the constructor creates them, but any of
    ''' them can still be replaced after construction.
    ''' </summary>
    Public Class Fields
        Implements RalnoRo.WinForms.Interfaces.IFields

        ''' <summary>
        ''' Assigned once from the constructor argument; ReadOnly means it cannot be reassigned
        ''' afterwards.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

#Region "Control Fields"
        ''' <summary>
        ''' The header labels satisfy IFields through Implements clauses, so code holding only the
        ''' interface works with the same label objects as code holding Fields.
        ''' </summary>
        Property HeaderPanelTitleLabel As Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
        Property HeaderPanelSubTitleLabel As Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
        ''' <summary>
        ''' Unlike the title and subtitle labels, this one is not created by the constructor, so it
        ''' is Nothing after construction until something assigns it.
        ''' </summary>
        Property HeaderPanelUserInfoLabel As Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel

        ''' <summary>
        ''' Starts with a fixed value, unlike the state properties below, which start as Nothing;
        ''' because it is Integer?, it can still be set to Nothing.
        ''' </summary>
        Property AppScreenID As Integer? = 4875
        Property MainSaveButton As Buttons.Button
        Property MainCancelButton As Buttons.Button
#End Region

        Property Main_AddTaxCompanyButton As Buttons.Button
        ''' <summary>
        ''' ClientID, TaxReturnID and VersionNo start as Nothing and are never set in this class, so
        ''' code that reads them must handle Nothing.
        ''' </summary>
        Property ClientID As Integer? = Nothing
        ''' <summary>
        ''' These Boolean? properties have three states, and Nothing is distinct from False; a plain
        ''' If test treats Nothing like False, so use HasValue where the difference matters.
        ''' </summary>
        Property HasTaxCompany As Boolean? = Nothing
        Property IsNotValidNationality As Boolean? = Nothing
        Property TaxReturnID As Integer? = Nothing
        Property TaxReturnStatusID_IsFinal As Boolean? = Nothing
        Property VersionNo As Integer? = Nothing


        ''' <summary>
        ''' Each question is a pair: a label property holds the caption and a combo box or text box
        ''' holds the answer, and the constructor creates both together.
        ''' </summary>
        Property NonUSCompany10PercentYNAnswerIDComboBox_Label As Labels.Label
        Property NonUSCompany10PercentYNAnswerIDComboBox As ComboBoxes.ComboBox


        Property NonUSCompany50PercentYNAnswerIDComboBox_Label As Labels.Label
        Property NonUSCompany50PercentYNAnswerIDComboBox As ComboBoxes.ComboBox


        Property NonUSCompanyAcquiredThisYearYNAnswerIDComboBox_Label As Labels.Label
        Property NonUSCompanyAcquiredThisYearYNAnswerIDComboBox As ComboBoxes.ComboBox


        Property NonUSCompanyFamilyAcquiredThisYearYNAnswerIDComboBox_Label As Labels.Label
        Property NonUSCompanyFamilyAcquiredThisYearYNAnswerIDComboBox As ComboBoxes.ComboBox


        Property NonUSCompanyFamilyPercentIDComboBox_Label As Labels.Label
        Property NonUSCompanyFamilyPercentIDComboBox As ComboBoxes.ComboBox


        Property NonUSCompanyFamilyYNAnswerIDComboBox_Label As Labels.Label
        Property NonUSCompanyFamilyYNAnswerIDComboBox As ComboBoxes.ComboBox


        Property NonUSCompanyNotesTextBox_Label As Labels.Label
        Property NonUSCompanyNotesTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox


        Property NonUSCompanyQuestionnaireYNAnswerIDComboBox_Label As Labels.Label
        Property NonUSCompanyQuestionnaireYNAnswerIDComboBox As ComboBoxes.ComboBox


        Property NonUSCompanyYNAnswerIDComboBox_Label As Labels.Label
        Property NonUSCompanyYNAnswerIDComboBox As ComboBoxes.ComboBox


#Region "Grid Fields"
        ''' <summary>
        ''' Never instantiated, because every member is Shared, so these columns form one
        ''' process-wide set; creating a second Fields reassigns all of them, and any earlier Fields
        ''' then sees the new column objects too.
        ''' </summary>
        Friend Structure Grid_Columns
            ''' <summary>
            ''' The six COLUMN_ properties take literal names rather than TaxCompany_List field
            ''' constants, and all are ReadOnly String columns with no display string.
            ''' </summary>
            Shared Property COLUMN_ISVALID As GridColumn
            Shared Property COLUMN_HASCHANGED As GridColumn
            Shared Property COLUMN_ISDELETED As GridColumn
            Shared Property COLUMN_ERRORFLAG As GridColumn
            Shared Property COLUMN_ERRORBUTTON As GridColumn
            Shared Property COLUMN_ERRORTEXT As GridColumn

            '' Add Custom Columns For Grid
            Shared Property TaxCompanyID As GridColumn
            ''' <summary>
            ''' Shares its name with the class-level TaxReturnID property but is a separate member;
            ''' code must write Grid_Columns.TaxReturnID to reach the column.
            ''' </summary>
            Shared Property TaxReturnID As GridColumn
            Shared Property TrafficLightID As GridColumn
            Shared Property CompanyName As GridColumn
            Shared Property CountryName As GridColumn
            Shared Property Ownership100Percent_YNAnswerName As GridColumn
            Shared Property FiledTypeName As GridColumn
            Shared Property ContinueToFile_YNAnswerName As GridColumn
            Shared Property CompleteBeforeApril15_YNAnswerName As GridColumn
            Shared Property Extension_YNAnswerName As GridColumn
            Shared Property TreatAsFDE_YNAnswerName As GridColumn
            Shared Property CompanyQuestionnaire_YNAnswerName As GridColumn
            ''' <summary>
            ''' Its name string in the constructor repeats this property name, so renaming the
            ''' property alone leaves the column name unchanged.
            ''' </summary>
            Shared Property PreSeparator122712 As GridColumn
            Shared Property QuestionStatusName As GridColumn
            ''' <summary>
            ''' Its column name string, GRID_EDITTAXCOMPANYBUTTON, differs from this property name,
            ''' unlike the data columns, whose names come from TaxCompany_List.Fields.
            ''' </summary>
            Shared Property EditTaxCompanyButton As GridColumn
        End Structure
#End Region

        ''' <summary>
        ''' Assigned last in the constructor, after every Grid_Columns property has been set.
        ''' </summary>
        Property Grid As Grids.Grid

        ''' <summary>
        ''' The one ordering rule is at the end: every Grid_Columns property is set before the Grid
        ''' constructor runs. Each call of New rebuilds all of the shared columns as well as this
        ''' instance's controls.
        ''' </summary>
        Public Sub New(configuration As Configuration)

            _cfg = configuration

            ' The title uses font size 14 and the subtitle 12; the subtitle gets no caption here,
            ' so its text stays unset until assigned.
            HeaderPanelTitleLabel = New Labels.Label With {
                .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14),
                .ForeColor = Color.White,
                .Caption = "Non-US Company Ownership"
            }
            HeaderPanelSubTitleLabel = New Labels.Label With {
                .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12),
                .ForeColor = Color.Yellow
            }

            ' Close carries no security group and no IsDataAction flag, unlike Save and Add
            ' Company. It also has a Name while Save does not, and DefaultTabStop False is set on
            ' both main buttons.
            MainCancelButton = New Buttons.Button With {
                .Name = "CancelButton",
                .Caption = "&Close",
                .Height = 29,
                .DefaultTabStop = False
            }
            MainSaveButton = New Buttons.Button With {
                .IsDataAction = True,
                .Caption = "&Save",
                .Height = 29,
                .DefaultTabStop = False
            }
            ' The security group is set through ControlPermissions after the With block. Every
            ' control and grid column here that sets a group uses this same literal, so changing
            ' the group means changing each occurrence.
            MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"
            ' Height 23 matches the combo boxes and the notes box, while Close and Save use 29.
            Main_AddTaxCompanyButton = New Buttons.Button With {
                .Caption = "&Add Company",
                .Name = "AddTaxCompany",
                .Height = 23,
                .IsDataAction = True
            }
            Main_AddTaxCompanyButton.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' The Name string repeats the property name, and the same pattern holds for each
            ' answer control, so a rename should change both to keep them alike. No items or data
            ' source are set on the combo here.
            NonUSCompany10PercentYNAnswerIDComboBox = New ComboBoxes.ComboBox With {
                .Name = "NonUSCompany10PercentYNAnswerIDComboBox",
                .Height = 23
            }
            NonUSCompany10PercentYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            ' Each answer control gets DesignPermissionType FullControl, while its caption label
            ' gets only the security group and no permission type.
            NonUSCompany10PercentYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.FullControl
            NonUSCompany10PercentYNAnswerIDComboBox_Label = New Labels.Label With {
                .Caption = "Company Ownership >10%?:"
            }
            NonUSCompany10PercentYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            NonUSCompany50PercentYNAnswerIDComboBox = New ComboBoxes.ComboBox With {
                .Name = "NonUSCompany50PercentYNAnswerIDComboBox",
                .Height = 23
            }
            NonUSCompany50PercentYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            NonUSCompany50PercentYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.FullControl
            NonUSCompany50PercentYNAnswerIDComboBox_Label = New Labels.Label With {
                .Caption = "Company Ownership >50%?:"
            }
            NonUSCompany50PercentYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            NonUSCompanyAcquiredThisYearYNAnswerIDComboBox = New ComboBoxes.ComboBox With {
                .Name = "NonUSCompanyAcquiredThisYearYNAnswerIDComboBox",
                .Height = 23
            }
            NonUSCompanyAcquiredThisYearYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            NonUSCompanyAcquiredThisYearYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.FullControl
            NonUSCompanyAcquiredThisYearYNAnswerIDComboBox_Label = New Labels.Label With {
                .Caption = "Acquired This Year?:"
            }
            NonUSCompanyAcquiredThisYearYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            NonUSCompanyFamilyAcquiredThisYearYNAnswerIDComboBox = New ComboBoxes.ComboBox With {
                .Name = "NonUSCompanyFamilyAcquiredThisYearYNAnswerIDComboBox",
                .Height = 23
            }
            NonUSCompanyFamilyAcquiredThisYearYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            NonUSCompanyFamilyAcquiredThisYearYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.FullControl
            NonUSCompanyFamilyAcquiredThisYearYNAnswerIDComboBox_Label = New Labels.Label With {
                .Caption = "Family Acquired This Year?:"
            }
            NonUSCompanyFamilyAcquiredThisYearYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            NonUSCompanyFamilyPercentIDComboBox = New ComboBoxes.ComboBox With {
                .Name = "NonUSCompanyFamilyPercentIDComboBox",
                .Height = 23
            }
            NonUSCompanyFamilyPercentIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            NonUSCompanyFamilyPercentIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.FullControl
            ' Its name refers to a percentage rather than a yes/no answer, yet the control is
            ' built the same way as the yes/no combos around it.
            NonUSCompanyFamilyPercentIDComboBox_Label = New Labels.Label With {
                .Caption = "Family Company Ownership Percentage:"
            }
            NonUSCompanyFamilyPercentIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            NonUSCompanyFamilyYNAnswerIDComboBox = New ComboBoxes.ComboBox With {
                .Name = "NonUSCompanyFamilyYNAnswerIDComboBox",
                .Height = 23
            }
            NonUSCompanyFamilyYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            NonUSCompanyFamilyYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.FullControl
            NonUSCompanyFamilyYNAnswerIDComboBox_Label = New Labels.Label With {
                .Caption = "Family Company Ownership >10%?:"
            }
            NonUSCompanyFamilyYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' MaxLength is 250000 with IsMultiLine True, though the height is the same 23 used for
            ' the single-line combos.
            NonUSCompanyNotesTextBox = New TextBoxes.NonMaskedTextBox With {
                .Name = "NonUSCompanyNotesTextBox",
                .MaxLength = 250000,
                .IsMultiLine = True,
                .Height = 23
            }
            NonUSCompanyNotesTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            NonUSCompanyNotesTextBox.ControlPermissions.DesignPermissionType = PermissionType.FullControl
            NonUSCompanyNotesTextBox_Label = New Labels.Label With {
                .Caption = "Notes:"
            }
            NonUSCompanyNotesTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            NonUSCompanyQuestionnaireYNAnswerIDComboBox = New ComboBoxes.ComboBox With {
                .Name = "NonUSCompanyQuestionnaireYNAnswerIDComboBox",
                .Height = 23
            }
            NonUSCompanyQuestionnaireYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            NonUSCompanyQuestionnaireYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.FullControl
            NonUSCompanyQuestionnaireYNAnswerIDComboBox_Label = New Labels.Label With {
                .Caption = "Company Questionnaire Completed?:"
            }
            NonUSCompanyQuestionnaireYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            NonUSCompanyYNAnswerIDComboBox = New ComboBoxes.ComboBox With {
                .Name = "NonUSCompanyYNAnswerIDComboBox",
                .Height = 23
            }
            NonUSCompanyYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            NonUSCompanyYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.FullControl
            NonUSCompanyYNAnswerIDComboBox_Label = New Labels.Label With {
                .Caption = "Non-US Company Owner?:"
            }
            NonUSCompanyYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' Arguments are positional, so every column line must keep the same order. The first
            ' is the column name, the second its ColumnType, the third a display string (Nothing
            ' for the bookkeeping and ID columns), and the fifth and sixth the pinned position and
            ' PermissionType.
            Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.String, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.String, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.String, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.String, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Differs from the other bookkeeping columns only in its fourth argument, 21 instead
            ' of Nothing, and in being pinned left; the other five are identical apart from their
            ' names.
            Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.String, Nothing, 21, PinnedColumnPosition.Left, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.String, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The three ID columns take their names from TaxCompany_List.Fields, are typed Int and
            ' ReadOnly, and set no display string or security group.
            Grid_Columns.TaxCompanyID = New GridColumn(TaxCompany_List.Fields.TAXCOMPANYID, ColumnType.Int, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.TaxReturnID = New GridColumn(TaxCompany_List.Fields.TAXRETURNID, ColumnType.Int, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.TrafficLightID = New GridColumn(TaxCompany_List.Fields.TRAFFICLIGHTID, ColumnType.Int, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The display string joins two words with vbCrLf, so it holds a line break. The
            ' eleventh argument is a number per data column (100 here, 50 for Country, 15 for most
            ' yes/no columns), and the fourteenth is the security group.
            Grid_Columns.CompanyName = New GridColumn(TaxCompany_List.Fields.COMPANYNAME, ColumnType.String, "Company" & vbCrLf & "Name", Nothing, PinnedColumnPosition.None, PermissionType.ReadWrite, False, False, False, False, 100, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.CountryName = New GridColumn(TaxCompany_List.Fields.COUNTRYNAME, ColumnType.String, "Country", Nothing, PinnedColumnPosition.None, PermissionType.ReadWrite, False, False, False, False, 50, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.Ownership100Percent_YNAnswerName = New GridColumn(TaxCompany_List.Fields.OWNERSHIP100PERCENT_YNANSWERNAME, ColumnType.String, "100%" & vbCrLf & "Ownership?", Nothing, PinnedColumnPosition.None, PermissionType.ReadWrite, False, False, False, False, 15, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.FiledTypeName = New GridColumn(TaxCompany_List.Fields.FILEDTYPENAME, ColumnType.String, "Form 5471" & vbCrLf & "Filed?", Nothing, PinnedColumnPosition.None, PermissionType.ReadWrite, False, False, False, False, 37, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ContinueToFile_YNAnswerName = New GridColumn(TaxCompany_List.Fields.CONTINUETOFILE_YNANSWERNAME, ColumnType.String, "Continue To File" & vbCrLf & "Form 5471?", Nothing, PinnedColumnPosition.None, PermissionType.ReadWrite, False, False, False, False, 15, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.CompleteBeforeApril15_YNAnswerName = New GridColumn(TaxCompany_List.Fields.COMPLETEBEFOREAPRIL15_YNANSWERNAME, ColumnType.String, "Complete Before" & vbCrLf & "April 15th?", Nothing, PinnedColumnPosition.None, PermissionType.ReadWrite, False, False, False, False, 15, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.Extension_YNAnswerName = New GridColumn(TaxCompany_List.Fields.EXTENSION_YNANSWERNAME, ColumnType.String, "Extension" & vbCrLf & "In Place?", Nothing, PinnedColumnPosition.None, PermissionType.ReadWrite, False, False, False, False, 15, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.TreatAsFDE_YNAnswerName = New GridColumn(TaxCompany_List.Fields.TREATASFDE_YNANSWERNAME, ColumnType.String, "Treat" & vbCrLf & "As FDE?", Nothing, PinnedColumnPosition.None, PermissionType.ReadWrite, False, False, False, False, 15, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.CompanyQuestionnaire_YNAnswerName = New GridColumn(TaxCompany_List.Fields.COMPANYQUESTIONNAIRE_YNANSWERNAME, ColumnType.String, "Questionnaire" & vbCrLf & "Completed?", Nothing, PinnedColumnPosition.None, PermissionType.ReadWrite, False, False, False, False, 15, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The separator is ReadWrite but sets no security group. Together with
            ' QuestionStatusName and the edit button it is pinned right, and its fourth argument
            ' is 5.
            Grid_Columns.PreSeparator122712 = New GridColumn("PreSeparator122712", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.Right, PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.QuestionStatusName = New GridColumn(TaxCompany_List.Fields.QUESTIONSTATUSNAME, ColumnType.String, "Status", Nothing, PinnedColumnPosition.Right, PermissionType.ReadWrite, False, False, False, False, 20, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The only column with ColumnType.Button and with True as the seventh argument. It is
            ' FullControl where the data columns are ReadWrite, with >> as its display string and
            ' 29 as its fourth argument.
            Grid_Columns.EditTaxCompanyButton = New GridColumn("GRID_EDITTAXCOMPANYBUTTON", ColumnType.Button, ">>", 29, PinnedColumnPosition.Right, PermissionType.FullControl, True, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Receives the Grid_Columns type rather than column objects, so the columns it can use
            ' are the shared properties set above. TAXCOMPANYID, the field the TaxCompanyID column
            ' is named from, is the third argument, and the grid is FullControl under the same
            ' security group.
            Grid = New Grids.Grid("Grid", GetType(Grid_Columns), TaxCompany_List.Fields.TAXCOMPANYID, PermissionType.FullControl, False, False, True, False, False, False,
                                  "TDO Submissions", False, Nothing, Nothing, Nothing, False, True)
        End Sub

    End Class

End Namespace
