' Loads one tax return's capital gain property improvement data into the screen's fields, fills
' the property filter combo box, and builds the grid for the selected property. RefreshControls
' resets the fields on first load, calls LoadScreenData to place a single-row cache item in
' SCREENDATA, then copies three Boolean flags from it. RefreshTabFilters_MainTab fills the combo
' box whose SelectedValue Refresh_Grid then uses as its list key. Both of those refresh methods
' turn failures into an abort-and-close state on the shared configuration and report it through
' MainForm.ScreenCriticalError.
Imports TELRAREL.Common.Database
Imports RalnoRo.WinForms.Helpers
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Framework
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Security
Imports TELRAREL.Common.DAL.Silos
Imports RalnoRo.WinForms.Base

Namespace TaxReturn_CapitalGainPropertyImprovement.Editor

    Public Class DataBinder

        ''' <summary>
        ''' Shared screen configuration: every method reads or writes its Fields, and the
        ''' abort-and-close state is kept here too.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Set False on construction and again at the end of RefreshControls; nothing in this class
        ''' sets it True.
        ''' </summary>
        Public Property IsDirty() As Boolean = False

        Public Sub New(ByVal configuration As Configuration)

            _cfg = configuration
            Me.IsDirty = False

        End Sub

        Private Sub LoadScreenData()

            With _cfg.Fields

                ' With no TaxReturnID the cached screen data is cleared rather than loaded, and
                ' the TaxReturnID checks in RefreshControls keep it from being read.
                If .TaxReturnID IsNot Nothing Then

                    Dim ci As CacheItem = RENNONOR.DataLayer.TaxReturn_CapitalGainPropertyImprovement.Get(.TaxReturnID, Nothing)

                    ' A failed fetch and a result that is not exactly one row both raise
                    ' ScreenDataException with different flags; nothing in RefreshControls catches
                    ' them, so they pass on to its caller.
                    If ci.Success = False Then
                        Throw New ScreenDataException(ci, False, False)
                    End If

                    If ci.IsSingleRow = False Then
                        Throw New ScreenDataException(ci, True, False)
                    End If

                    ' The single row must also carry a TaxReturnID; a null key counts as a data
                    ' error, with the cache item's parameter text attached to the exception.
                    If ci.Data.Rows(0).Field(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxReturn_CapitalGainPropertyImprovement.Fields.TAXRETURNID) Is Nothing Then
                        Throw New ScreenDataException("An error occurred while filtering results for 'Main_TaxCapitalGainPropertyIDFilterComboBox': 'TaxReturnID' is NULL", False, True, Nothing, ci.ParameterText)
                    End If

                    SCREENDATA.CacheItem = ci

                Else

                    SCREENDATA.CacheItem = Nothing

                End If

            End With

        End Sub

        Public Sub RefreshControls()

            With _cfg.Fields

                ' Events are suppressed while fields are set in code, and the flag is cleared
                ' again on the early exit and after the flag copies below.
                WFSV.IsSuppressEvents = True

                ' Before initialisation the flags are reset to False and TaxReturnID comes from
                ' the spawn parameters; afterwards the existing TaxReturnID is kept, so a later
                ' refresh reloads the same return.
                If _cfg.IsInitialised = False Then

                    .HasTaxCapitalGainPropertyImprovement = False
                    .IsNotValidNationality = False
                    .TaxReturnID = Nothing
                    .TaxReturnStatusID_IsFinal = False
                    .TaxReturnID = _cfg.SpawnParameters.TaxReturnID

                End If

                LoadScreenData()

                ' If the configuration is already marked to abort and close, stop before reading
                ' the cache item.
                If _cfg.IsAbortAndClose Then
                    WFSV.IsSuppressEvents = False
                    Exit Sub
                End If

                ' Each flag is read only when a return is loaded, because SCREENDATA.CacheItem is
                ' Nothing otherwise; without a return the flags keep their earlier values.
                If .TaxReturnID IsNot Nothing Then

                    .HasTaxCapitalGainPropertyImprovement = SCREENDATA.CacheItem.
                    GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.TaxReturn_CapitalGainPropertyImprovement.Fields.HASTAXCAPITALGAINPROPERTYIMPROVEMENT, True)

                End If

                If .TaxReturnID IsNot Nothing Then

                    .IsNotValidNationality = SCREENDATA.CacheItem.
                    GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.TaxReturn_CapitalGainPropertyImprovement.Fields.ISNOTVALIDNATIONALITY, True)

                End If

                If .TaxReturnID IsNot Nothing Then

                    .TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.
                    GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.TaxReturn_CapitalGainPropertyImprovement.Fields.TAXRETURNSTATUSID_ISFINAL, True)

                End If

                WFSV.IsSuppressEvents = False

            End With

            ' Freshly loaded values are not user edits, so the dirty flag is cleared.
            Me.IsDirty = False

        End Sub

        Public Sub SetControlInitialValues()

        End Sub

        Public Sub Refresh_Grid()

            Try

                With _cfg.Fields

                    If .TaxReturnID IsNot Nothing Then

                        ' The list is fetched by the filter combo box's selected value, not by
                        ' TaxReturnID; TaxReturnID only decides whether the grid is shown at all.
                        Grid_DATA.CacheItem = RENNONOR.DataLayer.TaxCapitalGainPropertyImprovement_List.Get(.Main_TaxCapitalGainPropertyIDFilterComboBox.SelectedValue)

                        If Grid_DATA.CacheItem.Success = False Then
                            Throw New ScreenDataException(Grid_DATA.CacheItem, False, False)
                        End If

                        .Grid.ControlPermissions.RuntimePermissionType = PermissionType.ENABLED

                        Dim gridData As DataTable = Grid_DATA.CacheItem.Data

                        ' Five working columns are appended with defaults, so every fetched row
                        ' starts valid, not deleted, unchanged and error-free. ItemArray
                        ' assignment below copies by position, so ErrorData rows must share this
                        ' extended column layout.
                        gridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                        gridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                        gridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                        gridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                        gridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                        ' Rows held in the grid's ErrorData are merged into the fresh data: rows
                        ' with an ID replace the matching fetched row, and rows without an ID are
                        ' new and go on top.
                        If .Grid.ErrorData IsNot Nothing Then

                            Dim rowsNotUpdated As New List(Of String)

                            For Each errorRow As DataRow In .Grid.ErrorData.Rows

                                ' For example, an error row with ID 42 overwrites the fetched row
                                ' whose ID is 42; if no fetched row has ID 42, it is listed in the
                                ' message instead of shown.
                                Dim id As Integer? = errorRow.Field(Of Integer?)(Fields.Grid_Columns.TaxCapitalGainPropertyImprovementID.ColumnName)

                                If id IsNot Nothing Then

                                    'Update Existing Row

                                    Dim updatedRow = From row As DataRow In gridData.Rows
                                                     Where row.Field(Of Integer?)(Fields.Grid_Columns.TaxCapitalGainPropertyImprovementID.ColumnName) = id
                                                     Select row

                                    If updatedRow.Any = False Then

                                        'Row has been deleted
                                        Dim errorText As String = errorRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                        ' Each lost row adds one entry holding its ID and the
                                        ' error text from the first '*' onward.
                                        rowsNotUpdated.Add($"{Fields.Grid_Columns.TaxCapitalGainPropertyImprovementID.ColumnName}: {id}{ControlChars.NewLine}{errorText.Substring(errorText.IndexOf("*"c)) & ControlChars.NewLine}")

                                    Else

                                        'Merge Updated Row
                                        gridData.Rows(gridData.Rows.IndexOf(updatedRow(0))).ItemArray = errorRow.ItemArray

                                    End If

                                Else

                                    'Merge New Row

                                    Dim newRow As DataRow = gridData.NewRow
                                    newRow.ItemArray = errorRow.ItemArray
                                    ' Inserted at index 0 so new rows appear at the top of the
                                    ' grid.
                                    gridData.Rows.InsertAt(newRow, 0)

                                End If

                            Next

                            ' Alert the user that some rows have no longer been found

                            If rowsNotUpdated.Count > 0 Then
                                MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{ControlChars.NewLine}{ControlChars.NewLine}Rows affected:{ControlChars.NewLine}{ControlChars.NewLine}{String.Join(ControlChars.NewLine, rowsNotUpdated.ToArray)}", False)
                            End If

                            ' Determine if we show _all_ error rows, i.e. some rows were not merged in; if so then give the user the option

                            If .Grid.ErrorData.Rows.Count > rowsNotUpdated.Count Then
                                Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.READONLY
                            Else
                                Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.INVISIBLE
                            End If

                            ' Whenever ErrorData was present the grid is marked dirty, even if no
                            ' row could be merged.
                            .Grid.IsDirty = True

                        Else

                            ' There are no error rows so lose the "Show Error" button
                            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.INVISIBLE
                            .Grid.IsDirty = False

                        End If

                        ' ErrorData is used once: clearing it before RefreshGrid means the next
                        ' refresh shows only fetched data.
                        .Grid.ErrorData = Nothing
                        .Grid.RefreshGrid(gridData, Nothing)

                        .Grid.ControlPermissions.DesignPermissionType = PermissionType.ENABLED

                    Else

                        ' Without a tax return the grid is hidden.
                        .Grid.ControlPermissions.DesignPermissionType = PermissionType.INVISIBLE

                    End If

                    ' Applies whichever design permission was chosen above.
                    .Grid.ControlPermissions.ApplyPermissionType()

                End With

            Catch ex As ScreenDataException

                ' Exceptions are not rethrown; they mark the configuration to abort and close, and
                ' the Finally block reports that state, including any abort state already set
                ' before this call.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

            Finally

                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub

        Public Sub RefreshTabFilters_MainTab()

            Try

                With _cfg.Fields

                    ' On first load the selection is cleared so that the first item gets selected
                    ' below.
                    If Not _cfg.IsInitialised Then

                        .Main_TaxCapitalGainPropertyIDFilterComboBox.SelectedValue = Nothing

                    End If

                    ' The property list is fetched for the current TaxReturnID, which
                    ' RefreshControls sets on first load.
                    TAB_MAIN_FILTER_DATA.TaxCapitalGainPropertyID_CACHEITEM = RENNONOR.DataLayer.TaxCapitalGainProperty_SimpleList.Get(Nothing, .TaxReturnID, True, False, Nothing)

                    If TAB_MAIN_FILTER_DATA.TaxCapitalGainPropertyID_CACHEITEM.Success = False Then
                        Throw New ScreenDataException(TAB_MAIN_FILTER_DATA.TaxCapitalGainPropertyID_CACHEITEM, False, False)
                    End If

                    ' Events are suppressed only while the list is loaded; SelectFirstItem runs
                    ' after suppression is lifted.
                    WFSV.IsSuppressEvents = True

                    .Main_TaxCapitalGainPropertyIDFilterComboBox.Initialize(TAB_MAIN_FILTER_DATA.TaxCapitalGainPropertyID_CACHEITEM.Data,
                                            TaxCapitalGainProperty_SimpleList.Fields.TAXCAPITALGAINPROPERTYID,
                                            TaxCapitalGainProperty_SimpleList.Fields.TAXCAPITALGAINPROPERTYFULLNAME)
                    WFSV.IsSuppressEvents = False

                    ' A selection that survives Initialize is kept; only an empty selection falls
                    ' back to the first item.
                    If .Main_TaxCapitalGainPropertyIDFilterComboBox.SelectedValue Is Nothing Then

                        .Main_TaxCapitalGainPropertyIDFilterComboBox.SelectFirstItem()

                    End If

                End With

            Catch ex As ScreenDataException

                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

            Finally

                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub

        Public Function MainTabFilters_IsValid() As Boolean

            With _cfg.Fields

                ' Valid only when a property is selected, since Refresh_Grid uses that selection
                ' as its list key.
                If .Main_TaxCapitalGainPropertyIDFilterComboBox.SelectedValue Is Nothing Then Return False

            End With

            Return True

        End Function

    End Class

End Namespace
