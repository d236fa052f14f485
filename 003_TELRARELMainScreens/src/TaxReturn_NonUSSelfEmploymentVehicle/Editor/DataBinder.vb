' Loads and binds data for the editor of a tax return's non-US self-employment vehicles.
' RefreshControls sets up the fields on first use, loads the single tax-return row into
' SCREENDATA.CACHEITEM and copies three flags from it. RefreshTabFilters_MainTab fills the filter
' combo box from TaxReturnID. Refresh_Grid then loads the vehicle list for that ID and the
' filter's selected value, and merges any pending grid error rows into it. Both later methods read
' values the earlier steps set, and they report failures by flagging the shared configuration to
' abort and close, then calling MainForm.ScreenCriticalError.
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.DAL.Silos.TaxReturn_NonUSSelfEmploymentVehicle
Imports TELRAREL.Common.Structures
Imports RalnoRo.WinForms.Helpers.MessageBoxHelper
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports Telerik.WinControls.UI

Namespace TaxReturn_NonUSSelfEmploymentVehicle.Editor

    Public Class DataBinder
        ''' <summary>
        ''' Shared configuration that supplies the fields, spawn parameters, initialisation state
        ''' and abort-and-close state to every method here.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Cleared on construction and at the end of a completed RefreshControls; nothing in this
        ''' class sets it to True.
        ''' </summary>
        Public Property IsDirty As Boolean = False

        Public Sub New(configuration As Configuration)
            _cfg = configuration
            IsDirty = False
        End Sub

        ''' <summary>
        ''' Replaces SCREENDATA.CACHEITEM with the row for the current TaxReturnID, or clears it
        ''' when there is no ID. A failed query, a result IsSingleRow rejects, or a row whose
        ''' TAXRETURNID is null each throws ScreenDataException before the cache is assigned, so the
        ''' old cache survives a failure.
        ''' </summary>
        Private Sub LoadScreenData()
            With _cfg.Fields
                If .TaxReturnID IsNot Nothing Then
                    Dim cacheItem = RENNONOR.DataLayer.TaxReturn_NonUSSelfEmploymentVehicle.Get(.TaxReturnID)
                    If Not cacheItem.Success Then
                        Throw New ScreenDataException(cacheItem)
                    ElseIf Not cacheItem.IsSingleRow Then
                        Throw New ScreenDataException(cacheItem, True)
                    Else
                        Dim loadedTaxReturnID As Integer? = cacheItem.Data.Rows(0).Field(Of Integer?)(Global.TELRAREL.Common.DAL.Silos.TaxReturn_NonUSSelfEmploymentVehicle.Fields.TAXRETURNID)
                        If (loadedTaxReturnID Is Nothing) Then
                            Throw New ScreenDataException("An error occurred while" & " filtering results for 'Main_TaxSelfEmploymentIDFilterComboBox': " & "'TaxReturnID' is NULL", False, True, Nothing, cacheItem.ParameterText)
                        End If
                    End If
                    SCREENDATA.CACHEITEM = cacheItem
                Else
                    'No data to load
                    SCREENDATA.CACHEITEM = Nothing
                End If
            End With
        End Sub

        ''' <summary>
        ''' Before initialisation it resets the three flags and takes TaxReturnID from the spawn
        ''' parameters. It then loads the screen data and copies HasTaxSelfEmploymentVehicle_NonUS,
        ''' IsNotValidNationality and TaxReturnStatusID_IsFinal from the loaded row.
        ''' </summary>
        Public Sub RefreshControls()
            With _cfg.Fields
                'SetControlInitialValues
                WFSV.IsSuppressEvents = True
                If Not _cfg.IsInitialised Then
                    .HasTaxSelfEmploymentVehicle_NonUS = False
                    .IsNotValidNationality = False
                    .TaxReturnID = Nothing
                    .TaxReturnStatusID_IsFinal = False
                    .TaxReturnID = _cfg.SpawnParameters.TaxReturnID
                End If

                ' If the load fails, suppression is lowered before the exception is rethrown, so a
                ' failed load does not leave events suppressed.
                Try
                    LoadScreenData()
                Catch
                    WFSV.IsSuppressEvents = False
                    Throw
                End Try
                ' Leaves without reading the cache when the configuration is already flagged to
                ' abort, lowering suppression first and leaving IsDirty unchanged.
                If _cfg.IsAbortAndClose Then
                    WFSV.IsSuppressEvents = False
                    Exit Sub
                End If

                ' The reads rely on LoadScreenData having filled the cache, which happens only
                ' when TaxReturnID is set. For example, with TaxReturnID Nothing on the first
                ' call, the cache is cleared and all three flags stay False.
                If (.TaxReturnID IsNot Nothing) Then
                    .HasTaxSelfEmploymentVehicle_NonUS = SCREENDATA.CACHEITEM.GetSingleValue(Of Boolean)(Global.TELRAREL.Common.DAL.Silos.TaxReturn_NonUSSelfEmploymentVehicle.Fields.HASTAXSELFEMPLOYMENTVEHICLE_NONUS, True)
                End If
                If (.TaxReturnID IsNot Nothing) Then
                    .IsNotValidNationality = SCREENDATA.CACHEITEM.GetSingleValue(Of Boolean)(Global.TELRAREL.Common.DAL.Silos.TaxReturn_NonUSSelfEmploymentVehicle.Fields.ISNOTVALIDNATIONALITY, True)
                End If
                If (.TaxReturnID IsNot Nothing) Then
                    .TaxReturnStatusID_IsFinal = SCREENDATA.CACHEITEM.GetSingleValue(Of Boolean)(Global.TELRAREL.Common.DAL.Silos.TaxReturn_NonUSSelfEmploymentVehicle.Fields.TAXRETURNSTATUSID_ISFINAL, True)
                End If
                WFSV.IsSuppressEvents = False
                IsDirty = False
            End With
        End Sub

        Public Sub SetControlInitialValues()
        End Sub

        ''' <summary>
        ''' Loads the list for the current TaxReturnID and selected filter value, then binds it to
        ''' the grid as read-only. When there is no TaxReturnID, the grid is only made invisible.
        ''' </summary>
        Public Sub Refresh_Grid()
            Try
                With _cfg.Fields
                    If .TaxReturnID IsNot Nothing Then
                        Grid_DATA.CACHEITEM = RENNONOR.DataLayer.TaxSelfEmploymentVehicle_NonUSList.Get(.TaxReturnID, .Main_TaxSelfEmploymentIDFilterComboBox.SelectedValue)
                        If Not Grid_DATA.CACHEITEM.Success Then
                            Throw New ScreenDataException(Grid_DATA.CACHEITEM)
                        End If

                        .Grid.ControlPermissions.RuntimePermissionType = PermissionType.ReadOnly
                        Dim gridTable As DataTable = Grid_DATA.CACHEITEM.Data
                        'Flags for tracking changes on grid
                        gridTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                        gridTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                        gridTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                        gridTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                        gridTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})
                        If .Grid.ErrorData IsNot Nothing Then
                            Dim gridRowMisMatchMessages = New List(Of String)
                            ' An error row with a TaxSelfEmploymentVehicleID overwrites the fresh
                            ' row that has the same ID; a row without an ID is inserted at the
                            ' top. For example, with error IDs 5 and 9 and only 5 still loaded,
                            ' row 5 is overwritten and 9 becomes a mismatch message.
                            For Each errorRow As DataRow In .Grid.ErrorData.Rows
                                Dim taxSelfEmploymentVehicleID As Integer? = DataRowExtensions.Field(Of Integer?)(errorRow, Fields.Grid_Columns.TaxSelfEmploymentVehicleID.ColumnName)
                                If (taxSelfEmploymentVehicleID IsNot Nothing) Then
                                    Dim matchedGridRow = From row As DataRow In gridTable.Rows
                                                         Where DataRowExtensions.Field(Of Integer?)(row, Fields.Grid_Columns.TaxSelfEmploymentVehicleID.ColumnName) = taxSelfEmploymentVehicleID
                                                         Select row
                                    If (Not matchedGridRow.Any()) Then
                                        Dim errorText As String = DataRowExtensions.Field(Of String)(errorRow, Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                        ' The message keeps the error text only from its first '*'
                                        ' onward, under the row's ID.
                                        Dim appendRowMismatchMessage As String = $"{Fields.Grid_Columns.TaxSelfEmploymentVehicleID.ColumnName}: {taxSelfEmploymentVehicleID}{vbCrLf}{String.Concat(errorText.Substring(errorText.IndexOf("*"c)), vbCrLf)}"
                                        gridRowMisMatchMessages.Add(appendRowMismatchMessage)
                                    Else
                                        gridTable.Rows(gridTable.Rows.IndexOf(matchedGridRow(0))).ItemArray = errorRow.ItemArray
                                    End If
                                Else
                                    Dim newGridRow As DataRow = gridTable.NewRow()
                                    newGridRow.ItemArray = errorRow.ItemArray
                                    gridTable.Rows.InsertAt(newGridRow, 0)
                                End If
                            Next
                            If gridRowMisMatchMessages.Count > 0 Then
                                ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf & vbCrLf}Rows affected:{vbCrLf & vbCrLf}" & String.Join(vbCrLf, gridRowMisMatchMessages.ToArray()), False)
                            End If
                            ' For example, three error rows with one mismatch give 3 > 1, so the
                            ' error-button column is enabled; if all three mismatch, 3 > 3 is
                            ' false and the column is hidden. Rows inserted without an ID count
                            ' toward the first figure.
                            If .Grid.ErrorData.Rows.Count > gridRowMisMatchMessages.Count Then
                                Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Enabled
                            Else
                                Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Invisible
                            End If
                            ' The grid is dirty whenever error data was present, even if every
                            ' error row mismatched.
                            .Grid.IsDirty = True
                        Else
                            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Invisible
                            .Grid.IsDirty = False
                        End If
                        ' Error data is consumed here, so the next refresh without new errors
                        ' shows only the fetched data.
                        .Grid.ErrorData = Nothing
                        .Grid.RefreshGrid(gridTable, Nothing)
                        .Grid.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
                    Else
                        .Grid.ControlPermissions.DesignPermissionType = PermissionType.Invisible
                    End If
                    ' Applies whichever design permission was chosen above: read-only for a loaded
                    ' grid, invisible when there is no TaxReturnID.
                    .Grid.ControlPermissions.ApplyPermissionType()
                End With

            Catch ex1 As ScreenDataException
                ' Failures are recorded on the configuration instead of propagating; a
                ' ScreenDataException also passes its parameter text and user message.
                _cfg.SetAbortAndClose(ex1, ex1.Message, ex1.ParameterText, ex1.UserErrorMessage)
            Catch ex2 As Exception
                _cfg.SetAbortAndClose(ex2)
            Finally
                ' The check reads the flag whatever its source, so an abort flagged before this
                ' method ran also shows the critical-error screen.
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Clears the filter selection only before initialisation, reloads the list, then selects
        ''' the first item when nothing is selected.
        ''' </summary>
        Public Sub RefreshTabFilters_MainTab()
            Try
                With _cfg.Fields
                    If Not _cfg.IsInitialised Then
                        .Main_TaxSelfEmploymentIDFilterComboBox.SelectedValue = Nothing
                    End If

                    ' Unlike Refresh_Grid, this query runs even when TaxReturnID is Nothing; the
                    ' ID is passed through as it stands.
                    TAB_MAIN_FILTER_DATA.TaxSelfEmploymentID_CACHEITEM = RENNONOR.DataLayer.TaxSelfEmployment_NonUSSimpleList.Get(.TaxReturnID, Nothing, False, True)

                    If Not TAB_MAIN_FILTER_DATA.TaxSelfEmploymentID_CACHEITEM.Success Then
                        Throw New ScreenDataException(TAB_MAIN_FILTER_DATA.TaxSelfEmploymentID_CACHEITEM)
                    End If

                    ' Suppression covers only Initialize, so the SelectFirstItem call below runs
                    ' without it, and the Controller routes the combo box's SelectedValueChanged
                    ' to the business logic.
                    WFSV.IsSuppressEvents = True
                    .Main_TaxSelfEmploymentIDFilterComboBox.Initialize(TAB_MAIN_FILTER_DATA.TaxSelfEmploymentID_CACHEITEM.Data, TaxSelfEmployment_NonUSSimpleList.Fields.TAXSELFEMPLOYMENTID, TaxSelfEmployment_NonUSSimpleList.Fields.BUSINESSFULLNAME)
                    WFSV.IsSuppressEvents = False

                    If .Main_TaxSelfEmploymentIDFilterComboBox.SelectedValue Is Nothing Then
                        .Main_TaxSelfEmploymentIDFilterComboBox.SelectFirstItem()
                    End If
                End With
            Catch ex1 As ScreenDataException
                _cfg.SetAbortAndClose(ex1, ex1.Message, ex1.ParameterText, ex1.UserErrorMessage)
            Catch ex2 As Exception
                _cfg.SetAbortAndClose(ex2)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Always returns True; the With block reads no field.
        ''' </summary>
        Public Function MainTabFilters_IsValid() As Boolean
            With _cfg.Fields
                Return True
            End With
        End Function

    End Class

End Namespace
