' Builds the controls for an editor screen that lists US bank interest entries on a tax return,
' and the grid that shows them. The constructor creates the header labels, the Save and Close
' buttons, an add button, and two answer combo boxes with their labels. It then fills every column
' on Grid_Columns and only after that creates the Grid, passing it that structure's type. The
' column definitions are Shared, so each construction replaces the definitions that all instances
' see. The nullable state properties are not set here and stay Nothing until a caller assigns
' them.
#Region " Imports "

Imports System.ComponentModel
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.DatePickers
Imports RalnoRo.WinForms.Controls.TrafficLights
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports Telerik.WinControls.UI

#End Region

Namespace TaxReturn_USInterest.Editor

    ''' <summary>
    ''' Holds the controls of one editor instance; the columns its grid uses are kept in the Shared
    ''' Grid_Columns structure, not on the instance.
    ''' </summary>
    Public Class Fields
        Implements IFields

#Region " Properties "

        ''' <summary>
        ''' Configuration handed to the constructor. Because it is ReadOnly, only the constructor
        ''' can assign it.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Property HeaderPanelTitleLabel As Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
        Public Property HeaderPanelUserInfoLabel As Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel
        ''' <summary>
        ''' Starts with a fixed screen identifier, while every other nullable property on the class
        ''' starts as Nothing.
        ''' </summary>
        Public Property AppScreenID As Integer? = 4856
        Public Property MainSaveButton As Button
        Public Property MainCancelButton As Button

        Public Property Main_AddTaxInterest_USButton As Button
        ''' <summary>
        ''' A nullable Boolean has three states, so Nothing here is distinct from False and can mean
        ''' the value has not been set yet.
        ''' </summary>
        Public Property ClientID As Integer? = Nothing
        Public Property HasTaxInterest_US As Boolean? = Nothing
        Public Property IsNotValidNationality As Boolean? = Nothing
        Public Property TaxReturnID As Integer? = Nothing
        Public Property TaxReturnStatusID_IsFinal As Boolean? = Nothing
        Public Property VersionNo As Integer? = Nothing
        Public Property USInterestForm1099AnswerTypeIDComboBox_Label As Label
        Public Property USInterestForm1099AnswerTypeIDComboBox As ComboBox
        Public Property USInterestYNAnswerIDComboBox_Label As Label
        Public Property USInterestYNAnswerIDComboBox As ComboBox
        Public Property Grid As Grid

#End Region

#Region " Constructor "

        Public Sub New(ByVal configuration As Configuration)
            _cfg = configuration

            ' The title has a fixed caption. HeaderPanelUserInfoLabel is never created in this
            ' constructor and stays Nothing unless something else assigns it.
            Me.HeaderPanelTitleLabel = New Label With {
                    .Font = StyleHelper.GetFont(14, False, False),
                    .ForeColor = System.Drawing.Color.White,
                    .Caption = "US Bank Interest"
                }

            ' The subtitle gets a font and colour but no caption, so its text must be set after
            ' construction.
            Me.HeaderPanelSubTitleLabel = New Label With {
                    .Font = StyleHelper.GetFont(12, False, False),
                    .ForeColor = System.Drawing.Color.Yellow
                }

            ' The Close button gets a Name but no security group, unlike the Save, add and answer
            ' controls below.
            Me.MainCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
            ' Save is flagged as a data action and has no Name; its permissions are set separately
            ' in the With block.
            Me.MainSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
            With Me.MainSaveButton
                ' Every data-editing control in this constructor uses the same "TDO Submissions"
                ' security group, so changing access means changing each of these strings
                ' together.
                .ControlPermissions.SecurityGroup = "TDO Submissions"
            End With

            ' Same height as the combo boxes (23) rather than the 29 used by the main buttons.
            Me.Main_AddTaxInterest_USButton = New Button() With {.Caption = "&Add Bank Interest", .Height = 23, .IsDataAction = True, .Name = "AddTaxInterest_US"}
            With Me.Main_AddTaxInterest_USButton
                .ControlPermissions.SecurityGroup = "TDO Submissions"
            End With

            ' The combo boxes also set DesignPermissionType to Edit, while their labels only get
            ' the security group.
            Me.USInterestForm1099AnswerTypeIDComboBox = New ComboBox() With {.Height = 23, .Name = "USInterestForm1099AnswerTypeIDComboBox"}
            With Me.USInterestForm1099AnswerTypeIDComboBox
                .ControlPermissions.SecurityGroup = "TDO Submissions"
                .ControlPermissions.DesignPermissionType = PermissionType.Edit
            End With
            ' The trailing colon is part of the caption, so nothing else adds it.
            Me.USInterestForm1099AnswerTypeIDComboBox_Label = New Label() With {.Caption = "Form 1099-INT for Any Account?:"}
            With Me.USInterestForm1099AnswerTypeIDComboBox_Label
                .ControlPermissions.SecurityGroup = "TDO Submissions"
            End With

            Me.USInterestYNAnswerIDComboBox = New ComboBox() With {.Height = 23, .Name = "USInterestYNAnswerIDComboBox"}
            With Me.USInterestYNAnswerIDComboBox
                .ControlPermissions.SecurityGroup = "TDO Submissions"
                .ControlPermissions.DesignPermissionType = PermissionType.Edit
            End With
            Me.USInterestYNAnswerIDComboBox_Label = New Label() With {.Caption = "US Bank Interest?:"}
            With Me.USInterestYNAnswerIDComboBox_Label
                .ControlPermissions.SecurityGroup = "TDO Submissions"
            End With

            ' These six bookkeeping columns are named with string literals, have no header text,
            ' and are AlwaysVisible and not editable through a permission group.
            Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.String, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.AlwaysVisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.String, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.AlwaysVisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.String, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.AlwaysVisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.String, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.AlwaysVisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Unlike the other bookkeeping columns, the error button has a width of 21 and is
            ' pinned to the left, so it stays in view while the grid scrolls sideways.
            Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.String, Nothing, 21, PinnedColumnPosition.Left, PermissionType.AlwaysVisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.String, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.AlwaysVisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The ID columns take their names from the TaxInterest_USList.Fields constants, so
            ' they match the list's field names, not a separate literal.
            Grid_Columns.TaxInterestID = New GridColumn(TaxInterest_USList.Fields.TAXINTERESTID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.AlwaysVisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.TaxReturnID = New GridColumn(TaxInterest_USList.Fields.TAXRETURNID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.AlwaysVisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.TrafficLightID = New GridColumn(TaxInterest_USList.Fields.TRAFFICLIGHTID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.AlwaysVisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Visible data columns have a header caption, are ReadOnly in the grid, and use the
            ' "TDO Submissions" group. Editing happens through the button column at the end.
            Grid_Columns.BankName = New GridColumn(TaxInterest_USList.Fields.BANKNAME, ColumnType.String, "Bank Name", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 100, Nothing, Nothing, "TDO Submissions", Nothing, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.BankAccountNo = New GridColumn(TaxInterest_USList.Fields.BANKACCOUNTNO, ColumnType.String, "Account No", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 29, Nothing, Nothing, "TDO Submissions", Nothing, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.TSJTypeName = New GridColumn(TaxInterest_USList.Fields.TSJTYPENAME, ColumnType.String, "Account Holder", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "TDO Submissions", Nothing, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' vbCrLf in the caption splits the header over two lines, giving "Form" above
            ' "1099-INT?".
            Grid_Columns.Form1099YNAnswerName = New GridColumn(TaxInterest_USList.Fields.FORM1099YNANSWERNAME, ColumnType.String, "Form" & vbCrLf & "1099-INT?", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 15, Nothing, Nothing, "TDO Submissions", Nothing, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The type is Integer, but both format strings give two decimals. For example, 1234.5
            ' becomes "1,234.50" under the custom pattern, and also under "n2" in an English
            ' culture. The column is right-aligned and 90 wide so the figures line up.
            Grid_Columns.InterestAmt = New GridColumn(TaxInterest_USList.Fields.INTERESTAMT, ColumnType.Integer, "Interest Amt" & vbCrLf & "(USD)", 90, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", Nothing, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)
            ' Uses the same width, alignment and formats as InterestAmt, so the two amount columns
            ' look alike.
            Grid_Columns.TaxAmt = New GridColumn(TaxInterest_USList.Fields.TAXAMT, ColumnType.Integer, "Tax Withheld" & vbCrLf & "(USD)", 90, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", Nothing, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)
            ' A 5-wide separator pinned to the right, between the scrolling data columns and the
            ' right-pinned status and edit columns.
            Grid_Columns.PreSeparator122467 = New GridColumn("PreSeparator122467", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.Right, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Pinned to the right like the separator and edit button, so the status stays visible
            ' however far the grid is scrolled.
            Grid_Columns.QuestionStatusName = New GridColumn(TaxInterest_USList.Fields.QUESTIONSTATUSNAME, ColumnType.String, "Status", Nothing, PinnedColumnPosition.Right, PermissionType.ReadOnly, False, False, False, False, 20, Nothing, Nothing, "TDO Submissions", Nothing, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' This is the only column with Edit permission and the only one with True in the
            ' seventh argument. Its name is a literal that does not come from
            ' TaxInterest_USList.Fields, so it does not map to a list field.
            Grid_Columns.EditTaxInterest_USButton = New GridColumn("GRID_EDITTAXINTEREST_USBUTTON", ColumnType.DropDownButton, ">>", 29, PinnedColumnPosition.Right, PermissionType.Edit, True, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", Nothing, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Created last, after every Grid_Columns property has been assigned, so anything read
            ' through the type passed here is already set. It receives the same TAXINTERESTID
            ' field name as the hidden TaxInterestID column.
            Me.Grid = New Grid("Grid", GetType(Grid_Columns), TaxInterest_USList.Fields.TAXINTERESTID, PermissionType.Edit, False, False, True, False, False, False, "TDO Submissions", False, Nothing, Nothing, Nothing, False, True)
        End Sub

#End Region

#Region " Grid Columns "

        ''' <summary>
        ''' Holds only Shared properties, so it is never instantiated here. Every Fields instance
        ''' reads the same column objects, and each constructor call replaces them. Before the first
        ''' construction, each property is Nothing.
        ''' </summary>
        Friend Structure Grid_Columns
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn
            Public Shared Property TaxInterestID As GridColumn
            Public Shared Property TaxReturnID As GridColumn
            Public Shared Property TrafficLightID As GridColumn
            Public Shared Property BankName As GridColumn
            Public Shared Property BankAccountNo As GridColumn
            Public Shared Property TSJTypeName As GridColumn
            Public Shared Property Form1099YNAnswerName As GridColumn
            Public Shared Property InterestAmt As GridColumn
            Public Shared Property TaxAmt As GridColumn
            Public Shared Property PreSeparator122467 As GridColumn
            Public Shared Property QuestionStatusName As GridColumn
            Public Shared Property EditTaxInterest_USButton As GridColumn
        End Structure

#End Region

    End Class

End Namespace
