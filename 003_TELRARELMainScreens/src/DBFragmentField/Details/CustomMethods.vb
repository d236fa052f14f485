' Limits row insertion in two grids to users with the dev role, and makes each newly added row's
' key values the defaults for the next row added to the same grid. The constructor hooks the
' added-row handlers to the configuration's grid events.
Imports TELRAREL.Common
Imports TELRAREL.Common.Structures
Imports TELRAREL.Main.Enums
Imports TELRAREL.Main.[Sub].ConfigurationHelper
Imports RalnoRo.WinForms.Settings

Namespace DBFragmentField.Details
Public Class CustomMethods
    Inherits RalnoRo.WinForms.Base.CustomMethods

    Private ReadOnly _cfg As Configuration
    Friend Sub New(config As Configuration)
        MyBase.New()
        _cfg = config
        AddHandler _cfg.Fields.CCHTaxReturnFieldGrid.AddedRow, AddressOf CCHTaxReturnFieldGrid_AddedRow
        AddHandler _cfg.Fields.CCHTaxReturnWorksheetSectionGrid.AddedRow, AddressOf CCHTaxReturnWorksheetSectionGrid_AddedRow
    End Sub
#Region "IsInsertable"
    ''' <summary>
    ''' Any role other than dev blocks insertion.
    ''' </summary>
    Friend Function CCHTaxReturnFieldGrid_IsInsertable() As Boolean
        Return WFSV.CurrentUser.UserRoleID = EUserRole.dev
    End Function
    Friend Function CCHTaxReturnWorksheetSectionGrid_IsInsertable() As Boolean
        Return WFSV.CurrentUser.UserRoleID = EUserRole.dev
    End Function
#End Region
#Region "Added Row"
    Private Function CCHTaxReturnWorksheetSectionGrid_AddedRow(sender As Object, row As RalnoRo.WinForms.Controls.Grids.GridRow) As ICustomMethodResult
        With _cfg.Fields
            ' If the added row has FragmentID 7, the next new row starts with FragmentID 7.
            Fields.CCHTaxReturnWorksheetSectionGrid_Columns.FragmentID.DefaultValue = row.Value(Fields.CCHTaxReturnWorksheetSectionGrid_Columns.FragmentID)
            Return New CustomMethodSuccess
        End With
    End Function
    Private Function CCHTaxReturnFieldGrid_AddedRow(sender As Object, row As RalnoRo.WinForms.Controls.Grids.GridRow) As ICustomMethodResult
        With _cfg.Fields
            Fields.CCHTaxReturnFieldGrid_Columns.FragmentID.DefaultValue = row.Value(Fields.CCHTaxReturnFieldGrid_Columns.FragmentID)
            ' Both the fragment and the worksheet section carry forward to the next field row.
            Fields.CCHTaxReturnFieldGrid_Columns.TaxReturnWorksheetSectionID.DefaultValue = row.Value(Fields.CCHTaxReturnFieldGrid_Columns.TaxReturnWorksheetSectionID)
            Return New CustomMethodSuccess
        End With
    End Function
#End Region


End Class
End Namespace
