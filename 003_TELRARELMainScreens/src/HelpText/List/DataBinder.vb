Option Explicit On
Option Infer Off
Option Strict On

Imports TELRAREL.Common
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings

Namespace HelpText.List
''' <summary>
''' Loads the screen filter and the help caption grid, and merges back rows that failed an earlier
''' save.
''' </summary>
Public Class DataBinder

#Region " Props, fields, ctor "

    Private ReadOnly _cfg As Configuration

    Private _IsDirty As Boolean = False
    Public Property IsDirty As Boolean
        Get
            Return _IsDirty
        End Get
        Set(value As Boolean)
            _IsDirty = value
        End Set
    End Property

    Public Sub New(configuration As Configuration)
        _cfg = configuration
    End Sub

#End Region

#Region " Refresh Data: Grid, etc "

    Public Sub Refresh_Grid()

        Dim fields As Fields = _cfg.Fields

        Try

            '*** call data provider proc and get output data
            '*** proc may need parameters specified depending on the data required -
            '*** eg. a selected dropdown value
            Grid_DATA.CacheItem = Helpers.RENNONOR.DataLayer.HelpText_All.Get(
            ScreenID:=fields.ScreenIDFilterComboBox.SelectedValue,
            HasText:=fields.HasHelpTextFilterCheckBox.IsChecked.Value)

            '*** return value check
            If Not Grid_DATA.CacheItem.Success Then
                ' Caught below and passed to SetAbortAndClose with the cache item's parameter and
                ' user message text.
                Throw New Structures.ScreenDataException(Grid_DATA.CacheItem)
            End If

            '*** set runtime permission type
            fields.Grid.ControlPermissions.RuntimePermissionType = PermissionType.Editable

            '*** cacheitem's data table for adding columns and
            '*** adjusting to suit req'd display
            Dim dsDisplay As DataTable = Grid_DATA.CacheItem.Data

            '*** add grid's local columns
            dsDisplay.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
            ' Values are copied into rows by position through ItemArray, so the error table must
            ' hold these local columns in this order after the fetched columns. Fetched rows start
            ' valid, not deleted, unchanged and error free.
            dsDisplay.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            dsDisplay.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            dsDisplay.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            dsDisplay.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

            '*** check for row errors
            If fields.Grid.ErrorData IsNot Nothing Then
                Dim syncErrors As New System.Collections.Generic.List(Of String)

                '*** loop through the errors table and update the data table,
                '*** adding new rows
                For Each row As DataRow In fields.Grid.ErrorData.Rows

                    ' The ID is null only for rows added on the grid but not yet saved, so those
                    ' rows can't be matched against the fetched data.
                    Dim RowID As Integer? = row.Field(Of Integer?)(Fields.Grid_Columns.CaptionID.ColumnName)
                    '*** RowID is null when adding a new row (hasn't yet been saved to the DB)
                    If RowID IsNot Nothing Then
                        '*** if row no longer exists in data table
                        If dsDisplay.Rows.Cast(Of DataRow).Where(Function(row1) If(row1.Field(Of Integer?)(Fields.Grid_Columns.CaptionID.ColumnName) = RowID, False)).Select(Function(row2) row2).Any = False Then
                            '*** row was changed since being added to error table
                            Dim ErrText As String = row.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                            ' Each entry lists the caption ID and the part of the error text from
                            ' the first "*" onward.
                            syncErrors.Add($"{Fields.Grid_Columns.CaptionID.ColumnName}: {RowID}{vbNewLine}{If(ErrText.Substring(ErrText.IndexOf("*"c)) & vbNewLine, "")}")
                        Else
                            '*** update existing row with error column data
                            dsDisplay.Rows(dsDisplay.Rows.IndexOf(dsDisplay.Rows.Cast(Of DataRow).Where(Function(row1) If(row1.Field(Of Integer?)(Fields.Grid_Columns.CaptionID.ColumnName) = RowID, False)).Select(Function(row2) row2)(0))).ItemArray = row.ItemArray
                        End If
                    Else
                        '*** new row - add to top of data table
                        Dim dr As DataRow = dsDisplay.NewRow
                        ' Copied by position, like the update of a matched row, so the column
                        ' layout must match the display table.
                        dr.ItemArray = row.ItemArray
                        ' Unsaved rows go above the fetched rows.
                        dsDisplay.Rows.InsertAt(dr, 0)
                    End If
                Next row

                '*** warn user if rows with errors can no longer be mapped due to being out of sync with data table
                If syncErrors.Count > 0 Then
                    MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine}{vbNewLine}Rows affected:{vbNewLine}{vbNewLine}{String.Join(vbNewLine, syncErrors.ToArray)}", False)
                End If

                '*** control whether the error button column is enabled
                If fields.Grid.ErrorData.Rows.Count > syncErrors.Count Then
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
                Else
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Disabled
                End If
                '*** rows with errors are no longer "clean"
                fields.Grid.IsDirty = True

            Else
                '*** load grid with "clean data" from DB cache item
                Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Disabled
                ' Without error rows the grid shows only database data and starts clean.
                fields.Grid.IsDirty = False
            End If

            '*** clean up
            fields.Grid.ErrorData = Nothing
            ' Error data was cleared just before this, so a later refresh loads plain database
            ' data unless new errors are set.
            fields.Grid.RefreshGrid(dsDisplay)

            '*** apply grid ctrl. perms.
            fields.Grid.ControlPermissions.ApplyPermissionType()

        Catch ex As Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            '*** abort if reqd.
            If _cfg.IsAbortAndClose Then
                ' Runs after either handler, so any failure in the load ends in the screen's
                ' critical error handling.
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

    Public Sub RefreshMainFilters()

        Dim fields As Fields = _cfg.Fields

        '*** suppress events while the filter controls are set up
        WFSV.IsSuppressEvents = True
        Try

        '*** on screen init, clear the filter controls
        If _cfg.IsInitialised = False Then
            fields.ScreenIDFilterComboBox.SelectedValue = Nothing
            fields.HasHelpTextFilterCheckBox.IsChecked = False
        End If

        '*** get ddl data for the screen filter
        FILTER_PANEL_DATA.ScreenID_CACHEITEM = Helpers.RENNONOR.DataLayer.DBScreen.Get()

        '*** return value check
        If Not FILTER_PANEL_DATA.ScreenID_CACHEITEM.Success Then
            ' There is no handler in this method, so the exception goes to the caller.
            Throw New Structures.ScreenDataException(FILTER_PANEL_DATA.ScreenID_CACHEITEM)
        End If

        fields.ScreenIDFilterComboBox.Initialize(
            FILTER_PANEL_DATA.ScreenID_CACHEITEM.Data,
            TELRAREL.Common.DAL.Silos.DBScreen.Fields.SCREENID,
            TELRAREL.Common.DAL.Silos.DBScreen.Fields.SCREENFULLCAPTION)

        '*** set filter default if not init and no spawn call value
        If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then
            ' On first load, Has Help Text starts unchecked unless the screen was opened with a
            ' spawn value.
            fields.HasHelpTextFilterCheckBox.IsChecked = False
        End If

        Finally
        '*** reset suppress events
        WFSV.IsSuppressEvents = False
        End Try

        '*** enable the filter button only if the filters are valid
        If _cfg.DataBinder.Filters_IsValid Then
            ' The filter button is usable only while at least one filter is set.
            fields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Editable
        Else
            fields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If

        fields = Nothing
    End Sub

#End Region

#Region "Filters"

    Public Function Filters_IsValid() As Boolean
        Dim fields As Fields = _cfg.Fields

        '*** Custom checks:
        '*** Call IsSelected first and exit if not selected.
        If Not Filters_IsSelected() Then Return False

        Return True

    End Function

    Public Function Filters_IsSelected() As Boolean

        Dim fields As Fields = _cfg.Fields

        '*** run the validation checking for mandatory input requirement
        fields.Filter_ValidationLabel.Caption = ""

        '*** Check that either a Screen is selected or the Has Help Text filter is checked
        If Not fields.ScreenIDFilterComboBox.SelectedValue.HasValue AndAlso
           Not fields.HasHelpTextFilterCheckBox.IsChecked.GetValueOrDefault() Then
            ' Passes if a screen is chosen or Has Help Text is checked. An unset check box counts
            ' as unchecked.
            fields.Filter_ValidationLabel.Caption = "Please select at least one filter"
            Return False
        End If

        Return True

    End Function

#End Region

End Class
End Namespace
