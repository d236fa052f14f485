Namespace Project.List

''' <summary>
''' Loads the filter selectors and the project grid for the list screen. All state is read from and
''' written to the Configuration passed in.
''' </summary>
Public Class DataBinder

    Private ReadOnly _cfg As Configuration

    Public Property IsDirty As Boolean = False

#Region " METHODS "

    Public Sub New(configuration As Configuration)
        'Set the state controller reference
        _cfg = configuration
    End Sub

    ''' <summary>
    ''' Fetches with the current filters, merges any ErrorData into the result and binds it. All
    ''' failures are routed to SetAbortAndClose rather than thrown to the caller.
    ''' </summary>
    Public Sub Refresh_Grid()

        Dim f As Fields = _cfg.Fields

        Try

            'Fetch data
            Grid_DATA.CacheItem = RENNONOR.DataLayer.Project_List.Get(f.AssignedToUIDFilterComboBox.SelectedValue,
                                                                f.ClientID,
                                                                f.FilterTaxYearFilterComboBox.SelectedValue,
                                                                f.OfficeIDFilterComboBox.SelectedValue,
                                                                f.ProjectComplexityIDFilterComboBox.SelectedValue,
                                                                f.ProjectTypeIDFilterComboBox.SelectedValue,
                                                                f.TaxAuthorityIDFilterComboBox.SelectedValue,
                                                                f.AdminUIDFilterComboBox.SelectedValue,
                                                                f.TaxContactUIDFilterComboBox.SelectedValue,
                                                                f.FilterWorkflowStatusIDFilterComboBox.SelectedValue,
                                                                f.ProjectStatusIDFilterComboBox.SelectedValue,
                                                                f.HasNoParentProjectFilterCheckBox.IsChecked.Value,
                                                                f.TeamMemberUIDFilterComboBox.SelectedValue,
                                                                f.CompletedDateFromFilterDatePicker.Value,
                                                                f.CompletedDateToFilterDatePicker.Value)

            'Invalid result -> fatal error encountered
            If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem)

            'Do not refresh the grid until we have processed errors
            f.Grid.ControlPermissions.RuntimePermissionType = PermissionType.Enabled

            'Setup columns
            Dim Data As DataTable = Grid_DATA.CacheItem.Data
            ' Error rows are copied into grid rows by ItemArray, position for position, so
            ' ErrorData must carry the fetched columns followed by these five in this order.
            ' Adding them after the fetch leaves the fetched column positions unchanged, and rows
            ' already in the table take each DefaultValue.
            Data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
            Data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            Data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            Data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            Data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

            'Process data errors
            If f.Grid.ErrorData IsNot Nothing Then

                'Stores unmatched keys from error data
                Dim UnmatchedKeys As New List(Of String)

                'Reset the grid by iterating Error data and:
                '   a) Updating the grid row with the row error (with row error flag); or
                '   b) Inserting a new row at the top which was lost when the grid was last refreshed
                For Each e_row As DataRow In f.Grid.ErrorData.Rows

                    'First you need to find the row to replace by it's key.
                    Dim Key As Integer? = e_row.Field(Of Integer?)(Fields.Grid_Columns.ProjectID.ColumnName)

                    'Merge to grid: If row exists PK fetch into MEM, write value you want to update, else update the one...
                    'Needs to handle a lost FK ie. row added at top disappears when composite grid query used
                    If Key.HasValue Then

                        'For "matched" rows, replace the row data in 'Data' from the error data row to ensure that the error text is also populated for the row
                        Dim r As IEnumerable(Of DataRow) = (From row As DataRow In Data.Rows Where
                            row.Field(Of Integer?)(Fields.Grid_Columns.ProjectID.ColumnName) = Key).Select(Function(row) row)

                        'If we have no row matching PK, then add error text to run-time store
                        If Not r.Any() Then

                            'Add error to run-time collection
                            Dim et As String = e_row.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                            ' The error text must contain "*". Only the part from the first "*"
                            ' onward is listed, so "Save failed *Name required" becomes "*Name
                            ' required". With no "*", Substring(-1) throws and the screen aborts
                            ' through the catch below.
                            UnmatchedKeys.Add($"{Fields.Grid_Columns.ProjectID.ColumnName}: {Key}{vbCrLf}{et.Substring(et.IndexOf("*"c)) & vbCrLf}")

                        Else

                            'Overwrite row with error data text
                            Data.Rows(Data.Rows.IndexOf(r.ElementAtOrDefault(0))).ItemArray() = e_row.ItemArray

                        End If

                    Else

                        'Insert a new row on top of grid
                        Dim new_row As DataRow = Data.NewRow()
                        new_row.ItemArray() = e_row.ItemArray
                        ' Rows with no ProjectID cannot be matched, so they are always put back at
                        ' the top. Each insert goes above the previous one, so error rows A then B
                        ' end up shown as B, A.
                        Data.Rows.InsertAt(new_row, 0)

                    End If

                Next

                'Any unmatched keys can be shown to the user
                If UnmatchedKeys.Count > 0 Then MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf & vbCrLf}Rows affected:{vbCrLf & vbCrLf}{String.Join(vbCrLf, UnmatchedKeys.ToArray())}")

                'Show error all rows if at least one row error is not related to a grid row.
                If f.Grid.ErrorData.Rows.Count > UnmatchedKeys.Count Then
                    ' True when at least one error row reached the grid, either matched or
                    ' inserted. For example, 3 error rows with 1 unmatched key keep the error
                    ' column visible, while 2 rows with 2 unmatched keys hide it.
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Disabled
                Else
                    ' Every error row was unmatched, so no grid row carries an error.
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                End If

                ' Set whenever ErrorData was present, even if every error row went unmatched and
                ' only the message box showed them.
                f.Grid.IsDirty = True

            Else

                Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                f.Grid.IsDirty = False

            End If

            ' ErrorData is consumed once. Clearing it before binding stops the same errors being
            ' merged again on the next refresh.
            f.Grid.ErrorData = Nothing
            f.Grid.RefreshGrid(Data)
            ' Applies the runtime and error-column permissions set above, after the new data is
            ' bound.
            f.Grid.ControlPermissions.ApplyPermissionType()

        Catch ex As ScreenDataException

            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception

            _cfg.SetAbortAndClose(ex)

        Finally

            ' Runs on success as well, so an abort flag already set on _cfg still raises the
            ' critical error.
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

        End Try

    End Sub

    ''' <summary>
    ''' Reloads every filter dataset, applying first-load defaults and spawn values only while _cfg
    ''' is not initialised. Failures in the numbered steps are thrown to the caller, and event
    ''' suppression is switched off only after all of them succeed. Only PostFilterInitialise is
    ''' handled here.
    ''' </summary>
    Public Sub RefreshMainFilters()

        Dim f As Fields = _cfg.Fields

        'Suppress selector events during reset
        WFSV.IsSuppressEvents = True

        'Initialise all main filters
        If Not _cfg.IsInitialised Then

            ' Only cleared on first load; later calls reload the lists but leave the current
            ' selections in place.
            f.TaxContactUIDFilterComboBox.SelectedValue = Nothing
            f.AdminUIDFilterComboBox.SelectedValue = Nothing
            f.ClientID = Nothing
            f.FilterWorkflowStatusIDFilterComboBox.SelectedValue = Nothing
            f.FilterTaxYearFilterComboBox.SelectedValue = Nothing
            f.TaxAuthorityIDFilterComboBox.SelectedValue = Nothing
            f.ProjectTypeIDFilterComboBox.SelectedValue = Nothing
            f.HasNoParentProjectFilterCheckBox.IsChecked = False
            f.OfficeIDFilterComboBox.SelectedValue = Nothing
            f.ProjectComplexityIDFilterComboBox.SelectedValue = Nothing
            f.AssignedToUIDFilterComboBox.SelectedValue = Nothing
            f.TeamMemberUIDFilterComboBox.SelectedValue = Nothing
            f.ProjectStatusIDFilterComboBox.SelectedValue = Nothing
            f.CompletedDateFromFilterDatePicker.Value = Nothing
            f.CompletedDateToFilterDatePicker.Value = Nothing

        End If

        '1. Fetch User selector dataset
        FILTER_PANEL_DATA.TaxContactUID_CACHEITEM = RENNONOR.DataLayer.DBUser_TeamRole.Get(False, False, True)
        'Invalid result -> fatal error encountered
        If Not FILTER_PANEL_DATA.TaxContactUID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.TaxContactUID_CACHEITEM)

        f.TaxContactUIDFilterComboBox.Initialize(FILTER_PANEL_DATA.TaxContactUID_CACHEITEM.Data, DAL.Silos.DBUser_TeamRole.Fields.DBUSERID, DAL.Silos.DBUser_TeamRole.Fields.DISPLAYNAME)

        'Refresh Manager selector
        FILTER_PANEL_DATA.AdminUID_CACHEITEM = RENNONOR.DataLayer.DBUser_TeamRole.Get(True, False, False)
        'Invalid result -> fatal error encountered
        If Not FILTER_PANEL_DATA.AdminUID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.AdminUID_CACHEITEM)

        f.AdminUIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AdminUID_CACHEITEM.Data, DAL.Silos.DBUser_TeamRole.Fields.DBUSERID, DAL.Silos.DBUser_TeamRole.Fields.DISPLAYNAME)

        'Refresh clients selector
        If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then
            ' Spawn values are applied only on first load; later reloads keep whatever the user
            ' has chosen since.
            f.ClientID = _cfg.SpawnParameters.ClientID
        End If

        '2. Fetch Repeater workflow status selector dataset
        FILTER_PANEL_DATA.FilterWorkflowStatusID_CACHEITEM = RENNONOR.DataLayer.WorkflowStatus_SimpleList.Get(False, False)
        'Invalid result -> fatal error encountered
        If Not FILTER_PANEL_DATA.FilterWorkflowStatusID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.FilterWorkflowStatusID_CACHEITEM)

        'Apply default EA for Repeaters at initialisation only.
        f.FilterWorkflowStatusIDFilterComboBox.Initialize(FILTER_PANEL_DATA.FilterWorkflowStatusID_CACHEITEM.Data, DAL.Silos.WorkflowStatus_SimpleList.Fields.WORKFLOWSTATUSID, DAL.Silos.WorkflowStatus_SimpleList.Fields.WORKFLOWSTATUSNAME)
        If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then
            ' This default only applies on first load without spawn values, so a screen opened
            ' with a client and tax year is not narrowed by it.
            f.FilterWorkflowStatusIDFilterComboBox.SelectedValue = -1
        End If

        '3. Fetch load-time tax year dataset
        FILTER_PANEL_DATA.FilterTaxYear_CACHEITEM = RENNONOR.DataLayer.CalendarYear.Get(True, False, False, False, False, False, False, Nothing, False, True, Nothing)
        'Invalid result -> fatal error encountered
        If Not FILTER_PANEL_DATA.FilterTaxYear_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.FilterTaxYear_CACHEITEM)

        'Apply default EA for Repeaters at initialisation only.
        f.FilterTaxYearFilterComboBox.Initialize(FILTER_PANEL_DATA.FilterTaxYear_CACHEITEM.Data, DAL.Silos.CalendarYear.Fields.CALENDARYEAR, DAL.Silos.CalendarYear.Fields.CALENDARYEAR)
        If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then
            f.FilterTaxYearFilterComboBox.SelectedValue = _cfg.SpawnParameters.FilterTaxYear
        End If

        '4. Fetch tax authority dataset
        FILTER_PANEL_DATA.TaxAuthorityID_CACHEITEM = RENNONOR.DataLayer.TaxAuthority.Get(False, Nothing)
        'Invalid result -> fatal error encountered
        If Not FILTER_PANEL_DATA.TaxAuthorityID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.TaxAuthorityID_CACHEITEM)

        'Initialise the Tax Authority selector
        f.TaxAuthorityIDFilterComboBox.Initialize(FILTER_PANEL_DATA.TaxAuthorityID_CACHEITEM.Data, DAL.Silos.TaxAuthority.Fields.TAXAUTHORITYID, DAL.Silos.TaxAuthority.Fields.TAXAUTHORITYNAME)
        If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then
            ' Checked is the default. Filters_IsSelected counts only an unchecked box as a chosen
            ' filter, so this default alone does not count as a selection.
            f.HasNoParentProjectFilterCheckBox.IsChecked = True
        End If

        '5. Fetch Office dataset
        FILTER_PANEL_DATA.OfficeID_CACHEITEM = RENNONOR.DataLayer.Office_SimpleList.Get(Nothing)
        'Invalid result -> fatal error encountered
        If Not FILTER_PANEL_DATA.OfficeID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.OfficeID_CACHEITEM)

        'Initialise the Office selector
        f.OfficeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.OfficeID_CACHEITEM.Data, DAL.Silos.Office_SimpleList.Fields.OFFICEID, DAL.Silos.Office_SimpleList.Fields.OFFICENAME)

        '6. Fetch Project Complexity dataset
        FILTER_PANEL_DATA.ProjectComplexityID_CACHEITEM = RENNONOR.DataLayer.ProjectComplexity.Get(Nothing)
        'Invalid result -> fatal error encountered
        If Not FILTER_PANEL_DATA.ProjectComplexityID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ProjectComplexityID_CACHEITEM)

        'Initialise the Project Complexity selector
        f.ProjectComplexityIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProjectComplexityID_CACHEITEM.Data, DAL.Silos.ProjectComplexity.Fields.PROJECTCOMPLEXITYID, DAL.Silos.ProjectComplexity.Fields.PROJECTCOMPLEXITYNAME)

        '7. Fetch dataset for AssignedToUID
        FILTER_PANEL_DATA.AssignedToUID_CACHEITEM = RENNONOR.DataLayer.DBUser_SimpleList.Get(Nothing, Nothing, False)
        'Invalid result -> fatal error encountered
        If Not FILTER_PANEL_DATA.AssignedToUID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.AssignedToUID_CACHEITEM)

        'Initialise the UserID selector
        f.AssignedToUIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AssignedToUID_CACHEITEM.Data, DAL.Silos.DBUser_SimpleList.Fields.DBUSERID, DAL.Silos.DBUser_SimpleList.Fields.DISPLAYNAME)

        '8. Fetch dataset for TeamMemberUID
        FILTER_PANEL_DATA.TeamMemberUID_CACHEITEM = RENNONOR.DataLayer.DBUser_SimpleList.Get(Nothing, Nothing, False)
        'Invalid result -> fatal error encountered
        If Not FILTER_PANEL_DATA.TeamMemberUID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.TeamMemberUID_CACHEITEM)

        'Initialise the UserID selector
        f.TeamMemberUIDFilterComboBox.Initialize(FILTER_PANEL_DATA.TeamMemberUID_CACHEITEM.Data, DAL.Silos.DBUser_SimpleList.Fields.DBUSERID, DAL.Silos.DBUser_SimpleList.Fields.DISPLAYNAME)

        '9. Fetch load-time project status dataset
        FILTER_PANEL_DATA.ProjectStatusID_CACHEITEM = RENNONOR.DataLayer.ProjectStatus.Get()
        'Invalid result -> fatal error encountered
        If Not FILTER_PANEL_DATA.ProjectStatusID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ProjectStatusID_CACHEITEM)

        f.ProjectStatusIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProjectStatusID_CACHEITEM.Data, DAL.Silos.ProjectStatus.Fields.PROJECTSTATUSID, DAL.Silos.ProjectStatus.Fields.PROJECTSTATUSNAME)

        'Add type data based on selected Tax Authority
        If f.TaxAuthorityIDFilterComboBox.SelectedValue Is Nothing Then
            ' Project types are listed per tax authority. With no authority the type is cleared
            ' and disabled, so no type from an earlier authority's list stays selected. This
            ' relies on the authority selector being set up in step 4 first.
            f.ProjectTypeIDFilterComboBox.SelectedValue = Nothing
            f.ProjectTypeIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Disabled
        Else
            ' Reloaded on every call, so calling this again after the authority changes gives the
            ' matching type list.
            FILTER_PANEL_DATA.ProjectTypeID_CACHEITEM = RENNONOR.DataLayer.ProjectType_SimpleList.Get(False, Nothing, f.TaxAuthorityIDFilterComboBox.SelectedValue, False)
            'Invalid result -> fatal error encountered
            If Not FILTER_PANEL_DATA.ProjectTypeID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ProjectTypeID_CACHEITEM)

            f.ProjectTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProjectTypeID_CACHEITEM.Data, DAL.Silos.ProjectType_SimpleList.Fields.PROJECTTYPEID, DAL.Silos.ProjectType_SimpleList.Fields.PROJECTTYPECODE)
            f.ProjectTypeIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
        End If

        'Update client selector display
        ClientIDFilterSelector_SetDisplayValue()

        'Enable selector and all subsequent selector events
        WFSV.IsSuppressEvents = False

        ' Runs after events are re-enabled and every selector is set, so the button reflects the
        ' final filter state. This also updates the validation label.
        If _cfg.DataBinder.Filters_IsValid() Then
            f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
            f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
        End If

        'PostFilterInitialise 
        Try

            ' Only this step is caught here. A result with a message is treated as fatal, just
            ' like a failed fetch.
            _cfg.CustomMethodResult = _cfg.CustomMethods.PostFilterInitialise()

            'Invalid result -> fatal error encountered
            If _cfg.CustomMethodResult.HasMessage Then Throw New ScreenDataException(_cfg.CustomMethodResult)

        Catch ex As ScreenDataException

            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception

            _cfg.SetAbortAndClose(ex)

        Finally

            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

        End Try

    End Sub

    ''' <summary>
    ''' Date ranges are checked first. A date outside its picker's MinValue..MaxValue makes the
    ''' filters invalid whatever else is selected.
    ''' </summary>
    Public Function Filters_IsValid() As Boolean

        With _cfg.Fields

            'Check for invalid date combinations
            If .CompletedDateFromFilterDatePicker.Value < .CompletedDateFromFilterDatePicker.MinValue OrElse
            .CompletedDateFromFilterDatePicker.Value > .CompletedDateFromFilterDatePicker.MaxValue Then
                ' Returns before Filters_IsSelected, so the validation label is not updated for an
                ' out-of-range date.
                Return False
            ElseIf .CompletedDateToFilterDatePicker.Value < .CompletedDateToFilterDatePicker.MinValue OrElse
            .CompletedDateToFilterDatePicker.Value > .CompletedDateToFilterDatePicker.MaxValue Then
                Return False
            Else
                Return Filters_IsSelected()
            End If

        End With

    End Function

    ''' <summary>
    ''' Clears the label first so an earlier message disappears once any filter is chosen. The first
    ''' non-empty filter returns, so the order of checks does not change the result.
    ''' </summary>
    Public Function Filters_IsSelected() As Boolean

        With _cfg.Fields
            .Filter_ValidationLabel.Caption = ""
            If .TaxContactUIDFilterComboBox.SelectedValue IsNot Nothing Then
                Return True
            ElseIf .AdminUIDFilterComboBox.SelectedValue IsNot Nothing Then
                Return True
            ElseIf .ClientID IsNot Nothing Then
                Return True
            ElseIf .FilterWorkflowStatusIDFilterComboBox.SelectedValue IsNot Nothing Then
                Return True
            ElseIf .FilterTaxYearFilterComboBox.SelectedValue IsNot Nothing Then
                Return True
            ElseIf .TaxAuthorityIDFilterComboBox.SelectedValue IsNot Nothing Then
                Return True
            ElseIf .ProjectTypeIDFilterComboBox.SelectedValue IsNot Nothing Then
                Return True
            ElseIf Not .HasNoParentProjectFilterCheckBox.IsChecked Then
                Return True
            ElseIf .OfficeIDFilterComboBox.SelectedValue IsNot Nothing Then
                Return True
            ElseIf .ProjectComplexityIDFilterComboBox.SelectedValue IsNot Nothing Then
                Return True
            ElseIf .AssignedToUIDFilterComboBox.SelectedValue IsNot Nothing Then
                Return True
            ElseIf .TeamMemberUIDFilterComboBox.SelectedValue IsNot Nothing Then
                Return True
            ElseIf .ProjectStatusIDFilterComboBox.SelectedValue IsNot Nothing Then
                Return True
            ElseIf .CompletedDateFromFilterDatePicker.Value IsNot Nothing Then
                Return True
            ElseIf .CompletedDateToFilterDatePicker.Value IsNot Nothing Then
                Return True
            Else
                .Filter_ValidationLabel.Caption = "Please select at least one filter"
                Return False
            End If

        End With

    End Function

    ''' <summary>
    ''' A ClientID whose client is no longer found blanks the display text but stays set. It still
    ''' filters the grid and still counts in Filters_IsSelected. A failed lookup throws to the
    ''' caller.
    ''' </summary>
    Public Sub ClientIDFilterSelector_SetDisplayValue()

        With _cfg.Fields

            If .ClientID IsNot Nothing Then

                Dim cr As CacheItem = RENNONOR.DataLayer.Client_Search.Get(Nothing, .ClientID, False)

                If cr.Success Then

                    If cr.IsEmpty Then
                        .ClientIDFilterSelector.Value = Nothing
                    Else
                        .ClientIDFilterSelector.Value = cr.Data.Rows(0).Field(Of String)(DAL.Silos.Client_Search.Fields.CLIENTNAME)
                    End If

                Else

                    Throw New ScreenDataException(cr)

                End If

            Else

                .ClientIDFilterSelector.Value = Nothing

            End If

        End With

    End Sub

#End Region

End Class

End Namespace
