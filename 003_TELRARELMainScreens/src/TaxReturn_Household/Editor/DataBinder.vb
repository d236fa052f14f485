Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Common
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Dialogs
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interface
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Models.Return
Imports TELRAREL.Common.Structures

Namespace TaxReturn_Household.Editor
''' <summary>
''' Loads the household screen and its member grid, saves the yes/no answer, and tracks IsDirty.
''' </summary>
Public Class DataBinder

#Region " Variables "

    ''' <summary>The validation configuration.</summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>Gets or sets if this instance is dirty.</summary>
    Public Property IsDirty As Boolean = False

#End Region

#Region " Constructor "

    Public Sub New(configuration As Configuration)
        ' set configuration object
        _cfg = configuration
        IsDirty = False
    End Sub

#End Region

    ''' <summary>
    ''' Fills SCREENDATA.CacheItem for the current TaxReturnID, or sets it to Nothing when there is
    ''' none.
    ''' </summary>
    Private Sub LoadScreenData()
        With _cfg.Fields
            If .TaxReturnID IsNot Nothing Then
                Dim s As CacheItem = RENNONOR.DataLayer.TaxReturn_Household.Get(.TaxReturnID, Nothing)
                If Not s.Success Then
                    Throw New ScreenDataException(s)
                End If
                ' Exactly one row is expected. Zero or several rows abort the load.
                If Not s.IsSingleRow Then
                    Throw New ScreenDataException(s, True)
                End If
                SCREENDATA.CacheItem = s
            Else
                SCREENDATA.CacheItem = Nothing
            End If
        End With
    End Sub

    Public Sub RefreshControls()
        With _cfg.Fields

            ' Suppress combobox change events
            WFSV.IsSuppressEvents = True
            Try

            ' refresh control sets (if required)
            If Not _cfg.IsInitialised Then
                .ClientID = Nothing
                .HasTaxHousehold = False
                .IsNotValidNationality = False
                .TaxReturnID = Nothing
                .TaxReturnStatusID_IsFinal = False
                .HouseholdYNAnswerIDComboBox.SelectedValue = Nothing
                ' The reset runs only before initialisation. Later refreshes keep the current
                ' TaxReturnID, such as the one set by Main_Save.
                .TaxReturnID = _cfg.SpawnParameters.TaxReturnID
            End If

            ' load screen data
            LoadScreenData()
            ' Event suppression must be released before leaving, or combobox change events would
            ' stay off after an aborted load.
            If _cfg.IsAbortAndClose Then
                WFSV.IsSuppressEvents = False
                Exit Sub
            End If

            ' load form data from screen data (overraiding control defaults)
            If .TaxReturnID.HasValue Then
                ' Each read is guarded because CacheItem is Nothing when there is no TaxReturnID.
                .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn_Household.Fields.ClientID, True)
            End If
            If .TaxReturnID.HasValue Then
                .HasTaxHousehold = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxReturn_Household.Fields.HasTaxHousehold, True)
            End If
            If .TaxReturnID.HasValue Then
                .IsNotValidNationality = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxReturn_Household.Fields.IsNotValidNationality, True)
            End If
            If .TaxReturnID.HasValue Then
                .TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxReturn_Household.Fields.TaxReturnStatusID_IsFinal, True)
            End If

            ' load dropdowns
            '  HouseholdYNAnswerIDComboBox
            SCREENDATA.HouseholdYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
            If Not SCREENDATA.HouseholdYNAnswerIDComboBox_CACHEITEM.Success Then
                Throw New ScreenDataException(SCREENDATA.HouseholdYNAnswerIDComboBox_CACHEITEM)
            End If
            ' Items are loaded before SelectedValue is set below, so the stored answer can match
            ' an item.
            .HouseholdYNAnswerIDComboBox.Initialize(SCREENDATA.HouseholdYNAnswerIDComboBox_CACHEITEM.Data, Silos.YNAnswer.Fields.YNAnswerID, Silos.YNAnswer.Fields.YNAnswerName)
            If .TaxReturnID.HasValue Then
                .HouseholdYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn_Household.Fields.HouseholdYNAnswerID, True)
            End If
            Finally
                WFSV.IsSuppressEvents = False
            End Try
        End With

        ' clear the combobox change event suppression
        WFSV.IsSuppressEvents = False

        ' update screen dirty status
        IsDirty = False
    End Sub

    Public Sub SetControlInitialValues()
        With _cfg.Fields
        End With
    End Sub

    ''' <summary>
    ''' Reloads the household list and merges any error rows from a failed save, so the user can see
    ''' and undo them.
    ''' </summary>
    Public Sub Refresh_Grid()

        ' aliases
        Dim fldGrid = _cfg.Fields

        Try
            ' Load Grid Data
            If fldGrid.TaxReturnID IsNot Nothing Then
                ' load form data from screen data
                GRID_DATA.CacheItem = RENNONOR.DataLayer.TaxHousehold_List.Get(fldGrid.TaxReturnID)
                If Not GRID_DATA.CacheItem.Success Then
                    Throw New ScreenDataException(GRID_DATA.CacheItem)
                End If
                ' *** GRID MUST BE ENABLED FIRST ***
                fldGrid.Grid.ControlPermissions.RuntimePermissionType = PermissionType.PassOKControlsEnabled
                ' add additional grid columns
                Dim dt As DataTable = GRID_DATA.CacheItem.Data
                ' These columns exist only on this local table. Their defaults mark every loaded
                ' row as valid, not deleted, unchanged and without error. They must be added
                ' before error rows are merged, because the error rows carry the same columns.
                dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})
                ' add error details to grid
                If fldGrid.Grid.ErrorData IsNot Nothing Then
                    Dim lErrors As New List(Of String)
                    ' iterate the error data
                    For Each err As DataRow In fldGrid.Grid.ErrorData.Rows
                        ' get the key
                        Dim Key As Integer? = err.Field(Of Integer?)(Fields.Grid_Columns.TaxHouseholdID.ColumnName)
                        ' look for the grid row to update - based on key
                        If Key.HasValue Then
                            ' A grid row with a null TaxHouseholdID never matches, because the
                            ' lifted comparison yields Nothing and Where treats that as False.
                            Dim GridRow = From row As DataRow In dt.Rows Where row.Field(Of Integer?)(Fields.Grid_Columns.TaxHouseholdID.ColumnName) = Key
                            ' The key is in the error data but not in the reloaded list. The error
                            ' is collected for the message below and is not shown on the grid.
                            If Not GridRow.Any Then
                                ' key field not found - something weird is going on here 
                                ' in this scenaro NO new rows can exist (cannot be any "undos")
                                ' the orphaned row may have been soft-deleted saved in another context or just deleted
                                Dim s As String = err.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                lErrors.Add($"{Fields.Grid_Columns.TaxHouseholdID.ColumnName}: {Key}{vbNewLine}{If(s.Substring(s.IndexOf("*"c)) & vbNewLine, "")}")
                            Else
                                ' update error data fields in grid row - retain all other data (the error row should be unchanged)
                                dt.Rows(dt.Rows.IndexOf(GridRow(0))).ItemArray = err.ItemArray
                            End If
                        Else
                            ' insert the new row error 
                            ' in this scenario the new row can only be deleted - cannot be edited or saved (no id)
                            ' we add the row so the user has the ability to "undo"
                            Dim r As DataRow = dt.NewRow
                            ' ItemArray copies values by position, so the error row's columns must
                            ' follow the same order as this table, including the five added
                            ' columns.
                            r.ItemArray = err.ItemArray
                            ' Rows without a key go to the top. If there are several, the last one
                            ' in ErrorData ends up first.
                            dt.Rows.InsertAt(r, 0)
                        End If
                    Next
                    ' warn of any missing rows (effectively they have been deleted by another session)
                    If lErrors.Count > 0 Then
                        MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine & vbNewLine}Rows affected:{vbNewLine & vbNewLine}{String.Join(vbNewLine, lErrors.ToArray)}", False)
                    End If
                    ' enable the "clear error data" button as we have at least one valid row
                    If fldGrid.Grid.ErrorData.Rows.Count > lErrors.Count Then
                        ' Rows without a key are inserted and never counted in lErrors. For
                        ' example, 3 error rows with 1 missing gives 3 > 1, so the button is
                        ' enabled; 2 of 2 missing disables it.
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.CompletePermission
                    Else
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.DENIED
                    End If
                    ' yep - we actually have a dirty flag on the grid for dynamic scenarios - we need the grid to know that there is (potential) an undo
                    fldGrid.Grid.IsDirty = True
                Else
                    ' no error rows - clear flags
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.DENIED
                    ' With no error data there is nothing to undo, so the grid starts clean.
                    fldGrid.Grid.IsDirty = False
                End If
                ' update grid data - new call: ability to display error data
                fldGrid.Grid.ErrorData = Nothing           ' error rows have bumped to top, grid flag unclear
                ' The error rows are now part of dt. Clearing ErrorData above means a later
                ' Refresh_Grid without new error data shows no error flags.
                fldGrid.Grid.RefreshGrid(dt, Nothing)      ' refresh the grid without error data
                ' reset original permission
                fldGrid.Grid.ControlPermissions.DesignPermissionType = PermissionType.PassOKControlsEnabled
            Else
                ' grid must be disabled
                fldGrid.Grid.ControlPermissions.DesignPermissionType = PermissionType.DENIED
            End If
            ' apply permission type changes to grid columns
            fldGrid.Grid.ControlPermissions.ApplyPermissionType()
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            ' handle critical errors
            If _cfg.IsAbortAndClose Then
                ' Finally runs after either catch and also when an abort was already set, so any
                ' failure here closes the screen.
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' The error list is never filled here, so this always returns True.
    ''' </summary>
    Public Function Main_PreSave() As Boolean

        With _cfg.Fields
            ' declare error list
            Dim lErrors As New List(Of String)

            ' display errors (should not be possible)
            If lErrors.Count > 0 Then
                MessageBoxHelper.ShowOK(String.Join(vbNewLine, lErrors), False)
            End If

            ' return overall success
            Return lErrors.Count = 0
        End With

    End Function

    Public Function Main_Save() As Boolean

        ' aliases
        Dim fld = _cfg.Fields

        Dim b As ProcResult = RENNONOR.DataLayer.TaxReturn_Household.Save(
                fld.TaxReturnID,
                fld.HouseholdYNAnswerIDComboBox.SelectedValue,
                Nothing,
                Nothing
            )
        ' HasRowVersionValidation is recorded below whether or not the save succeeded.
        If b.Success Then
            ' The save's ReturnValue becomes the TaxReturnID used by later refreshes and saves.
            fld.TaxReturnID = b.ReturnValue
            ' update dirty flag
            IsDirty = False
        Else
            'display errors
            If b.IsNotValidation Then
                ' Only non-validation failures are logged. Every failure message is shown to the
                ' user.
                MainForm.LogScreenProcResultError(b)
            End If
            MessageBoxHelper.ShowOK(b.UserErrorMessage, False)
        End If

        'remember validation state
        _cfg.HasRowVersionValidation = b.HasRowVersionValidation

        ' return overall success
        Return b.Success

    End Function

End Class
End Namespace
