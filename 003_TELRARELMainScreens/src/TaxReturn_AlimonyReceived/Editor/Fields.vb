' Builds the controls for an alimony-received editor screen: header labels, Close, Save and Add
' buttons, a combo box answering "Alimony Received?", and a grid whose columns are described by
' the nested Grid_Columns structure. The constructor creates everything in one pass. It fills each
' shared Grid_Columns property first and then creates the Grid from that structure's type. Most
' controls and columns name the same security group, so one setting governs their access. The
' remaining nullable properties start as Nothing and hold context values for other code to set.
Imports TELRAREL.Common.DAL.Silos
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.DatePickers
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.LayoutControls
Imports RalnoRo.WinForms.Controls.Panels
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports Telerik.WinControls.UI
Imports TELRAREL.Common.DAL.Silos.JsonObjects
Imports RalnoRo.WinForms.Helpers

Namespace TaxReturn_AlimonyReceived.Editor

  Public Class Fields
    Implements RalnoRo.WinForms.Interfaces.IFields

    ''' <summary>
    ''' The configuration is only stored here. Controls are built fresh for each instance, but the
    ''' column definitions go into Shared properties, so constructing a second Fields replaces the
    ''' columns the first one created.
    ''' </summary>
    Sub New(configuration As Configuration)
      _cfg = configuration
      HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14), .ForeColor = Color.White, .Caption = "Alimony Received"}
      HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12), .ForeColor = Color.Yellow}

      ' Unlike Save and Add, the Close button is given no security group and is not flagged as a
      ' data action.
      Dim cancelButton As Button = New Button With {.Name = "CancelButton", .Caption = "&Close"}
      cancelButton.Height = 29
      cancelButton.DefaultTabStop = False
      MainCancelButton = cancelButton

      ' Save is flagged as a data action and tied to the same security group as the Add button and
      ' the combo box.
      Dim saveButton As Button = New Button With {.IsDataAction = True, .Caption = "&Save"}
      saveButton.Height = 29
      saveButton.DefaultTabStop = False
      MainSaveButton = saveButton
      MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"

      Dim addTaxAlimony_ReceivedButton As Button = New Button With {.Caption = "&Add Alimony Received", .Name = "AddTaxAlimony_Received"}
      addTaxAlimony_ReceivedButton.Height = 23
      addTaxAlimony_ReceivedButton.IsDataAction = True
      Main_AddTaxAlimony_ReceivedButton = addTaxAlimony_ReceivedButton
      Main_AddTaxAlimony_ReceivedButton.ControlPermissions.SecurityGroup = "TDO Submissions"

      Dim cbo As ComboBox = New ComboBox With {.Name = "AlimonyReceivedYNAnswerIDComboBox"}
      cbo.Height = 23
      AlimonyReceivedYNAnswerIDComboBox = cbo
      AlimonyReceivedYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      ' Besides the shared group, the combo box also gets a design-time permission of ReadOnly;
      ' its label gets only the group.
      AlimonyReceivedYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      AlimonyReceivedYNAnswerIDComboBox_Label = New Label With {.Caption = "Alimony Received?:"}
      AlimonyReceivedYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      ' These six columns are all created hidden. Only the error-button column also gets a width
      ' and a left pin.
      Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Hidden)

      Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Hidden)

      Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Hidden)

      Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Hidden)

      Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON",
                                                type:=ColumnType.Hidden,
                                               width:=21,
                                               isPinned:=PinnedColumnPosition.Left
             )
      Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Hidden)

      ' The three ID columns are created as Text columns with only a name and type, unlike the
      ' captioned columns that follow.
      Grid_Columns.TaxAlimonyID = New GridColumn(TaxAlimony_ReceivedList.Fields.TAXALIMONYID, ColumnType.Text)

      Grid_Columns.TaxReturnID = New GridColumn(TaxAlimony_ReceivedList.Fields.TAXRETURNID, ColumnType.Text)

      Grid_Columns.TrafficLightID = New GridColumn(TaxAlimony_ReceivedList.Fields.TRAFFICLIGHTID, ColumnType.Text)

      Grid_Columns.TSJTypeName = New GridColumn(TaxAlimony_ReceivedList.Fields.TSJTYPENAME, ColumnType.Hidden, "Recipient", , ,
                                                PermissionType.Hidden, , , , , 25, , , "TDO Submissions")

      Grid_Columns.CurrencyCode = New GridColumn(TaxAlimony_ReceivedList.Fields.CURRENCYCODE, ColumnType.Hidden, "", , ,
                                                 PermissionType.Hidden, , , , , 3, , , "TDO Submissions", , , , ,
                                                 System.Drawing.ContentAlignment.MiddleRight)

      ' Both amount columns get a custom format that groups digits in threes with two decimals, so
      ' 1234.5 shows as 1,234.50, plus the standard n2 format, which gives the same text under an
      ' English culture.
      Grid_Columns.AlimonyAmt = New GridColumn(TaxAlimony_ReceivedList.Fields.ALIMONYAMT, ColumnType.Text, "Alimony Amt", 90, ,
                                               PermissionType.Hidden, , , , , , , , "TDO Submissions", , , , ,
                                               System.Drawing.ContentAlignment.MiddleRight, , , ,
                                               "#####,###,###,###,##0.00", "n2")

      ' The format gives a two-digit day, an abbreviated month name and a four-digit year.
      Grid_Columns.AgreementDate = New GridColumn(TaxAlimony_ReceivedList.Fields.AGREEMENTDATE, ColumnType.Hidden, "Agreement Date", 90, ,
                                                  PermissionType.Hidden, , , , , , , , "TDO Submissions", , , , ,
                                                  System.Drawing.ContentAlignment.MiddleCenter, , , ,
                                                  "dd MMM yyyy", "dd MMM yyyy")

      ' vbCrLf splits the header over two lines, "Exchange" above "Rate"; the USD amount header
      ' below does the same with an interpolated string.
      Grid_Columns.ExchangeRateText = New GridColumn(TaxAlimony_ReceivedList.Fields.EXCHANGERATETEXT, ColumnType.Hidden, "Exchange" & vbCrLf & "Rate", , ,
                                                     PermissionType.Hidden, , , , , 79, , , "TDO Submissions")

      Grid_Columns.USDAlimonyAmt = New GridColumn(TaxAlimony_ReceivedList.Fields.USDALIMONYAMT, ColumnType.Text, $"USD{vbCrLf}Alimony Amt", 90, ,
                                                  PermissionType.Hidden, , , , , , , , "TDO Submissions", , , , ,
                                                  System.Drawing.ContentAlignment.MiddleRight, , , ,
                                                  "#####,###,###,###,##0.00", "n2")

      ' The separator, status and edit columns are all pinned right, so they stay in view while
      ' the other columns scroll sideways.
      Grid_Columns.PreSeparator122538 = New GridColumn("PreSeparator122538", ColumnType.Seperator, , 5,
                                                       PinnedColumnPosition.Right, PermissionType.Hidden)

      Grid_Columns.QuestionStatusName = New GridColumn(TaxAlimony_ReceivedList.Fields.QUESTIONSTATUSNAME, ColumnType.Hidden, "Status", ,
                                                       PinnedColumnPosition.Right, PermissionType.Hidden, , , , , 20, , , "TDO Submissions")

      ' The edit column is a link captioned >> and, unlike the data columns before it, gets
      ' ReadOnly rather than Hidden as its permission.
      Grid_Columns.EditTaxAlimony_ReceivedButton = New GridColumn("GRID_EDITTAXALIMONY_RECEIVEDBUTTON", ColumnType.Link, ">>", 29,
                                                                  PinnedColumnPosition.Right, PermissionType.ReadOnly, True, , , , , , ,
                                                                  "TDO Submissions")

      ' Created last because it receives the Grid_Columns type. Any column read from that type
      ' while the Grid is built would still be Nothing, or left over from another instance, if the
      ' assignments above came after this line.
      Grid = New Grid("Grid", GetType(Grid_Columns), TaxAlimony_ReceivedList.Fields.TAXALIMONYID, PermissionType.ReadOnly, False, False, True, False, False, False, "TDO Submissions")

    End Sub

#Region "Dialog Fields"

    Private ReadOnly _cfg As Configuration

    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel

    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel

    ''' <summary>
    ''' Not assigned in the constructor, so it stays Nothing until other code sets it.
    ''' </summary>
    Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

    ''' <summary>
    ''' Starts at 4943 for every instance unless reassigned.
    ''' </summary>
    Public Property AppScreenID As Integer? = 4943

    Private _MainSaveButton As Button
    ''' <summary>
    ''' The explicit backing field adds no logic to the getter or setter, so this behaves like an
    ''' auto-property.
    ''' </summary>
    Public Property MainSaveButton As Button
      Get
        Return _MainSaveButton
      End Get
      Set(value As Button)
        _MainSaveButton = value
      End Set
    End Property

    Private _MainCancelButton As Button
    Public Property MainCancelButton As Button
      Get
        Return _MainCancelButton
      End Get
      Set(value As Button)
        _MainCancelButton = value
      End Set
    End Property

    Public Property Main_AddTaxAlimony_ReceivedButton As Button

    ''' <summary>
    ''' These nullable values start as Nothing, so callers can tell "not yet known" apart from False
    ''' or zero.
    ''' </summary>
    Public Property ClientID As Integer? = Nothing
    Public Property HasTaxAlimony_Received As Boolean? = Nothing
    Public Property IsNotValidNationality As Boolean? = Nothing

    Public Property TaxReturnID As Integer? = Nothing
    Public Property TaxReturnStatusID_IsFinal As Boolean? = Nothing
    Public Property AlimonyReceivedYNAnswerIDComboBox_Label As Label

    Public Property AlimonyReceivedYNAnswerIDComboBox As ComboBox


#End Region

#Region "Grid Fields"

    ''' <summary>
    ''' Holds only Shared properties, so the column definitions live at type level rather than per
    ''' instance, and every Fields instance sees the last set assigned.
    ''' </summary>
    Friend Structure Grid_Columns

      Public Shared Property COLUMN_ISVALID As GridColumn

      Public Shared Property COLUMN_HASCHANGED As GridColumn

      Public Shared Property COLUMN_ISDELETED As GridColumn

      Public Shared Property COLUMN_ERRORFLAG As GridColumn

      Public Shared Property COLUMN_ERRORBUTTON As GridColumn

      Public Shared Property COLUMN_ERRORTEXT As GridColumn

      Public Shared Property TaxAlimonyID As GridColumn

      Public Shared Property TaxReturnID As GridColumn

      Public Shared Property TrafficLightID As GridColumn

      Public Shared Property TSJTypeName As GridColumn

      Public Shared Property CurrencyCode As GridColumn

      Public Shared Property AlimonyAmt As GridColumn

      Public Shared Property AgreementDate As GridColumn

      Public Shared Property ExchangeRateText As GridColumn

      Public Shared Property USDAlimonyAmt As GridColumn

      Public Shared Property PreSeparator122538 As GridColumn

      Public Shared Property QuestionStatusName As GridColumn

      Public Shared Property EditTaxAlimony_ReceivedButton As GridColumn

    End Structure

    ''' <summary>
    ''' Assigned once in the constructor, after every Grid_Columns property has been set.
    ''' </summary>
    Public Property Grid As Grid


#End Region

  End Class

End Namespace
