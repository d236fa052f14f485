' Builds the controls for an editor screen that lists non-US payments or benefits on a tax return,
' and exposes them through IFields. The constructor creates the header labels, the Close, Save and
' Add buttons, a combo box with its label, and a grid. The grid columns are first stored in shared
' properties of the nested Grid_Columns structure, and only then is the grid created from that
' type, keyed on the benefit ID field. Because those column properties are Shared, each new Fields
' instance replaces the columns seen by every other instance. Most controls and columns are tied
' to the "TDO Submissions" security group.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Grids
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Silos
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.Buttons


Namespace TaxReturn_NonUSUnemploymentBenefit.Editor

    Public Class Fields

        Implements IFields

        Private ReadOnly _cfg As Configuration

#Region " Vars "

        ''' <summary>
        ''' The order of steps matters here: every Grid_Columns property is assigned before the Grid
        ''' is created. This is because the Grid only receives GetType(Grid_Columns), so whatever it
        ''' reads from that type must already be set.
        ''' </summary>
        Public Sub New(ByVal configuration As Configuration)
            _cfg = configuration

            HeaderPanelTitleLabel = New Labels.Label() With {
                .Font = StyleHelper.GetFont(14, False, False),
                .ForeColor = System.Drawing.Color.White,
                .Caption = "Non-US Payments or Benefits"
            }
            ' This constructor gives the subtitle only a font and a color, with no caption.
            HeaderPanelSubTitleLabel = New Labels.Label() With {
                .Font = StyleHelper.GetFont(12, False, False),
                .ForeColor = System.Drawing.Color.Yellow
            }

            ' Unlike the Save button, this one gets a Name. Its caption reads Close even though
            ' its name is CancelButton. In the captions, the ampersand marks the mnemonic letter
            ' in the usual WinForms way.
            MainCancelButton = New Buttons.Button() With {
                .Name = "CancelButton",
                .Caption = "&Close",
                .Height = 29,
                .DefaultTabStop = False
            }
            ' Save is flagged IsDataAction like the Add button, while Close is not. Both main
            ' buttons set DefaultTabStop to False.
            MainSaveButton = New Buttons.Button() With {
                .IsDataAction = True,
                .Caption = "&Save",
                .Height = 29,
                .DefaultTabStop = False
            }
            MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' The Add button is 23 high, the same as the combo box, while the two main buttons are
            ' 29.
            Main_AddTaxUnemploymentBenefitButton = New Buttons.Button() With {
                .Caption = "&Add Payment or Benefit",
                .Name = "AddTaxUnemploymentBenefit",
                .Height = 23,
                .IsDataAction = True
            }
            Main_AddTaxUnemploymentBenefitButton.ControlPermissions.SecurityGroup = "TDO Submissions"

            NonUSUnemploymentBenefitYNAnswerIDComboBox = New ComboBoxes.ComboBox() With {
                .Name = "NonUSUnemploymentBenefitYNAnswerIDComboBox",
                .Height = 23
            }
            NonUSUnemploymentBenefitYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            ' Of all the controls, only the combo box also sets DesignPermissionType, here to
            ' Writable, on top of its security group.
            NonUSUnemploymentBenefitYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Writable

            NonUSUnemploymentBenefitYNAnswerIDComboBox_Label = New Labels.Label() With {
                .Caption = "Non-US Payments or Benefits?:"
            }
            NonUSUnemploymentBenefitYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' These six bookkeeping columns get only a name and the Label type, with no caption,
            ' permission or group. The exception is the error button column, which is pinned left
            ' at width 21.
            Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Label)
            Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Label)
            Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Label)
            Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Label)
            Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Label,
                                                             pinnedColumnPosition:=Telerik.WinControls.UI.PinnedColumnPosition.Left, width:=21)
            Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Label)

            ' The two ID columns are Numeric and pass no caption, permission or security group,
            ' unlike the display columns below.
            Grid_Columns.TaxReturnID = New GridColumn(TaxUnemploymentBenefit_List.Fields.TAXRETURNID, ColumnType.Numeric)

            Grid_Columns.TaxUnemploymentBenefitID = New GridColumn(TaxUnemploymentBenefit_List.Fields.TAXUNEMPLOYMENTBENEFITID, ColumnType.Numeric)
            ' The display columns use positional arguments. Each passes a caption, Readable
            ' permission and a number in the same later slot (25, 58, 50, 3 for these four).
            Grid_Columns.TSJTypeName = New GridColumn(TaxUnemploymentBenefit_List.Fields.TSJTYPENAME, ColumnType.Label,
                                                      "Payment or Benefit Recipient", , ,
                                                      PermissionType.Readable, , , , , 25,
                                                      securityGroup:="TDO Submissions")
            Grid_Columns.CompositeBenefitTypeName = New GridColumn(TaxUnemploymentBenefit_List.Fields.COMPOSITEBENEFITTYPENAME, ColumnType.Label,
                                                                   "Benefit" & vbCrLf & "Type", , ,
                                                                   PermissionType.Readable, , , , , 58,
                                                                   securityGroup:="TDO Submissions")
            Grid_Columns.CountryName = New GridColumn(TaxUnemploymentBenefit_List.Fields.COUNTRYNAME, ColumnType.Label,
                                                      "Country", , ,
                                                      PermissionType.Readable, , , , , 50,
                                                      securityGroup:="TDO Submissions")
            ' The currency column has a blank header and is right-aligned, the same as the amount
            ' column.
            Grid_Columns.CurrencyCode = New GridColumn(TaxUnemploymentBenefit_List.Fields.CURRENCYCODE, ColumnType.Label,
                                                       "", , ,
                                                       PermissionType.Readable, , , , , 3,
                                                       HorizontalAlignment:=System.Drawing.ContentAlignment.MiddleRight,
                                                       securityGroup:="TDO Submissions")
            ' The format string groups thousands and keeps two decimals. For example, 1234567.5
            ' shows as 1,234,567.50 and 0.5 as 0.50 under a culture that uses comma grouping. The
            ' input mask "n2" also uses two decimals.
            Grid_Columns.BenefitAmt = New GridColumn(TaxUnemploymentBenefit_List.Fields.BENEFITAMT, ColumnType.Numeric,
                                                     "Amount",
                                                     90, ,
                                                     PermissionType.Readable,
                                                     HorizontalAlignment:=System.Drawing.ContentAlignment.MiddleRight,
                                                     securityGroup:="TDO Submissions",
                                                     Format:="#####,###,###,###,##0.00", InputMaskString:="n2")
            ' The edit column is the only Button column and the only one passed Writable. It is
            ' pinned to the right and has ">>" as its caption.
            Grid_Columns.EditTaxUnemploymentBenefitButton = New GridColumn("GRID_EDITTAXUNEMPLOYMENTBENEFITBUTTON", ColumnType.Button,
                                                                           ">>", 29, Telerik.WinControls.UI.PinnedColumnPosition.Right,
                                                                           PermissionType.Writable, True,
                                                                           securityGroup:="TDO Submissions")

            ' The grid is keyed on the TAXUNEMPLOYMENTBENEFITID field name and tied to the same
            ' security group. The many positional flags after the permission are passed as shown.
            Grid = New Grids.Grid("Grid", GetType(Grid_Columns),
                                  TaxUnemploymentBenefit_List.Fields.TAXUNEMPLOYMENTBENEFITID,
                                  PermissionType.Writable, False, False, False, False, False, False,
                                  "TDO Submissions", False, Nothing, Nothing, Nothing, False, True)
        End Sub

        ''' <summary>
        ''' The constructor assigns the title and subtitle labels, but not HeaderPanelUserInfoLabel,
        ''' so that one stays Nothing in this file.
        ''' </summary>
        Public Overloads Property HeaderPanelTitleLabel As Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
        Public Overloads Property HeaderPanelSubTitleLabel As Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
        Public Overloads Property HeaderPanelUserInfoLabel As Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel

        ''' <summary>
        ''' AppScreenID is the only state property given a fixed non-Nothing default.
        ''' </summary>
        Public Overloads Property AppScreenID As Integer? = 4917

        Public Overloads Property MainSaveButton As Buttons.Button
        Public Overloads Property MainCancelButton As Buttons.Button
        Public Overloads Property Main_AddTaxUnemploymentBenefitButton As Buttons.Button
        ''' <summary>
        ''' The state properties below are nullable and start as Nothing, and nothing in this file
        ''' assigns them. For the Boolean? ones, Nothing therefore stays distinct from False.
        ''' </summary>
        Public Overloads Property ClientID As Integer? = Nothing
        Public Overloads Property HasTaxUnemploymentBenefit As Boolean? = Nothing
        Public Overloads Property IsNotValidNationality As Boolean? = Nothing
        Public Overloads Property TaxReturnID As Integer? = Nothing
        Public Overloads Property TaxReturnStatusID_IsFinal As Boolean? = Nothing
        Public Overloads Property NonUSUnemploymentBenefitYNAnswerIDComboBox_Label As Labels.Label
        Public Overloads Property NonUSUnemploymentBenefitYNAnswerIDComboBox As ComboBoxes.ComboBox

#End Region ' Vars

#Region " Grid "

        ''' <summary>
        ''' The grid is assigned last in the constructor, after its column definitions exist.
        ''' </summary>
        Public Overloads Property Grid As Grids.Grid

        ''' <summary>
        ''' The structure is never instantiated here and serves only as a type holding shared column
        ''' properties. The grid receives this type, so changing a property name or adding a column
        ''' here changes what the grid is built from.
        ''' </summary>
        Friend Structure Grid_Columns

            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn

            Public Shared Property TaxReturnID As GridColumn

            ''' <summary>
            ''' TaxUnemploymentBenefitID is the column whose field name is also passed as the grid's
            ''' key.
            ''' </summary>
            Public Shared Property TaxUnemploymentBenefitID As GridColumn
            Public Shared Property TSJTypeName As GridColumn
            Public Shared Property CompositeBenefitTypeName As GridColumn
            Public Shared Property CountryName As GridColumn
            Public Shared Property CurrencyCode As GridColumn
            Public Shared Property BenefitAmt As GridColumn
            ''' <summary>
            ''' The edit button column is the last entry and is the only one without a field from
            ''' TaxUnemploymentBenefit_List.
            ''' </summary>
            Public Shared Property EditTaxUnemploymentBenefitButton As GridColumn
        End Structure

#End Region ' Grid

    End Class

End Namespace
