' Builds and holds the controls of the non-US dividend income editor: header labels, Close and
' Save buttons, an Add Dividend Income button, a captioned yes/no combo box and a grid. Other code
' reaches these controls through the properties here to place and wire them. The constructor
' creates every control except HeaderPanelUserInfoLabel and attaches the "TDO Submissions"
' security group to the data-facing ones. It then fills the shared column properties of
' Grid_Columns before it builds the Grid from that structure's type. Because those column
' properties are Shared, each new Fields instance replaces the column objects that every other
' instance sees.
Imports TELRAREL.Common
Imports TELRAREL.Common.DAL

Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Labels

Namespace TaxReturn_NonUSDividend.Editor

''' <summary>
''' The three header label properties satisfy the IFields interface. The other public properties are
''' reached only through the Fields type itself.
''' </summary>
Public Class Fields
  Implements RalnoRo.WinForms.Interfaces.IFields

#Region " Fields "

  ''' <summary>
  ''' Set once in New and ReadOnly afterwards, so each instance keeps the configuration it was
  ''' created with.
  ''' </summary>
  Private ReadOnly _cfg As Configuration

  Public Property HeaderPanelTitleLabel As Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
  Public Property HeaderPanelSubTitleLabel As Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
  ''' <summary>
  ''' Unlike the title and subtitle labels, this label is not created by the constructor, so it
  ''' stays Nothing until a caller assigns it.
  ''' </summary>
  Public Property HeaderPanelUserInfoLabel As Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel

  ''' <summary>
  ''' Every instance starts with 4855. Because the property is settable and nullable, a caller can
  ''' replace it or clear it to Nothing.
  ''' </summary>
  Public Property AppScreenID As Integer? = 4855
  ''' <summary>
  ''' New creates both main buttons, but only Save is marked as a data action and tied to a security
  ''' group.
  ''' </summary>
  Public Property MainSaveButton As Buttons.Button
  Public Property MainCancelButton As Buttons.Button

#Region "TaxReturn"

  Public Property Main_AddTaxDividend_NonUSButton As Buttons.Button

  ''' <summary>
  ''' These nullable values start as Nothing, which keeps "not yet known" apart from 0 or False. For
  ''' example, HasTaxDividend_NonUS can hold True, False or Nothing, and any reader must handle all
  ''' three.
  ''' </summary>
  Public Property ClientID As Integer? = Nothing
  Public Property HasTaxDividend_NonUS As Boolean? = Nothing
  Public Property IsNotValidNationality As Boolean? = Nothing
  Public Property TaxReturnID As Integer? = Nothing
  Public Property TaxReturnStatusID_IsFinal As Boolean? = Nothing

  Public Property NonUSDividendYNAnswerIDComboBox_Label As Label
  Public Property NonUSDividendYNAnswerIDComboBox As ComboBoxes.ComboBox

#End Region

#Region "Grid"

  Public Property Grid As Grids.Grid

#Region "Grid_Columns"

  ''' <summary>
  ''' Holds one GridColumn per shared property. The Grid receives GetType(Grid_Columns) instead of
  ''' column instances, so New assigns every property here before it constructs the Grid. Being
  ''' Shared, there is one set for the whole type rather than one per Fields instance.
  ''' </summary>
  Friend Structure Grid_Columns

    Public Shared Property COLUMN_ISVALID As Grids.GridColumn
    Public Shared Property COLUMN_HASCHANGED As Grids.GridColumn
    Public Shared Property COLUMN_ISDELETED As Grids.GridColumn
    Public Shared Property COLUMN_ERRORFLAG As Grids.GridColumn
    Public Shared Property COLUMN_ERRORBUTTON As Grids.GridColumn
    Public Shared Property COLUMN_ERRORTEXT As Grids.GridColumn
    Public Shared Property TaxDividendID As Grids.GridColumn
    Public Shared Property TaxReturnID As Grids.GridColumn
    Public Shared Property TrafficLightID As Grids.GridColumn
    Public Shared Property PayerName As Grids.GridColumn
    Public Shared Property TSJTypeName As Grids.GridColumn
    Public Shared Property CountryName As Grids.GridColumn
    Public Shared Property PreSeparator116413 As Grids.GridColumn
    Public Shared Property CurrencyCode As Grids.GridColumn
    Public Shared Property DividendAmt As Grids.GridColumn
    Public Shared Property TaxAmt As Grids.GridColumn
    Public Shared Property PostSeparator116408 As Grids.GridColumn
    Public Shared Property ExchangeRateText As Grids.GridColumn
    Public Shared Property USDDividendAmt As Grids.GridColumn
    Public Shared Property USDTaxAmt As Grids.GridColumn
    Public Shared Property PreSeparator122540 As Grids.GridColumn
    Public Shared Property QuestionStatusName As Grids.GridColumn
    ''' <summary>
    ''' This property name differs from the column name string given in New
    ''' (GRID_EDITTAXDIVIDEND_NONUSBUTTON). Code that looks up the column by name must use that
    ''' string.
    ''' </summary>
    Public Shared Property EditTaxDividend_NonUSButton As Grids.GridColumn

  End Structure

#End Region

#End Region

#End Region

#Region " New "

  ''' <summary>
  ''' Creates the controls in a fixed order: header labels, main buttons, the Add button, then the
  ''' combo box and its label. After those come every Grid_Columns property and, last, the Grid,
  ''' which is built only once all its columns exist.
  ''' </summary>
  Public Sub New(configuration As Configuration)
    _cfg = configuration

    ' The title caption is fixed here. The subtitle below gets only a font and colour and has no
    ' caption set in this class.
    HeaderPanelTitleLabel = New Label With {
        .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False),
        .ForeColor = Color.White,
        .Caption = "Non-US Dividend Income"
    }

    HeaderPanelSubTitleLabel = New Label With {
        .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12, False, False),
        .ForeColor = Color.Yellow
    }

    ' Close has no security group and is not a data action, unlike Save and Add. The ampersand in
    ' each caption marks the letter used as the access key.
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
    ' Ties Save to the "TDO Submissions" group. The same group name is repeated as a literal on
    ' the Add button, combo box, label, data columns and Grid, so renaming it means changing every
    ' occurrence.
    MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"


    ' Add is 23 high like the combo box, while the two main buttons are 29.
    Main_AddTaxDividend_NonUSButton = New Buttons.Button With {
      .Caption = "&Add Dividend Income",
      .Name = "AddTaxDividend_NonUS",
      .Height = 23,
      .IsDataAction = True
    }
    Main_AddTaxDividend_NonUSButton.ControlPermissions.SecurityGroup = "TDO Submissions"

    NonUSDividendYNAnswerIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {
      .Name = "NonUSDividendYNAnswerIDComboBox",
      .Height = 23
    }
    NonUSDividendYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
    ' Besides the group, the combo box gets a design permission of EnabledAndReadOnly, the same
    ' permission type the Grid and its edit-button column use.
    NonUSDividendYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.EnabledAndReadOnly

    NonUSDividendYNAnswerIDComboBox_Label = New Label With {
      .Caption = "Non-US Dividend Income?:"
    }
    ' The label shares the combo box's security group but gets no design permission type of its
    ' own.
    NonUSDividendYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

#Region "Grid"

    ' The six COLUMN_ bookkeeping columns are String columns with no caption, permission None and
    ' no security group. COLUMN_ERRORBUTTON differs from the rest by pinning Left and passing 21
    ' as its fourth argument.
    Grid_Columns.COLUMN_ISVALID = New Grids.GridColumn("COLUMN_ISVALID", Grids.ColumnType.String, Nothing, Nothing,
        Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.None,
        False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing,
        ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.COLUMN_HASCHANGED = New Grids.GridColumn("COLUMN_HASCHANGED", Grids.ColumnType.String, Nothing, Nothing,
        Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.None,
        False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing,
        ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.COLUMN_ISDELETED = New Grids.GridColumn("COLUMN_ISDELETED", Grids.ColumnType.String, Nothing, Nothing,
        Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.None,
        False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing,
        ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

    Grid_Columns.COLUMN_ERRORFLAG = New Grids.GridColumn("COLUMN_ERRORFLAG", Grids.ColumnType.String, Nothing, Nothing,
        Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.None,
        False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing,
        ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

    'COLUMN_ERRORBUTTON
    Grid_Columns.COLUMN_ERRORBUTTON = New Grids.GridColumn("COLUMN_ERRORBUTTON", Grids.ColumnType.String, Nothing, 21,
        Telerik.WinControls.UI.PinnedColumnPosition.Left, RalnoRo.WinForms.Security.PermissionType.None,
        False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing,
        ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

    'COLUMN_ERRORTEXT
    Grid_Columns.COLUMN_ERRORTEXT = New Grids.GridColumn("COLUMN_ERRORTEXT", Grids.ColumnType.String, Nothing, Nothing,
        Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.None,
        False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing,
        ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

    ' TaxDividendID, TaxReturnID and TrafficLightID are Decimal columns with no caption and
    ' permission None. That matches the bookkeeping columns rather than the captioned data columns
    ' that follow.
    Grid_Columns.TaxDividendID = New Grids.GridColumn(Silos.TaxDividend_NonUSList.Fields.TAXDIVIDENDID, Grids.ColumnType.Decimal, Nothing, Nothing,
        Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.None,
        False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing,
        ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.TaxReturnID = New Grids.GridColumn(Silos.TaxDividend_NonUSList.Fields.TAXRETURNID, Grids.ColumnType.Decimal, Nothing, Nothing,
        Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.None,
        False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing,
        ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.TrafficLightID = New Grids.GridColumn(Silos.TaxDividend_NonUSList.Fields.TRAFFICLIGHTID, Grids.ColumnType.Decimal, Nothing, Nothing,
        Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.None,
        False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing,
        ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' Captioned data columns take their names from the Silos.TaxDividend_NonUSList.Fields
    ' constants and are ReadOnly with the shared group. Numbers in the eleventh argument (100, 25,
    ' 50, 3, 79, 20) appear only on String data columns; Decimal columns pass Nothing there.
    Grid_Columns.PayerName = New Grids.GridColumn(Silos.TaxDividend_NonUSList.Fields.PAYERNAME, Grids.ColumnType.String, "Payer", Nothing,
        Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly,
        False, False, False, False, 100, Nothing, Nothing, "TDO Submissions", Grids.ColumnSummaryType.None, Nothing, False, Nothing,
        ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.TSJTypeName = New Grids.GridColumn(Silos.TaxDividend_NonUSList.Fields.TSJTYPENAME, Grids.ColumnType.String, "Recipient", Nothing,
        Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly,
        False, False, False, False, 25, Nothing, Nothing, "TDO Submissions", Grids.ColumnSummaryType.None, Nothing, False, Nothing,
        ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.CountryName = New Grids.GridColumn(Silos.TaxDividend_NonUSList.Fields.COUNTRYNAME, Grids.ColumnType.String, "Country", Nothing,
        Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly,
        False, False, False, False, 50, Nothing, Nothing, "TDO Submissions", Grids.ColumnSummaryType.None, Nothing, False, Nothing,
        ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

    ' Separator columns pass ColumnType.Separator and 5 as the fourth argument, with no field name
    ' from the list and no security group.
    Grid_Columns.PreSeparator116413 = New Grids.GridColumn("PreSeparator116413", Grids.ColumnType.Separator, Nothing, 5,
        Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly,
        False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing,
        ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' This String column is right-aligned like the amount columns declared after it, while every
    ' other String column is aligned MiddleLeft.
    Grid_Columns.CurrencyCode = New Grids.GridColumn(Silos.TaxDividend_NonUSList.Fields.CURRENCYCODE, Grids.ColumnType.String, "", Nothing,
        Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly,
        False, False, False, False, 3, Nothing, Nothing, "TDO Submissions", Grids.ColumnSummaryType.None, Nothing, False, Nothing,
        ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' Amounts use the pattern "#####,###,###,###,##0.00" and "n2", both giving two decimals with
    ' group separators. In a culture with comma grouping and a dot decimal, 1234.5 shows as
    ' "1,234.50", and 0 shows as "0.00" because of the zero placeholders. The vbCrLf puts a line
    ' break inside the header text.
    Grid_Columns.DividendAmt = New Grids.GridColumn(Silos.TaxDividend_NonUSList.Fields.DIVIDENDAMT, Grids.ColumnType.Decimal, "Dividend" & vbCrLf & "Amt", 90,
        Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly,
        False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", Grids.ColumnSummaryType.None, Nothing, False, Nothing,
        ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)
    Grid_Columns.TaxAmt = New Grids.GridColumn(Silos.TaxDividend_NonUSList.Fields.TAXAMT, Grids.ColumnType.Decimal, "Tax" & vbCrLf & "Withheld", 90,
        Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly,
        False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", Grids.ColumnSummaryType.None, Nothing, False, Nothing,
        ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)
    Grid_Columns.PostSeparator116408 = New Grids.GridColumn("PostSeparator116408", Grids.ColumnType.Separator, Nothing, 5,
        Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly,
        False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing,
        ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' Exchange rate is kept as a String column, so it gets no numeric format and no summary.
    Grid_Columns.ExchangeRateText = New Grids.GridColumn(Silos.TaxDividend_NonUSList.Fields.EXCHANGERATETEXT, Grids.ColumnType.String, "Exchange" & vbCrLf & "Rate", Nothing,
        Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly,
        False, False, False, False, 79, Nothing, Nothing, "TDO Submissions", Grids.ColumnSummaryType.None, Nothing, False, Nothing,
        ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' Only the two USD amount columns request ColumnSummaryType.Sum, using the same pattern for
    ' the total. For example, rows of 100 and 250.5 give a total shown as "350.50". The
    ' foreign-currency DividendAmt and TaxAmt columns pass ColumnSummaryType.None.
    Grid_Columns.USDDividendAmt = New Grids.GridColumn(Silos.TaxDividend_NonUSList.Fields.USDDIVIDENDAMT, Grids.ColumnType.Decimal, "USD" & vbCrLf & "Dividend Amt", 90,
        Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly,
        False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", Grids.ColumnSummaryType.Sum, "#####,###,###,###,##0.00", False, Nothing,
        ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)
    Grid_Columns.USDTaxAmt = New Grids.GridColumn(Silos.TaxDividend_NonUSList.Fields.USDTAXAMT, Grids.ColumnType.Decimal, "USD" & vbCrLf & "Tax Withheld", 90,
        Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly,
        False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", Grids.ColumnSummaryType.Sum, "#####,###,###,###,##0.00", False, Nothing,
        ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)

    ' The separator, Status and edit-button columns are pinned Right, which in the Telerik grid
    ' keeps them visible at the right edge while the other columns scroll horizontally.
    Grid_Columns.PreSeparator122540 = New Grids.GridColumn("PreSeparator122540", Grids.ColumnType.Separator, Nothing, 5,
        Telerik.WinControls.UI.PinnedColumnPosition.Right, RalnoRo.WinForms.Security.PermissionType.ReadOnly,
        False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing,
        ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.QuestionStatusName = New Grids.GridColumn(Silos.TaxDividend_NonUSList.Fields.QUESTIONSTATUSNAME, Grids.ColumnType.String, "Status", Nothing,
        Telerik.WinControls.UI.PinnedColumnPosition.Right, RalnoRo.WinForms.Security.PermissionType.ReadOnly,
        False, False, False, False, 20, Nothing, Nothing, "TDO Submissions", Grids.ColumnSummaryType.None, Nothing, False, Nothing,
        ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' Only this column passes True as the first of the four Boolean arguments, and only it has the
    ' Button type. Its ">>" caption and EnabledAndReadOnly permission also set it apart from the
    ' ReadOnly data columns.
    Grid_Columns.EditTaxDividend_NonUSButton = New Grids.GridColumn("GRID_EDITTAXDIVIDEND_NONUSBUTTON", Grids.ColumnType.Button, ">>", 29,
        Telerik.WinControls.UI.PinnedColumnPosition.Right, RalnoRo.WinForms.Security.PermissionType.EnabledAndReadOnly,
        True, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", Grids.ColumnSummaryType.None, Nothing, False, Nothing,
        ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' Builds the Grid from the column structure's type and passes the TAXDIVIDENDID field name,
    ' the same name the TaxDividendID column was created with. It shares the "TDO Submissions"
    ' group and the EnabledAndReadOnly permission with the combo box.
    Me.Grid = New Grids.Grid("Grid",
      GetType(Grid_Columns),
      Silos.TaxDividend_NonUSList.Fields.TAXDIVIDENDID,
      RalnoRo.WinForms.Security.PermissionType.EnabledAndReadOnly,
      False,
      False,
      True,
      False,
      False,
      False,
      "TDO Submissions",
      False,
      Nothing,
      Nothing,
      Nothing,
      False,
      True
    )

#End Region

  End Sub

#End Region

End Class

End Namespace
