' Loads the team leave list screen's filter choices and grid rows, and merges rows held in the
' grid's error data back into freshly fetched rows. RefreshMainFilters fills each filter combo
' from a data layer lookup, applies first-load defaults from spawn parameters or the current year
' and user, then enables the filter button through Filters_IsValid, which checks date ranges and
' calls Filters_IsSelected. Refresh_Grid queries the list with whatever the filter controls
' currently hold, so the filters must be populated first for the query to reflect them. State is
' shared through the configuration's Fields and the FILTER_PANEL_DATA and Grid_DATA cache holders.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Structures
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures

Namespace TeamLeave.List


''' <summary>
''' Binds data to the filter panel and grid of one screen instance, reading and writing controls
''' only through the configuration passed in.
''' </summary>
Public Class DataBinder

    ''' <summary>
    ''' Gives access to the screen's controls, initialisation state, spawn parameters and abort
    ''' handling used by every method here.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Public Property IsDirty As Boolean = False

    Public Sub New(configuration As Configuration)
        _cfg = configuration
    End Sub

    ''' <summary>
    ''' Any failure is routed to SetAbortAndClose, and the Finally block reports a critical error
    ''' whenever the configuration has been flagged to abort, including by earlier code.
    ''' </summary>
    Public Sub Refresh_Grid()

        Try

            With _cfg.Fields

                ' Filter values are passed positionally, so their order must match the data layer
                ' signature; the fourth argument is always False.
                Grid_DATA.CacheItem = RENNONOR.DataLayer.TeamLeave_List.Get(.LeaveTypeIDFilterComboBox.SelectedValue,
                                                                        .LocationIDFilterComboBox.SelectedValue,
                                                                        .TeamMemberUIDFilterComboBox.SelectedValue,
                                                                        False,
                                                                        .IsNotApprovedFilterCheckBox.IsChecked.Value,
                                                                        .LeaveYearFilterComboBox.SelectedValue,
                                                                        .JobTitleIDFilterComboBox.SelectedValue,
                                                                        .FilterFromDateFilterDatePicker.Value,
                                                                        .FilterToDateFilterDatePicker.Value,
                                                                        .LeaveApproverUIDFilterComboBox.SelectedValue)


                ' A failed fetch becomes a ScreenDataException so the handler below can pass its
                ' parameter text and user message on.
                If Not Grid_DATA.CacheItem.Success Then
                    Throw New ScreenDataException(Grid_DATA.CacheItem)
                End If

                .Grid.ControlPermissions.RuntimePermissionType = PermissionType.GridEnabled

                Dim dt = Grid_DATA.CacheItem.Data
                ' Every fetched row starts valid, not deleted, unchanged and error free. Error
                ' rows are copied in by ItemArray, so their column layout must match this table
                ' after these additions, in the same order.
                dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                If .Grid.ErrorData IsNot Nothing Then

                    Dim errorText As New List(Of String)

                    For Each row As DataRow In .Grid.ErrorData.Rows
                        Dim key = row.Field(Of Integer?)(Fields.Grid_Columns.TeamLeaveID.ColumnName)
                        ' A row with a TeamLeaveID overwrites the matching fetched row; a row
                        ' without one is inserted. Example: error rows for ID 7 and an unsaved row
                        ' over fetched IDs 5 and 7 leave row 7 replaced and the unsaved row first.
                        If key.HasValue Then
                            Dim mergeOn = (From row1 As DataRow In dt.Rows Where row1.Field(Of Integer?)(Fields.Grid_Columns.TeamLeaveID.ColumnName) = key)
                            Dim rowToFix = (From row1 In mergeOn Select row1)
                            ' The ID no longer exists in the fresh data, so the error cannot be
                            ' shown; the message keeps the error text from its first asterisk
                            ' onward.
                            If Not rowToFix.Any Then
                                Dim text = row.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                errorText.Add($"{Fields.Grid_Columns.TeamLeaveID.ColumnName}: {key}{vbNewLine}{String.Concat(text.Substring(text.IndexOf("*"c)), vbNewLine)}")
                            Else
                                ' Only the first match is overwritten.
                                dt.Rows(dt.Rows.IndexOf(rowToFix(0))).ItemArray = row.ItemArray
                            End If
                        Else
                            Dim newRow As DataRow = dt.NewRow()
                            newRow.ItemArray = row.ItemArray
                            ' Inserting at position 0 puts rows without an ID above all fetched
                            ' rows.
                            dt.Rows.InsertAt(newRow, 0)
                        End If
                    Next

                    ' A single message lists every error row that could not be placed.
                    If errorText.Count > 0 Then
                        MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine}{vbNewLine}Rows affected:{vbNewLine}{vbNewLine}{String.Join(vbNewLine, errorText.ToArray)}")
                    End If

                    ' The error button column shows only if at least one error row reached the
                    ' grid. Example: 3 error rows with 1 unplaceable gives 3 > 1, visible; 2 rows
                    ' both unplaceable gives 2 > 2 false, hidden.
                    If .Grid.ErrorData.Rows.Count > errorText.Count Then
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.GridVisibleEnabled
                    Else
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.GridNotVisible
                    End If

                    ' Merged error rows differ from the stored data, so the grid is marked dirty.
                    .Grid.IsDirty = True
                Else
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.GridNotVisible
                    .Grid.IsDirty = False
                End If
                ' Clearing the error data stops a later refresh from merging the same rows again.
                .Grid.ErrorData = Nothing

                .Grid.RefreshGrid(dt, Nothing)

                ' Applied after the redraw so the GridEnabled permission set above takes effect on
                ' the new rows.
                .Grid.ControlPermissions.ApplyPermissionType()

            End With

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub


    ''' <summary>
    ''' Has no handler of its own, so a ScreenDataException from a failed lookup propagates to the
    ''' caller.
    ''' </summary>
    Public Sub RefreshMainFilters()

        With _cfg.Fields

            ' Suppresses events while combos are reloaded and values set, so these programmatic
            ' changes do not fire change handlers.
            WFSV.IsSuppressEvents = True

            ' On first load every filter starts empty before any defaults are applied.
            If Not _cfg.IsInitialised Then

                .LeaveYearFilterComboBox.SelectedValue = Nothing
                .LocationIDFilterComboBox.SelectedValue = Nothing
                .TeamMemberUIDFilterComboBox.SelectedValue = Nothing
                .LeaveApproverUIDFilterComboBox.SelectedValue = Nothing
                .LeaveTypeIDFilterComboBox.SelectedValue = Nothing
                .JobTitleIDFilterComboBox.SelectedValue = Nothing
                .FilterFromDateFilterDatePicker.Value = Nothing
                .FilterToDateFilterDatePicker.Value = Nothing
                .IsNotApprovedFilterCheckBox.IsChecked = False

            End If


            ' Each lookup follows one pattern: fetch into the cache holder, throw on failure, then
            ' initialise the combo with the data, a value field and a display field. The year uses
            ' the same field for both.
            FILTER_PANEL_DATA.LeaveYear_CACHEITEM = RENNONOR.DataLayer.CalendarYear.Get()
            If Not FILTER_PANEL_DATA.LeaveYear_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.LeaveYear_CACHEITEM)
            .LeaveYearFilterComboBox.Initialize(FILTER_PANEL_DATA.LeaveYear_CACHEITEM.Data, CalendarYear.Fields.CALENDARYEAR, CalendarYear.Fields.CALENDARYEAR)

            ' On first load the year comes from the spawn parameters when the screen was launched
            ' with them, otherwise from the system date, which yields Nothing if that date is
            ' Nothing.
            If Not _cfg.IsInitialised Then
                If Not _cfg.SpawnParameters.HasSpawnCallValue Then
                    .LeaveYearFilterComboBox.SelectedValue = RENNONOR.SysDate?.Year
                End If
                If _cfg.SpawnParameters.HasSpawnCallValue Then
                    .LeaveYearFilterComboBox.SelectedValue = _cfg.SpawnParameters.LeaveYear
                End If
            End If


            FILTER_PANEL_DATA.LocationID_CACHEITEM = RENNONOR.DataLayer.Location.Get()
            If Not FILTER_PANEL_DATA.LocationID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.LocationID_CACHEITEM)
            .LocationIDFilterComboBox.Initialize(FILTER_PANEL_DATA.LocationID_CACHEITEM.Data, Common.DAL.Silos.Location.Fields.LOCATIONID, Common.DAL.Silos.Location.Fields.LOCATIONNAME)

            FILTER_PANEL_DATA.LeaveApproverUID_CACHEITEM = RENNONOR.DataLayer.DBUser_SimpleList.Get()
            If Not FILTER_PANEL_DATA.LeaveApproverUID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.LeaveApproverUID_CACHEITEM)
            .LeaveApproverUIDFilterComboBox.Initialize(FILTER_PANEL_DATA.LeaveApproverUID_CACHEITEM.Data, DBUser_SimpleList.Fields.DBUSERID, DBUser_SimpleList.Fields.DISPLAYNAME)

            FILTER_PANEL_DATA.LeaveTypeID_CACHEITEM = RENNONOR.DataLayer.TeamLeaveType.Get()
            If Not FILTER_PANEL_DATA.LeaveTypeID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.LeaveTypeID_CACHEITEM)
            .LeaveTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.LeaveTypeID_CACHEITEM.Data, TeamLeaveType.Fields.LEAVETYPEID, TeamLeaveType.Fields.LEAVETYPENAME)

            FILTER_PANEL_DATA.JobTitleID_CACHEITEM = RENNONOR.DataLayer.JobTitle.Get(False)
            If Not FILTER_PANEL_DATA.JobTitleID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.JobTitleID_CACHEITEM)
            .JobTitleIDFilterComboBox.Initialize(FILTER_PANEL_DATA.JobTitleID_CACHEITEM.Data, Common.DAL.Silos.JobTitle.Fields.JOBTITLEID, Common.DAL.Silos.JobTitle.Fields.JOBTITLENAME)

            If Not _cfg.IsInitialised Then
                If Not _cfg.SpawnParameters.HasSpawnCallValue Then
                    .IsNotApprovedFilterCheckBox.IsChecked = False
                End If
            End If

            ' Loaded after the location combo because the member list is filtered by the selected
            ' location, which is still empty on first load.
            FILTER_PANEL_DATA.TeamMemberUID_CACHEITEM = RENNONOR.DataLayer.DBUser_SimpleList.Get(LocationID:=.LocationIDFilterComboBox.SelectedValue)
            If Not FILTER_PANEL_DATA.TeamMemberUID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.TeamMemberUID_CACHEITEM)
            .TeamMemberUIDFilterComboBox.Initialize(FILTER_PANEL_DATA.TeamMemberUID_CACHEITEM.Data, DBUser_SimpleList.Fields.DBUSERID, DBUser_SimpleList.Fields.DISPLAYNAME)

            ' The team member defaults to the spawned member, or to the signed-in user when no
            ' spawn values exist.
            If Not _cfg.IsInitialised Then
                If Not _cfg.SpawnParameters.HasSpawnCallValue Then
                    .TeamMemberUIDFilterComboBox.SelectedValue = WFSV.CurrentUser.UserID
                End If
                If _cfg.SpawnParameters.HasSpawnCallValue Then
                    .TeamMemberUIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.TeamMemberUID
                End If
            End If

            ' Events are re-enabled before validation so later user changes are handled normally.
            WFSV.IsSuppressEvents = False

            If _cfg.DataBinder.Filters_IsValid() Then
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ModalEnabled
            Else
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ModalDisabled
            End If

        End With

    End Sub


    ''' <summary>
    ''' Both date pickers must lie within their own minimum and maximum, and at least one filter
    ''' must be set. An empty date passes the range checks because a comparison with Nothing does
    ''' not yield True.
    ''' </summary>
    Public Function Filters_IsValid() As Boolean

        With _cfg.Fields

            If .FilterFromDateFilterDatePicker.Value < .FilterFromDateFilterDatePicker.MinValue Then Return False
            If .FilterFromDateFilterDatePicker.Value > .FilterFromDateFilterDatePicker.MaxValue Then Return False
            If .FilterToDateFilterDatePicker.Value < .FilterToDateFilterDatePicker.MinValue Then Return False
            If .FilterToDateFilterDatePicker.Value > .FilterToDateFilterDatePicker.MaxValue Then Return False

            If Not Filters_IsSelected() Then Return False

            Return True

        End With

    End Function


    ''' <summary>
    ''' Clears the validation label first, returns True at the first filter that holds a value, and
    ''' leaves the prompt in the label only when none does.
    ''' </summary>
    Public Function Filters_IsSelected() As Boolean
        With _cfg.Fields

            .Filter_ValidationLabel.Caption = ""

            If .LeaveYearFilterComboBox.SelectedValue.HasValue Then Return True
            If .LocationIDFilterComboBox.SelectedValue.HasValue Then Return True
            If .TeamMemberUIDFilterComboBox.SelectedValue.HasValue Then Return True
            If .LeaveApproverUIDFilterComboBox.SelectedValue.HasValue Then Return True
            If .LeaveTypeIDFilterComboBox.SelectedValue.HasValue Then Return True
            If .JobTitleIDFilterComboBox.SelectedValue.HasValue Then Return True
            If .FilterFromDateFilterDatePicker.Value.HasValue Then Return True
            If .FilterToDateFilterDatePicker.Value.HasValue Then Return True
            ' An unset checkbox state counts as not selected, the same as unchecked.
            If .IsNotApprovedFilterCheckBox.IsChecked Then Return True

            .Filter_ValidationLabel.Caption = "Please select at least one filter"

            Return False

        End With

    End Function


End Class

End Namespace
