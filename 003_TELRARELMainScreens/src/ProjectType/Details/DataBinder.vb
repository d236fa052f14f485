' Loads one project type record and its two child grids into the screen's controls, checks and
' saves them back, and deletes the record. RefreshControls clears or fills the header controls
' from the row that LoadScreenData caches in SCREENDATA.CacheItem. Each grid refresh first binds
' its lookup combos, then reloads its rows and merges back any rows left in the grid's ErrorData
' by the previous failed save. The grid save functions delete flagged rows first, then save
' changed ones, and copy each failed row into ErrorData for the next refresh to show. The
' extension type combo is keyed on the selected tax authority, so RefreshControls has to run
' before Refresh_ProjectTypeExtensionTypeGrid for that list to match the record.
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Structures

Namespace ProjectType.Details

    ''' <summary>
    ''' Holds no data of its own beyond the configuration and a dirty flag; all loaded data lives in
    ''' SCREENDATA, the grid _DATA holders and the controls reached through the configuration's
    ''' Fields.
    ''' </summary>
    Public Class DataBinder

        ''' <summary>
        ''' Shared with the rest of the screen: it carries the controls, the spawn parameters (mode
        ''' and ProjectTypeID), the initialised flag and the abort-and-close state that every method
        ''' here reads or sets.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Cleared here only after RefreshControls finishes and after a successful Main_Save, so
        ''' loading values into controls never leaves the screen marked as edited.
        ''' </summary>
        Public Property IsDirty As Boolean = False

        ''' <summary>
        ''' Only stores the configuration; nothing is loaded until RefreshControls is called.
        ''' </summary>
        Public Sub New(configuration As Configuration)
            _cfg = configuration
            IsDirty = False
        End Sub

        ''' <summary>
        ''' Fetches the current project type row into SCREENDATA.CacheItem, which every later read
        ''' in RefreshControls uses through GetSingleValue. It throws instead of flagging an abort,
        ''' so its failures reach the caller of RefreshControls.
        ''' </summary>
        Private Sub LoadScreenData()

            With _cfg.Fields

                ' With no ID the screen is adding a new record, so there is nothing to fetch.
                If .ProjectTypeID.HasValue Then
                    Dim projectTypeItem As CacheItem =
                        Helpers.RENNONOR.DataLayer.ProjectType.Get(False, .ProjectTypeID, Nothing, Nothing)
                    If Not projectTypeItem.Success Then Throw New ScreenDataException(projectTypeItem, False, False)
                    ' The second argument is True only here, separating a wrong row count, zero
                    ' rows or several, from a failed call.
                    If Not projectTypeItem.IsSingleRow Then Throw New ScreenDataException(projectTypeItem, True, False)

                    ' A row with no tax authority is refused outright, because the tax authority
                    ' combo and the extension type list both depend on that value.
                    If Not projectTypeItem.Data.Rows(0).Field(Of Integer?)(Common.DAL.Silos.ProjectType.Fields.TAXAUTHORITYID).HasValue Then
                        Throw New ScreenDataException(String.Format("{0} filtering results for Grid Column 'ExtensionTypeID': 'TaxAuthorityID' is NULL", "An error occurred while"), False, True, Nothing, projectTypeItem.ParameterText)
                    End If

                    SCREENDATA.CacheItem = projectTypeItem
                Else
                    ' Cleared so that a stale row from an earlier load cannot be read when no
                    ' record is selected.
                    SCREENDATA.CacheItem = Nothing
                End If
            End With
        End Sub

        ''' <summary>
        ''' Every control is set in the same pattern: bind any lookup list, then copy the field from
        ''' the cached row only when a ProjectTypeID is present. When the configuration is not yet
        ''' initialised all controls are first cleared, and the three check boxes then take their
        ''' new-record defaults. When it is initialised and there is no ID, the controls keep
        ''' whatever they already hold.
        ''' </summary>
        Public Sub RefreshControls()

            With _cfg.Fields
                ' Raised for the whole load and lowered both before the early return and at the
                ' end.
                WFSV.IsSuppressEvents = True

                ' The first load of the screen wipes every control, then takes the record to show
                ' from the spawn parameters; a Nothing ID there means a new record.
                If Not _cfg.IsInitialised Then
                    .ProjectTypeID = Nothing
                    .DefaultDueDayTextBox.Value = Nothing
                    .DefaultDueMonthIDComboBox.SelectedValue = Nothing
                    .DefaultDueYearOffsetTextBox.Value = Nothing
                    .DefaultFilingMethodIDComboBox.SelectedValue = Nothing
                    .HasParentProjectCheckBox.IsChecked = False
                    .IsActiveCheckBox.IsChecked = False
                    .IsMultiYearCheckBox.IsChecked = False
                    .ProjectTypeCodeTextBox.Value = Nothing
                    .ProjectTypeNameTextBox.Value = Nothing
                    .TaxAuthorityIDComboBox.SelectedValue = Nothing
                    ' Set after the clearing above so that the clear of ProjectTypeID cannot
                    ' overwrite the requested ID.
                    .ProjectTypeID = _cfg.SpawnParameters.ProjectTypeID
                End If

                ' Must run before any GetSingleValue call below, since those read the row it
                ' caches.
                LoadScreenData()
                ' Stops filling controls once the configuration is set to abort, leaving them as
                ' they stand.
                If _cfg.IsAbortAndClose Then
                    WFSV.IsSuppressEvents = False
                    Return
                End If

                If .ProjectTypeID.HasValue Then
                    .DefaultDueDayTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.ProjectType.Fields.DEFAULTDUEDAY, True)
                End If

                SCREENDATA.DefaultDueMonthIDComboBox_CACHEITEM = Helpers.RENNONOR.DataLayer.MonthOfYear.Get(Nothing)
                If Not SCREENDATA.DefaultDueMonthIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.DefaultDueMonthIDComboBox_CACHEITEM, False, False)

                ' The month list is bound before the stored month is selected, so the selected ID
                ' has an item to match.
                .DefaultDueMonthIDComboBox.Initialize(SCREENDATA.DefaultDueMonthIDComboBox_CACHEITEM.Data, Common.DAL.Silos.MonthOfYear.Fields.MONTHOFYEARID, Common.DAL.Silos.MonthOfYear.Fields.MONTHNAME)

                If .ProjectTypeID.HasValue Then
                    .DefaultDueMonthIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.ProjectType.Fields.DEFAULTDUEMONTHID, True)
                End If

                If .ProjectTypeID.HasValue Then
                    .DefaultDueYearOffsetTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.ProjectType.Fields.DEFAULTDUEYEAROFFSET, True)
                End If

                SCREENDATA.DefaultFilingMethodIDComboBox_CACHEITEM = Helpers.RENNONOR.DataLayer.FilingMethod.Get()
                If Not SCREENDATA.DefaultFilingMethodIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.DefaultFilingMethodIDComboBox_CACHEITEM, False, False)
                .DefaultFilingMethodIDComboBox.Initialize(SCREENDATA.DefaultFilingMethodIDComboBox_CACHEITEM.Data, Common.DAL.Silos.FilingMethod.Fields.FILINGMETHODID, Common.DAL.Silos.FilingMethod.Fields.FILINGMETHODNAME)

                If .ProjectTypeID.HasValue Then
                    .DefaultFilingMethodIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.ProjectType.Fields.DEFAULTFILINGMETHODID, True)
                End If

                If .ProjectTypeID.HasValue Then
                    .HasParentProjectCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.ProjectType.Fields.HASPARENTPROJECT, True)
                End If

                ' Reached only on the first load of a new record; an initialised screen with no ID
                ' keeps the box as the user left it.
                If Not .ProjectTypeID.HasValue AndAlso Not _cfg.IsInitialised Then
                    .HasParentProjectCheckBox.IsChecked = False
                End If

                If .ProjectTypeID.HasValue Then
                    .IsActiveCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.ProjectType.Fields.ISACTIVE, True)
                End If

                ' New records default to active, which overrides the False set in the clearing
                ' block above.
                If Not .ProjectTypeID.HasValue AndAlso Not _cfg.IsInitialised Then
                    .IsActiveCheckBox.IsChecked = True
                End If

                If .ProjectTypeID.HasValue Then
                    .IsMultiYearCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.ProjectType.Fields.ISMULTIYEAR, True)
                End If

                If Not .ProjectTypeID.HasValue AndAlso Not _cfg.IsInitialised Then
                    .IsMultiYearCheckBox.IsChecked = False
                End If

                If .ProjectTypeID.HasValue Then
                    .ProjectTypeCodeTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.ProjectType.Fields.PROJECTTYPECODE, True)
                End If

                If .ProjectTypeID.HasValue Then
                    .ProjectTypeNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.ProjectType.Fields.PROJECTTYPENAME, True)
                End If

                ' The first argument is True only when no project type is loaded, so adding and
                ' editing ask for the tax authority list differently.
                SCREENDATA.TaxAuthorityIDComboBox_CACHEITEM =
                    Helpers.RENNONOR.DataLayer.TaxAuthority.Get(.ProjectTypeID Is Nothing, Nothing)
                If Not SCREENDATA.TaxAuthorityIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.TaxAuthorityIDComboBox_CACHEITEM, False, False)

                ' Bound after the record's other fields and before its tax authority is selected;
                ' the extension type grid later reads this combo's SelectedValue.
                .TaxAuthorityIDComboBox.Initialize(SCREENDATA.TaxAuthorityIDComboBox_CACHEITEM.Data, Common.DAL.Silos.TaxAuthority.Fields.TAXAUTHORITYID, Common.DAL.Silos.TaxAuthority.Fields.TAXAUTHORITYNAME)

                If .ProjectTypeID.HasValue Then
                    .TaxAuthorityIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.ProjectType.Fields.TAXAUTHORITYID, True)
                End If
                WFSV.IsSuppressEvents = False
                ' Any change events raised while values were copied in are cancelled out here, so
                ' a fresh load is never treated as unsaved.
                Me.IsDirty = False
            End With
        End Sub

        Public Sub SetControlInitialValues()
        End Sub

        ''' <summary>
        ''' Loads the efficiency rows for the current project type, adds five working flag columns,
        ''' and merges in rows that failed the last ProjectTypeEfficiencyGrid_Save. All errors,
        ''' including those from the combo loads, end in SetAbortAndClose, and the Finally block
        ''' either reports a critical error or applies the grid's permissions. With no project type
        ''' the grid is left without access and no rows are fetched.
        ''' </summary>
        Public Sub Refresh_ProjectTypeEfficiencyGrid()

            With _cfg.Fields
                Try
                    RefreshGridCombos_ProjectTypeEfficiencyGrid()
                    ' A new, unsaved project type has no child rows, so the grid is shut off; Exit
                    ' Try still runs the Finally block, which applies the NoAccess permission.
                    If .ProjectTypeID Is Nothing Then
                        .ProjectTypeEfficiencyGrid.ControlPermissions.DesignPermissionType = _
                            RalnoRo.WinForms.Security.PermissionType.NoAccess
                        Exit Try
                    End If

                    RefreshGridCombos_ProjectTypeEfficiencyGrid()

                    ProjectTypeEfficiencyGrid_DATA.CacheItem =
                        Helpers.RENNONOR.DataLayer.ProjectTypeEfficiency.Get(.ProjectTypeID)
                    If Not ProjectTypeEfficiencyGrid_DATA.CacheItem.Success Then Throw New ScreenDataException(ProjectTypeEfficiencyGrid_DATA.CacheItem, False, False)

                    .ProjectTypeEfficiencyGrid.ControlPermissions.RuntimePermissionType = _
                        RalnoRo.WinForms.Security.PermissionType.Allow

                    ' The flag columns are added to this fetched table before binding; since each
                    ' has a DefaultValue, existing rows get True for IsValid, False for the other
                    ' flags and an empty ErrorText.
                    Dim table As DataTable = ProjectTypeEfficiencyGrid_DATA.CacheItem.Data

                    'set up flag columns
                    table.Columns.Add(New DataColumn(Fields.ProjectTypeEfficiencyGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                    'this column is simply to not have to disallow new rows to be added to the grid (which causes all kinds of trauma)
                    'instead, simply ignore new rows added from within user-code
                    table.Columns.Add(New DataColumn(Fields.ProjectTypeEfficiencyGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    table.Columns.Add(New DataColumn(Fields.ProjectTypeEfficiencyGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    table.Columns.Add(New DataColumn(Fields.ProjectTypeEfficiencyGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    table.Columns.Add(New DataColumn(Fields.ProjectTypeEfficiencyGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                    ' ErrorData exists only after a save left failed rows; it was cloned from the
                    ' grid's data, so its rows have the same columns, flags included, and their
                    ' ItemArrays fit this table.
                    If .ProjectTypeEfficiencyGrid.ErrorData IsNot Nothing Then
                        Dim rowErrors As New List(Of String)

                        For Each errorRow As DataRow In .ProjectTypeEfficiencyGrid.ErrorData.Rows
                            ' Rows added in the grid and never saved carry no ID, so they can only
                            ' be shown by inserting them, not by matching.
                            Dim rowIdColumnValue As Integer? = errorRow.Field(Of Integer?)(Fields.ProjectTypeEfficiencyGrid_Columns.ProjectTypeEfficiencyID.ColumnName)

                            If rowIdColumnValue IsNot Nothing Then
                                Dim matchingRows = From row As DataRow In table.Rows
                                                   Where row.Field(Of Integer?)(Fields.ProjectTypeEfficiencyGrid_Columns.ProjectTypeEfficiencyID.ColumnName) = rowIdColumnValue
                                                   Select row

                                ' The failed row replaces the fresh row in its own position, so
                                ' the user sees their unsaved values and the error text where the
                                ' row was.
                                If matchingRows.Any() Then
                                    'Update the error into the regular grid allowing it will the regular row to sit right in the error related row place on the grid.
                                    Dim index As Integer = table.Rows.IndexOf(matchingRows(0))
                                    table.Rows(index).ItemArray = errorRow.ItemArray
                                Else
                                    ' The row was removed or changed by someone else since the
                                    ' save. Only the part of the error text from the first '*'
                                    ' onward is kept; for example ID 42 with text "Save failed *
                                    ' Hours too large" adds the column name, then ": 42", a
                                    ' newline and "* Hours too large".
                                    Dim errText As String = errorRow.Field(Of String)(Fields.ProjectTypeEfficiencyGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                    rowErrors.Add(String.Format("{0}: {1}{2}{3}",
                                                                Fields.ProjectTypeEfficiencyGrid_Columns.ProjectTypeEfficiencyID.ColumnName,
                                                                rowIdColumnValue,
                                                                vbNewLine,
                                                                errText.Substring(errText.IndexOf("*"c)) & vbNewLine))
                                End If
                            Else
                                Dim newRow As DataRow = table.NewRow()
                                newRow.ItemArray = errorRow.ItemArray
                                ' Each unsaved row goes to the top; two such rows A then B end up
                                ' in the order B, A.
                                table.Rows.InsertAt(newRow, 0)
                            End If
                        Next

                        If rowErrors.Count > 0 Then
                            MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user." +
                                                                  "{0}Rows affected:" +
                                                                  "{1}{2}",
                                                                  vbNewLine + vbNewLine,
                                                                  vbNewLine + vbNewLine,
                                                                  String.Join(vbNewLine, rowErrors.ToArray)), False)
                        End If

                        ' Shows the error button column only when at least one error row made it
                        ' into the grid: three error rows with one unmatched gives 3 > 1 and
                        ' ReadOnly, while two rows both unmatched gives 2 > 2 false and NoAccess.
                        If .ProjectTypeEfficiencyGrid.ErrorData.Rows.Count > rowErrors.Count Then
                            Fields.ProjectTypeEfficiencyGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType =
                                RalnoRo.WinForms.Security.PermissionType.ReadOnly
                        Else
                            Fields.ProjectTypeEfficiencyGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType =
                                RalnoRo.WinForms.Security.PermissionType.NoAccess
                        End If

                        ' Blocks adding rows and marks the grid dirty, so the re-shown failed rows
                        ' are sent again by the next ProjectTypeEfficiencyGrid_Save.
                        .ProjectTypeEfficiencyGrid.IsInsertable = False
                        .ProjectTypeEfficiencyGrid.IsDirty = True
                    Else
                        ' A clean reload: the error column is hidden, new rows may be added and
                        ' nothing is pending.
                        Fields.ProjectTypeEfficiencyGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = _
                            RalnoRo.WinForms.Security.PermissionType.NoAccess
                        .ProjectTypeEfficiencyGrid.IsInsertable = True
                        .ProjectTypeEfficiencyGrid.IsDirty = False
                    End If

                    ' Cleared once merged, so the same failed rows are not merged again on a later
                    ' refresh.
                    .ProjectTypeEfficiencyGrid.ErrorData = Nothing
                    .ProjectTypeEfficiencyGrid.RefreshGrid(table, Nothing)
                    .ProjectTypeEfficiencyGrid.ControlPermissions.DesignPermissionType =
                        RalnoRo.WinForms.Security.PermissionType.Allow

                Catch e As ScreenDataException
                    ' The exception's message, parameter text and user message are all passed on;
                    ' any other exception type is passed whole below.
                    _cfg.SetAbortAndClose(e, e.Message, e.ParameterText, e.UserErrorMessage)
                Catch ex As Exception
                    _cfg.SetAbortAndClose(ex)
                Finally
                    'Screen setup... reject on critical errors
                    If _cfg.IsAbortAndClose Then
                        ' Runs on every exit, including the early Exit Try, so the screen is
                        ' either closed as failed or has its grid permissions applied, never
                        ' neither.
                        My.Forms.MainForm.ScreenCriticalError(_cfg)
                    Else
                        .ProjectTypeEfficiencyGrid.ControlPermissions.ApplyPermissionType()
                    End If
                End Try
            End With
        End Sub

        ''' <summary>
        ''' Same flow as Refresh_ProjectTypeEfficiencyGrid, applied to the extension type rows of
        ''' the current project type and their merged error rows.
        ''' </summary>
        Public Sub Refresh_ProjectTypeExtensionTypeGrid()

            With _cfg.Fields
                Try
                    RefreshGridCombos_ProjectTypeExtensionTypeGrid()
                    ' With no project type there are no rows to load; the grid is shut off and the
                    ' Finally block still applies that permission.
                    If .ProjectTypeID Is Nothing Then
                        .ProjectTypeExtensionTypeGrid.ControlPermissions.DesignPermissionType = _
                            RalnoRo.WinForms.Security.PermissionType.NoAccess
                        Exit Try
                    End If

                    RefreshGridCombos_ProjectTypeExtensionTypeGrid()

                    ProjectTypeExtensionTypeGrid_DATA.CacheItem =
                        Helpers.RENNONOR.DataLayer.ProjectTypeExtensionType.Get(.ProjectTypeID)
                    If Not ProjectTypeExtensionTypeGrid_DATA.CacheItem.Success Then Throw New ScreenDataException(ProjectTypeExtensionTypeGrid_DATA.CacheItem, False, False)

                    .ProjectTypeExtensionTypeGrid.ControlPermissions.RuntimePermissionType = _
                        RalnoRo.WinForms.Security.PermissionType.Allow

                    ' The same five flag columns and defaults as the efficiency grid are added
                    ' here before binding.
                    Dim table As DataTable = ProjectTypeExtensionTypeGrid_DATA.CacheItem.Data

                    'set up flag columns
                    table.Columns.Add(New DataColumn(Fields.ProjectTypeExtensionTypeGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                    'this column is simply to not have to disallow new rows to be added to the grid (which causes all kinds of trauma)
                    'instead, simply ignore new rows added from within user-code
                    table.Columns.Add(New DataColumn(Fields.ProjectTypeExtensionTypeGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    table.Columns.Add(New DataColumn(Fields.ProjectTypeExtensionTypeGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    table.Columns.Add(New DataColumn(Fields.ProjectTypeExtensionTypeGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    table.Columns.Add(New DataColumn(Fields.ProjectTypeExtensionTypeGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                    ' Rows that failed the last ProjectTypeExtensionTypeGrid_Save are matched back
                    ' by ID, inserted at the top if they have no ID, or listed in a message if
                    ' their row is gone.
                    If .ProjectTypeExtensionTypeGrid.ErrorData IsNot Nothing Then
                        Dim rowErrors As New List(Of String)

                        For Each errorRow As DataRow In .ProjectTypeExtensionTypeGrid.ErrorData.Rows
                            Dim rowIdColumnValue As Integer? = errorRow.Field(Of Integer?)(Fields.ProjectTypeExtensionTypeGrid_Columns.ProjectTypeExtensionTypeID.ColumnName)

                            If rowIdColumnValue IsNot Nothing Then
                                Dim matchingRows = From row As DataRow In table.Rows
                                                   Where row.Field(Of Integer?)(Fields.ProjectTypeExtensionTypeGrid_Columns.ProjectTypeExtensionTypeID.ColumnName) = rowIdColumnValue
                                                   Select row

                                If matchingRows.Any() Then
                                    'Update the error into the regular grid allowing it will the regular row to sit right in the error related row place on the grid.
                                    Dim index As Integer = table.Rows.IndexOf(matchingRows(0))
                                    table.Rows(index).ItemArray = errorRow.ItemArray
                                Else
                                    ' Only the error text from the first '*' onward goes into the
                                    ' message for a row that no longer exists.
                                    Dim errText As String = errorRow.Field(Of String)(Fields.ProjectTypeExtensionTypeGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                    rowErrors.Add(String.Format("{0}: {1}{2}{3}",
                                                                Fields.ProjectTypeExtensionTypeGrid_Columns.ProjectTypeExtensionTypeID.ColumnName,
                                                                rowIdColumnValue,
                                                                vbNewLine,
                                                                errText.Substring(errText.IndexOf("*"c)) & vbNewLine))
                                End If
                            Else
                                Dim newRow As DataRow = table.NewRow()
                                newRow.ItemArray = errorRow.ItemArray
                                table.Rows.InsertAt(newRow, 0)
                            End If
                        Next

                        If rowErrors.Count > 0 Then
                            MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user." +
                                                                  "{0}Rows affected:" +
                                                                  "{1}{2}",
                                                                  vbNewLine + vbNewLine,
                                                                  vbNewLine + vbNewLine,
                                                                  String.Join(vbNewLine, rowErrors.ToArray)), False)
                        End If

                        ' ReadOnly when at least one error row is now on the grid, NoAccess when
                        ' every error row was only listed in the message.
                        If .ProjectTypeExtensionTypeGrid.ErrorData.Rows.Count > rowErrors.Count Then
                            Fields.ProjectTypeExtensionTypeGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType =
                                RalnoRo.WinForms.Security.PermissionType.ReadOnly
                        Else
                            Fields.ProjectTypeExtensionTypeGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType =
                                RalnoRo.WinForms.Security.PermissionType.NoAccess
                        End If

                        ' Keeps the grid dirty with inserts blocked so the failed rows go out
                        ' again on the next save.
                        .ProjectTypeExtensionTypeGrid.IsInsertable = False
                        .ProjectTypeExtensionTypeGrid.IsDirty = True
                    Else
                        Fields.ProjectTypeExtensionTypeGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = _
                            RalnoRo.WinForms.Security.PermissionType.NoAccess
                        .ProjectTypeExtensionTypeGrid.IsInsertable = True
                        .ProjectTypeExtensionTypeGrid.IsDirty = False
                    End If

                    ' Consumed here so the merge happens once per failed save.
                    .ProjectTypeExtensionTypeGrid.ErrorData = Nothing
                    .ProjectTypeExtensionTypeGrid.RefreshGrid(table, Nothing)
                    .ProjectTypeExtensionTypeGrid.ControlPermissions.DesignPermissionType =
                        RalnoRo.WinForms.Security.PermissionType.Allow

                Catch e As ScreenDataException
                    _cfg.SetAbortAndClose(e, e.Message, e.ParameterText, e.UserErrorMessage)
                Catch ex As Exception
                    _cfg.SetAbortAndClose(ex)
                Finally
                    'Screen setup... reject on critical errors
                    If _cfg.IsAbortAndClose Then
                        My.Forms.MainForm.ScreenCriticalError(_cfg)
                    Else
                        .ProjectTypeExtensionTypeGrid.ControlPermissions.ApplyPermissionType()
                    End If
                End Try
            End With
        End Sub

        ''' <summary>
        ''' Binds the complexity and team role lists to their grid columns; a failed fetch throws,
        ''' which the calling refresh catches and turns into an abort.
        ''' </summary>
        Private Sub RefreshGridCombos_ProjectTypeEfficiencyGrid()

            With _cfg.Fields
                ProjectTypeEfficiencyGrid_DATA.ProjectComplexityID_CACHEITEM = Helpers.RENNONOR.DataLayer.ProjectComplexity.Get(Nothing)
                If Not ProjectTypeEfficiencyGrid_DATA.ProjectComplexityID_CACHEITEM.Success Then Throw New ScreenDataException(ProjectTypeEfficiencyGrid_DATA.ProjectComplexityID_CACHEITEM, False, False)
                ' The value was checked for Success just above, so the ?. only matters if the
                ' fetch returned Nothing.
                .ProjectTypeEfficiencyGrid.SetComboData(Fields.ProjectTypeEfficiencyGrid_Columns.ProjectComplexityID, ProjectTypeEfficiencyGrid_DATA.ProjectComplexityID_CACHEITEM?.Data)

                ProjectTypeEfficiencyGrid_DATA.TeamRoleID_CACHEITEM = Helpers.RENNONOR.DataLayer.TeamRole.Get(Nothing, False, False)
                If Not ProjectTypeEfficiencyGrid_DATA.TeamRoleID_CACHEITEM.Success Then Throw New ScreenDataException(ProjectTypeEfficiencyGrid_DATA.TeamRoleID_CACHEITEM, False, False)
                .ProjectTypeEfficiencyGrid.SetComboData(Fields.ProjectTypeEfficiencyGrid_Columns.TeamRoleID, ProjectTypeEfficiencyGrid_DATA.TeamRoleID_CACHEITEM?.Data)
            End With
        End Sub

        ''' <summary>
        ''' The extension type list depends on the tax authority chosen on the header, so it is
        ''' fetched only when one is selected.
        ''' </summary>
        Private Sub RefreshGridCombos_ProjectTypeExtensionTypeGrid()

            With _cfg.Fields
                If .TaxAuthorityIDComboBox.SelectedValue IsNot Nothing Then
                    ProjectTypeExtensionTypeGrid_DATA.ExtensionTypeID_CACHEITEM = Helpers.RENNONOR.DataLayer.ExtensionType.Get(.TaxAuthorityIDComboBox.SelectedValue, False, Nothing)
                    If Not ProjectTypeExtensionTypeGrid_DATA.ExtensionTypeID_CACHEITEM.Success Then Throw New ScreenDataException(ProjectTypeExtensionTypeGrid_DATA.ExtensionTypeID_CACHEITEM, False, False)
                End If
                ' Runs even when no tax authority is selected, and then binds the previously
                ' cached list, or Nothing if none was ever loaded.
                .ProjectTypeExtensionTypeGrid.SetComboData(Fields.ProjectTypeExtensionTypeGrid_Columns.ExtensionTypeID, ProjectTypeExtensionTypeGrid_DATA.ExtensionTypeID_CACHEITEM?.Data)
            End With
        End Sub

        ''' <summary>
        ''' Checks the two numeric text boxes against their MinValue; an empty box passes. For
        ''' example a MinValue of 1 and a due day of 0 adds "* Default Due Day is less than the
        ''' minimum value (1)". All messages are shown together, one per line, and True is returned
        ''' only when none were found.
        ''' </summary>
        Public Function Main_PreSave() As Boolean
            With _cfg.Fields
                Dim errors As New List(Of String)

                If .DefaultDueDayTextBox.Value IsNot Nothing AndAlso .DefaultDueDayTextBox.Value < .DefaultDueDayTextBox.MinValue Then
                    errors.Add(String.Format("* Default Due Day is less than the minimum value ({0})", .DefaultDueDayTextBox.MinValue))
                End If

                If .DefaultDueYearOffsetTextBox.Value IsNot Nothing AndAlso .DefaultDueYearOffsetTextBox.Value < .DefaultDueYearOffsetTextBox.MinValue Then
                    errors.Add(String.Format("* Year Offset is less than the minimum value ({0})", .DefaultDueYearOffsetTextBox.MinValue))
                End If

                If errors.Count > 0 Then
                    MessageBoxHelper.ShowOK(String.Join(vbNewLine, errors), False)
                End If

                Return errors.Count = 0
            End With
        End Function

        ''' <summary>
        ''' Sends every header value to ProjectType.Save in one call, passing a Nothing
        ''' ProjectTypeID for a new record. On success the returned value becomes the screen's ID;
        ''' on failure the error is shown and only non-validation failures are logged.
        ''' </summary>
        Public Function Main_Save() As Boolean
            With _cfg.Fields
                Dim saveResult As ProcResult = Helpers.RENNONOR.DataLayer.ProjectType.Save(
                                                                                           .DefaultDueDayTextBox.Value,
                                                                                            .DefaultDueMonthIDComboBox.SelectedValue,
                                                                                            .DefaultFilingMethodIDComboBox.SelectedValue,
                                                                                            .HasParentProjectCheckBox.IsChecked,
                                                                                            .IsActiveCheckBox.IsChecked,
                                                                                            .IsMultiYearCheckBox.IsChecked,
                                                                                            .ProjectTypeCodeTextBox.Value,
                                                                                            .ProjectTypeID,
                                                                                            .ProjectTypeNameTextBox.Value,
                                                                                            .TaxAuthorityIDComboBox.SelectedValue,
                                                                                            .DefaultDueYearOffsetTextBox.Value
                                                                                            )
                If saveResult.Success Then
                    ' For a new record this gives the screen the ID that the grid refreshes and
                    ' grid saves need.
                    .ProjectTypeID = saveResult.ReturnValue
                    ' The screen now holds this type, as Edit opens it, so Add opens an empty one beside it.
                    _cfg.SpawnParameters.Mode = TELRAREL.Common.DAL.Constants.Enums.Action.EDIT
                    _cfg.SpawnParameters.ProjectTypeID = .ProjectTypeID
                    Me.IsDirty = False
                Else
                    ' Validation failures are only shown to the user; other failures are logged as
                    ' well.
                    If saveResult.IsNotValidation Then MainForm.LogScreenProcResultError(saveResult)
                    MessageBoxHelper.ShowOK(saveResult.UserErrorMessage(Nothing, Nothing), False)
                End If
                ' Copied whether or not the save worked, so the configuration always reflects the
                ' latest save attempt.
                _cfg.HasRowVersionValidation = saveResult.HasRowVersionValidation

                Return saveResult.Success
            End With
        End Function

        ''' <summary>
        ''' Saves the efficiency grid row by row, with no effect when the grid is not dirty. Rows
        ''' marked deleted go first, then rows that changed and are not deleted, so a row flagged
        ''' both ways is only deleted. Each failure writes the error onto the row and copies it into
        ''' ErrorData for the next Refresh_ProjectTypeEfficiencyGrid to merge back.
        ''' </summary>
        Public Function ProjectTypeEfficiencyGrid_Save() As Boolean
            With _cfg.Fields
                If .ProjectTypeEfficiencyGrid.IsDirty Then
                    ' Counts start from zero for each save so IsSuccess reflects this attempt
                    ' only.
                    .ProjectTypeEfficiencyGrid.ResetCounts()

                    ' A Nothing IsDeleted value counts as False in this filter.
                    For Each deletedRow As DataRow In From deletedItem In .ProjectTypeEfficiencyGrid.Data Where deletedItem.Field(Of Boolean?)(Fields.ProjectTypeEfficiencyGrid_Columns.COLUMN_ISDELETED.ColumnName) Select deletedItem
                        Dim rowSaveResult As ProcResult = Helpers.RENNONOR.DataLayer.ProjectTypeEfficiency.Delete(deletedRow.Field(Of Integer?)(Common.DAL.Silos.ProjectTypeEfficiency.Fields.PROJECTTYPEEFFICIENCYID))
                        If Not rowSaveResult.Success Then
                            If rowSaveResult.IsNotValidation Then MainForm.LogScreenProcResultError(rowSaveResult)
                            deletedRow.SetField(Of String)(Fields.ProjectTypeEfficiencyGrid_Columns.COLUMN_ERRORTEXT.ColumnName, rowSaveResult.UserErrorMessage(Nothing, Nothing))
                            deletedRow.SetField(Of Boolean)(Fields.ProjectTypeEfficiencyGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
                            ' ErrorData is created on the first failure as an empty copy of the
                            ' grid's columns, so ImportRow can copy the failed row with its flags
                            ' and error text.
                            If .ProjectTypeEfficiencyGrid.ErrorData Is Nothing Then .ProjectTypeEfficiencyGrid.ErrorData = .ProjectTypeEfficiencyGrid.Data.Clone()
                            .ProjectTypeEfficiencyGrid.ErrorData.ImportRow(deletedRow)
                            .ProjectTypeEfficiencyGrid.ErrorCount += 1
                        Else
                            .ProjectTypeEfficiencyGrid.SuccessCount += 1
                        End If
                    Next

                    ' Comparing a Nothing HasChanged or IsDeleted gives Nothing, which AndAlso and
                    ' the filter treat as False, so such rows are skipped.
                    For Each changedRow As DataRow In From changedItem In .ProjectTypeEfficiencyGrid.Data Where (changedItem.Field(Of Boolean?)(Fields.ProjectTypeEfficiencyGrid_Columns.COLUMN_HASCHANGED.ColumnName) = True) AndAlso (changedItem.Field(Of Boolean?)(Fields.ProjectTypeEfficiencyGrid_Columns.COLUMN_ISDELETED.ColumnName) = False) Select changedItem
                        Dim rowSaveResult As ProcResult
                        rowSaveResult =
                            Helpers.RENNONOR.DataLayer.ProjectTypeEfficiency.Save(
                                                                                 changedRow.Field(Of Decimal?)(Common.DAL.Silos.ProjectTypeEfficiency.Fields.EFFICIENCYHOURS),
                                                                                 changedRow.Field(Of Integer?)(Common.DAL.Silos.ProjectTypeEfficiency.Fields.PROJECTCOMPLEXITYID),
                                                                                 changedRow.Field(Of Integer?)(Common.DAL.Silos.ProjectTypeEfficiency.Fields.PROJECTTYPEEFFICIENCYID),
                                                                                 changedRow.Field(Of Integer?)(Common.DAL.Silos.ProjectTypeEfficiency.Fields.PROJECTTYPEID),
                                                                                 changedRow.Field(Of Integer?)(Common.DAL.Silos.ProjectTypeEfficiency.Fields.TEAMROLEID)
                                                                                 )

                        If Not rowSaveResult.Success Then
                            If rowSaveResult.IsNotValidation Then MainForm.LogScreenProcResultError(rowSaveResult)
                            changedRow.SetField(Of String)(Fields.ProjectTypeEfficiencyGrid_Columns.COLUMN_ERRORTEXT.ColumnName, rowSaveResult.UserErrorMessage(Nothing, Nothing))
                            changedRow.SetField(Of Boolean)(Fields.ProjectTypeEfficiencyGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
                            If .ProjectTypeEfficiencyGrid.ErrorData Is Nothing Then .ProjectTypeEfficiencyGrid.ErrorData = .ProjectTypeEfficiencyGrid.Data.Clone()
                            .ProjectTypeEfficiencyGrid.ErrorData.ImportRow(changedRow)
                            .ProjectTypeEfficiencyGrid.ErrorCount += 1
                        Else
                            .ProjectTypeEfficiencyGrid.SuccessCount += 1
                        End If
                    Next
                End If

                ' Returned even when the grid was not dirty and nothing was sent.
                Return .ProjectTypeEfficiencyGrid.IsSuccess

            End With
        End Function

        ''' <summary>
        ''' Same order and error handling as ProjectTypeEfficiencyGrid_Save: deletes first, then
        ''' changed rows that are not deleted, with failures copied into ErrorData for the next
        ''' extension grid refresh.
        ''' </summary>
        Public Function ProjectTypeExtensionTypeGrid_Save() As Boolean
            With _cfg.Fields
                If .ProjectTypeExtensionTypeGrid.IsDirty Then
                    .ProjectTypeExtensionTypeGrid.ResetCounts()

                    ' Rows with IsDeleted True are deleted by their ID; a failed delete is flagged
                    ' and kept for display rather than stopping the loop.
                    For Each deletedRow As DataRow In From deletedItem In .ProjectTypeExtensionTypeGrid.Data Where deletedItem.Field(Of Boolean?)(Fields.ProjectTypeExtensionTypeGrid_Columns.COLUMN_ISDELETED.ColumnName) Select deletedItem
                        Dim rowSaveResult As ProcResult = Helpers.RENNONOR.DataLayer.ProjectTypeExtensionType.Delete(deletedRow.Field(Of Integer?)(Common.DAL.Silos.ProjectTypeExtensionType.Fields.PROJECTTYPEEXTENSIONTYPEID))
                        If Not rowSaveResult.Success Then
                            If rowSaveResult.IsNotValidation Then MainForm.LogScreenProcResultError(rowSaveResult)
                            deletedRow.SetField(Of String)(Fields.ProjectTypeExtensionTypeGrid_Columns.COLUMN_ERRORTEXT.ColumnName, rowSaveResult.UserErrorMessage(Nothing, Nothing))
                            deletedRow.SetField(Of Boolean)(Fields.ProjectTypeExtensionTypeGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
                            If .ProjectTypeExtensionTypeGrid.ErrorData Is Nothing Then .ProjectTypeExtensionTypeGrid.ErrorData = .ProjectTypeExtensionTypeGrid.Data.Clone()
                            .ProjectTypeExtensionTypeGrid.ErrorData.ImportRow(deletedRow)
                            .ProjectTypeExtensionTypeGrid.ErrorCount += 1
                        Else
                            .ProjectTypeExtensionTypeGrid.SuccessCount += 1
                        End If
                    Next

                    ' Only changed, not deleted rows reach Save, which is given the extension
                    ' type, the row's own ID and the parent project type ID.
                    For Each changedRow As DataRow In From changedItem In .ProjectTypeExtensionTypeGrid.Data Where (changedItem.Field(Of Boolean?)(Fields.ProjectTypeExtensionTypeGrid_Columns.COLUMN_HASCHANGED.ColumnName) = True) AndAlso (changedItem.Field(Of Boolean?)(Fields.ProjectTypeExtensionTypeGrid_Columns.COLUMN_ISDELETED.ColumnName) = False) Select changedItem
                        Dim rowSaveResult As ProcResult
                        rowSaveResult =
                            Helpers.RENNONOR.DataLayer.ProjectTypeExtensionType.Save(
                                                                                     changedRow.Field(Of Integer?)(Common.DAL.Silos.ProjectTypeExtensionType.Fields.EXTENSIONTYPEID),
                                                                                     changedRow.Field(Of Integer?)(Common.DAL.Silos.ProjectTypeExtensionType.Fields.PROJECTTYPEEXTENSIONTYPEID),
                                                                                     changedRow.Field(Of Integer?)(Common.DAL.Silos.ProjectTypeExtensionType.Fields.PROJECTTYPEID)
                                                                                     )

                        If Not rowSaveResult.Success Then
                            If rowSaveResult.IsNotValidation Then MainForm.LogScreenProcResultError(rowSaveResult)
                            changedRow.SetField(Of String)(Fields.ProjectTypeExtensionTypeGrid_Columns.COLUMN_ERRORTEXT.ColumnName, rowSaveResult.UserErrorMessage(Nothing, Nothing))
                            changedRow.SetField(Of Boolean)(Fields.ProjectTypeExtensionTypeGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
                            ' Created lazily as an empty copy of the grid's columns so the failed
                            ' row can be imported with its error flag and text.
                            If .ProjectTypeExtensionTypeGrid.ErrorData Is Nothing Then .ProjectTypeExtensionTypeGrid.ErrorData = .ProjectTypeExtensionTypeGrid.Data.Clone()
                            .ProjectTypeExtensionTypeGrid.ErrorData.ImportRow(changedRow)
                            .ProjectTypeExtensionTypeGrid.ErrorCount += 1
                        Else
                            .ProjectTypeExtensionTypeGrid.SuccessCount += 1
                        End If
                    Next
                End If

                ' Reflects the counts set during this save when the grid was dirty.
                Return .ProjectTypeExtensionTypeGrid.IsSuccess

            End With
        End Function

        ''' <summary>
        ''' Deletes the current project type by its ID and returns whether it worked; on failure the
        ''' user sees the message and only non-validation failures are logged.
        ''' </summary>
        Public Function Delete() As Boolean
            Dim deleteResult =
                    Helpers.RENNONOR.DataLayer.ProjectType.Delete(_cfg.Fields.ProjectTypeID)

            If deleteResult.Success Then
                Return True
            Else
                If deleteResult.IsNotValidation Then MainForm.LogScreenProcResultError(deleteResult)
                MessageBoxHelper.ShowOK(deleteResult.UserErrorMessage(Nothing, Nothing), False)
            End If
            Return False
        End Function
    End Class

End Namespace
