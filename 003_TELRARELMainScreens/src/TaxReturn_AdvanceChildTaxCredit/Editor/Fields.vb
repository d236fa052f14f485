' Builds, in one constructor, the header labels, buttons, answer combo box and tax-credit grid for
' this editor screen, and exposes them with nullable context values as properties. The buttons,
' the combo box and its label, the visible data columns and the grid all share one security group.
' The combo box and the edit-button column ask for write access, while the date and amount columns
' are read-only. Column definitions are shared properties of Grid_Columns, filled in before the
' Grid is given that type, so each new Fields instance replaces the same shared columns.
Imports System.Configuration
Imports TELRAREL.Common
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.Panels
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Helpers.StyleHelper
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition

Namespace TaxReturn_AdvanceChildTaxCredit.Editor

Public Class Fields
    Implements IFields

#Region " PROPERTIES "

    ''' <summary>
    ''' Set once from the constructor argument and read-only afterwards.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

    ''' <summary>
    ''' Each new instance starts with 4824; being nullable, it can later be cleared to Nothing.
    ''' </summary>
    Public Property AppScreenID As Int32? = 4824
    Public Property MainSaveButton As Button
    Public Property MainCancelButton As Button
    Public Property Main_AddTaxAdvanceChildTaxCreditButton As Button

    '==================================================
    'Context Properties
    '==================================================
    Public Property ClientID As Int32? = Nothing
    ''' <summary>
    ''' The constructor sets none of these context values, so Nothing means a value has not been
    ''' supplied yet.
    ''' </summary>
    Public Property HasTaxAdvanceChildTaxCredit As Boolean? = Nothing
    Public Property IsNotValidNationality As Boolean? = Nothing
    Public Property TaxReturnID As Int32? = Nothing
    Public Property TaxReturnStatusID_IsFinal As Boolean? = Nothing
    Public Property VersionNo As Int32? = Nothing

    'AdvanceChildTaxCreditYNAnswerIDComboBox
    Public Property AdvanceChildTaxCreditYNAnswerIDComboBox_Label As Label
    Public Property AdvanceChildTaxCreditYNAnswerIDComboBox As ComboBox

    '==================================================
    'Grids
    '==================================================
    Friend Structure Grid_Columns

        ''' <summary>
        ''' Shared, not per instance: constructing a second Fields overwrites every column here for
        ''' all users of the structure.
        ''' </summary>
        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn

        ''' <summary>
        ''' The error button column is pinned left and the edit button column is pinned right; every
        ''' other column is unpinned.
        ''' </summary>
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn

        ''' <summary>
        ''' Data columns take their names from the silo field constants, while the bookkeeping and
        ''' button columns use literal names.
        ''' </summary>
        Public Shared Property TaxAdvanceChildTaxCreditID As GridColumn

        Public Shared Property TaxReturnID As GridColumn

        Public Shared Property CreditDate As GridColumn
        Public Shared Property CreditAmt As GridColumn

        Public Shared Property EditTaxAdvanceChildTaxCreditButton As GridColumn

    End Structure

    Public Property Grid As Grid

#End Region

#Region " CONSTRUCTOR "

    ''' <summary>
    ''' Controls are created first, then the shared grid columns, and the Grid last, so the columns
    ''' are already assigned when the Grid receives the Grid_Columns type.
    ''' </summary>
    Public Sub New(ByVal Configuration As Configuration)

        _cfg = Configuration

        With Me

            ' The title gets a fixed caption at size 14; the subtitle is styled at size 12 but
            ' gets no caption here.
            .HeaderPanelTitleLabel = New Label() With {
                .Font = GetFont(14, False, False),
                .ForeColor = Color.White,
                .Caption = "Advance Child Tax Credits"
            }

            .HeaderPanelSubTitleLabel = New Label() With {
                .Font = GetFont(12, False, False),
                .ForeColor = Color.Yellow
            }

            .MainCancelButton = New Button() With {
                .Name = "CancelButton",
                .Caption = "&Close",
                .Height = 29,
                .DefaultTabStop = False
            }

            ' Marked as a data action and placed under the security group on the next line, like
            ' the add button.
            .MainSaveButton = New Button() With {
                .IsDataAction = True,
                .Caption = "&Save",
                .Height = 29,
                .DefaultTabStop = False
            }

            .MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"

            .Main_AddTaxAdvanceChildTaxCreditButton = New Button() With {
                .Caption = "&Add Tax Credit",
                .Name = "AddTaxAdvanceChildTaxCredit",
                .Height = 23,
                .IsDataAction = True
            }
            .Main_AddTaxAdvanceChildTaxCreditButton.ControlPermissions.SecurityGroup = "TDO Submissions"

            .AdvanceChildTaxCreditYNAnswerIDComboBox = New ComboBox() With {
                .Name = "AdvanceChildTaxCreditYNAnswerIDComboBox",
                .Height = 23
            }
            .AdvanceChildTaxCreditYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            ' Of the controls built here, only the combo box also sets a design permission type,
            ' and it asks for write access.
            .AdvanceChildTaxCreditYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.WriteAccess


            .AdvanceChildTaxCreditYNAnswerIDComboBox_Label = New Label() With {
                .Caption = "Advance Child Tax Credit?:"
            }
            .AdvanceChildTaxCreditYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' Bookkeeping columns get no caption and PermissionType.None, unlike the captioned
            ' date and amount columns.
            Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Character, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None)
            Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Character, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None)
            Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Character, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None)
            Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Character, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None)

            Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Character, Nothing, 21, PinnedColumnPosition.Left, PermissionType.None)
            Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Character, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None)

            Grid_Columns.TaxAdvanceChildTaxCreditID = New GridColumn(DAL.Silos.TaxAdvanceChildTaxCredit_List.Fields.TAXADVANCECHILDTAXCREDITID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None)

            Grid_Columns.TaxReturnID = New GridColumn(DAL.Silos.TaxAdvanceChildTaxCredit_List.Fields.TAXRETURNID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None)

            ' The date column is Character typed and uses the format "dd MMM yyyy" both at run
            ' time and in the designer.
            Grid_Columns.CreditDate = New GridColumn(DAL.Silos.TaxAdvanceChildTaxCredit_List.Fields.CREDITDATE, ColumnType.Character, "Date Received", 90, PinnedColumnPosition.None, PermissionType.ReadOnly, SecurityGroup:="TDO Submissions", TextAlign:=ContentAlignment.MiddleCenter, VisibleFormatInDesigner:="dd MMM yyyy", VisibleFormat:="dd MMM yyyy")
            ' The "n2" format shows two decimals with group separators, so 1234.5 appears as
            ' 1,234.50 in an en-US culture.
            Grid_Columns.CreditAmt = New GridColumn(DAL.Silos.TaxAdvanceChildTaxCredit_List.Fields.CREDITAMT, ColumnType.Numeric, "Amount Received (USD)", 90, PinnedColumnPosition.None, PermissionType.ReadOnly, SecurityGroup:="TDO Submissions", TextAlign:=ContentAlignment.MiddleRight, VisibleFormatInDesigner:="#####,###,###,###,##0.00", VisibleFormat:="n2")

            ' Set as the double-click column and given WriteAccess, unlike the read-only data
            ' columns.
            Grid_Columns.EditTaxAdvanceChildTaxCreditButton = New GridColumn("GRID_EDITTAXADVANCECHILDTAXCREDITBUTTON", ColumnType.Button, ">>", 29, PinnedColumnPosition.Right, PermissionType.WriteAccess, IsDoubleClickColumn:=True, SecurityGroup:="TDO Submissions")

            'Temp ID to overcome silo issue with duplicate field names
            .Grid = New Grid("Grid", GetType(Grid_Columns), DAL.Silos.TaxAdvanceChildTaxCredit_List.Fields.TAXADVANCECHILDTAXCREDITID, PermissionType.WriteAccess, SecurityGroup:="TDO Submissions")

        End With

    End Sub

#End Region

End Class

End Namespace
