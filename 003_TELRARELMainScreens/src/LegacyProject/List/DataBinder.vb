' Loads and binds the data for a project list screen: lookup lists for the filter panel, the
' filtered grid rows, and the client name shown in the client selector. RefreshMainFilters fills
' the filter combos and applies spawn parameters. Its final step uses Filters_IsValid, which calls
' Filters_IsSelected, to decide whether the filter button is shown. Refresh_Grid then queries with
' the current filter values, adds bookkeeping columns, and merges in rows held in the grid's
' ErrorData before binding. All state is reached through the shared Configuration, its Fields, and
' the FILTER_PANEL_DATA and Grid_DATA cache items.
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.Helpers

Namespace LegacyProject.List
''' <summary>
''' Holds no data of its own beyond the configuration; every method reads and writes the screen's
''' controls through _cfg.Fields.
''' </summary>
Public Class DataBinder
    ''' <summary>
    ''' Shared screen configuration giving access to the controls (Fields), the initialised and
    ''' abort flags, spawn parameters and the critical-error path.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Private _IsDirty As Boolean
    Public Property IsDirty() As Boolean
        Get
            Return _IsDirty
        End Get
        Set(ByVal value As Boolean)
            _IsDirty = value
        End Set
    End Property

    ''' <summary>
    ''' The configuration is stored as given; nothing is loaded until RefreshMainFilters or
    ''' Refresh_Grid is called.
    ''' </summary>
    Public Sub New(configuration As Configuration)
        IsDirty = False
        _cfg = configuration
    End Sub

    ''' <summary>
    ''' Passes each filter's selected value, which may be empty, straight to the list query. A
    ''' failed query or any other exception is routed through SetAbortAndClose instead of reaching
    ''' the caller.
    ''' </summary>
    Public Sub Refresh_Grid()
        Dim f = _cfg.Fields
        Try
            Grid_DATA.CACHEITEM = RENNONOR.DataLayer.LegacyProject_List.Get(
                f.AdminUIDFilterComboBox.SelectedValue,
                f.FileHolderUIDFilterComboBox.SelectedValue,
                f.ProjectComplexityIDFilterComboBox.SelectedValue,
                f.ProjectTypeIDFilterComboBox.SelectedValue,
                f.TaxContactUIDFilterComboBox.SelectedValue,
                f.FilterTaxYearFilterComboBox.SelectedValue,
                f.ClientID,
                f.OfficeIDFilterComboBox.SelectedValue,
                f.LegacyProjectStatusIDFilterComboBox.SelectedValue,
                f.IsConvertibleFilterCheckBox.IsChecked.Value,
                f.TeamMemberUIDFilterComboBox.SelectedValue
              )
            'only throw execption if it was an error
            If (Grid_DATA.CACHEITEM.Success = False) Then
                ' A ScreenDataException is caught by the matching handler below, which passes its
                ' message, parameter text and user message to SetAbortAndClose.
                Throw New Common.Structures.ScreenDataException(Grid_DATA.CACHEITEM, False, False)
            End If

            f.Grid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.Write  'hard-reset normal permissions. If no access, this will be set to hidden by grid.RefreshGrid() below

            ' The five columns added next carry defaults, so each fetched row starts valid, not
            ' deleted, unchanged, with no error flag and empty error text.
            Dim dt As DataTable = Grid_DATA.CACHEITEM.Data

            'RowError and HasErrors can be appended to the returned datatable just like any other value
            dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
            dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

            ' ErrorData is non-null when rows with errors were kept from an earlier attempt; those
            ' rows are merged back into the fresh table instead of being lost.
            If f.Grid.ErrorData IsNot Nothing Then
                'A datarow might have been deleted on refresh from the db and cannot be added as an error the second time. But if we've saved specific rows out of many that had errors and we no longer need to display it as an error, it doesn't matter.
                Dim rowsWithErrorsThatCannotBeReadded As Generic.List(Of String) = New Generic.List(Of String)
                For Each errorDataRow As DataRow In f.Grid.ErrorData.Rows
                    ' The ID is read as nullable because rows the user added but never committed
                    ' have no ID yet.
                    Dim currentRowsUniqueID As Integer? = errorDataRow.Field(Of Integer?)(Fields.Grid_Columns.LegacyProjectID.ColumnName)

                    If currentRowsUniqueID.HasValue Then
                        ' The nullable comparison yields Nothing when a fetched row has no ID, so
                        ' such rows never match.
                        Dim rows = From row As DataRow In dt.Rows Where row.Field(Of Integer?)(Fields.Grid_Columns.LegacyProjectID.ColumnName) = currentRowsUniqueID Select row
                        If Not rows.Any Then
                            'The row no longer exists, so an error cannot be re-added
                            Dim errorText = errorDataRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                            ' Produces an entry like "LegacyProjectID: 42", a newline, then the
                            ' error text from its first asterisk onward.
                            rowsWithErrorsThatCannotBeReadded.Add(String.Format("{0}: {1}{2}{3}", Fields.Grid_Columns.LegacyProjectID.ColumnName, currentRowsUniqueID, vbNewLine, If(errorText.Substring(errorText.IndexOf("*"c)) & vbNewLine, "")))
                        Else
                            'The row exists, reapply the error
                            dt.Rows(dt.Rows.IndexOf(rows(0))).ItemArray = errorDataRow.ItemArray
                        End If
                    Else
                        'The data values in the error table are newly entered values not yet commited, so its a datarow that cannot be matched with a pk. Re-add it as a brand new row, but with actual error data included.
                        Dim newRowWithErrors = dt.NewRow
                        newRowWithErrors.ItemArray = errorDataRow.ItemArray
                        ' Uncommitted rows go back in at index 0, so they appear at the top of the
                        ' grid ahead of fetched rows.
                        dt.Rows.InsertAt(newRowWithErrors, 0)
                    End If
                Next

                If rowsWithErrorsThatCannotBeReadded.Count > 0 Then
                    ' All rows that vanished are reported in one dialog, each entry separated by a
                    ' newline.
                    MessageBoxHelper.ShowOK(
                        String.Format(
                            "Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}",
                            vbNewLine & vbNewLine,
                            vbNewLine & vbNewLine,
                            String.Join(vbNewLine, rowsWithErrorsThatCannotBeReadded.ToArray)
                        ),
                        False
                    )
                End If

                ' Example: 3 error rows, 1 of which vanished, gives 3 > 1, so the error button
                ' column is shown read-only. If all 3 vanished, 3 > 3 is false and it is hidden.
                ' Uncommitted rows without an ID count as re-added.
                If f.Grid.ErrorData.Rows.Count > rowsWithErrorsThatCannotBeReadded.Count Then
                    'Not all error rows could not be readded as rows so show the popup errors
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
                Else
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
                End If

                ' The grid stays dirty because restored error rows still hold unsaved values.
                f.Grid.IsDirty = True
            Else
                Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
                f.Grid.IsDirty = False
            End If

            ' Cleared before binding so the same errors are not merged again on the next refresh.
            f.Grid.ErrorData = Nothing
            f.Grid.RefreshGrid(dt, Nothing)
            ' Applied after RefreshGrid, which may have changed the runtime permission from the
            ' Write value set above.
            f.Grid.ControlPermissions.ApplyPermissionType()

        Catch scrEx As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(scrEx, scrEx.Message, scrEx.ParameterText, scrEx.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
        Finally
            ' Finally runs after either handler, so an abort set there reaches
            ' ScreenCriticalError. An abort flag already set on the configuration also triggers
            ' it.
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds every filter combo's list each call. Filter selections are cleared and spawn values
    ''' applied only while the screen is not yet initialised; later calls keep the user's
    ''' selections. Failed lookups throw ScreenDataException to the caller, because this method has
    ''' no handler.
    ''' </summary>
    Public Sub RefreshMainFilters()
        Dim f = _cfg.Fields
        ' Event suppression stays on while values are cleared and combos re-initialised, and is
        ' turned off near the end.
        WFSV.IsSuppressEvents = True

        If Not _cfg.IsInitialised Then
            f.FileHolderUIDFilterComboBox.SelectedValue = Nothing
            f.ClientID = Nothing
            f.FilterTaxYearFilterComboBox.SelectedValue = Nothing
            f.ProjectTypeIDFilterComboBox.SelectedValue = Nothing
            f.OfficeIDFilterComboBox.SelectedValue = Nothing
            f.TaxContactUIDFilterComboBox.SelectedValue = Nothing
            f.AdminUIDFilterComboBox.SelectedValue = Nothing
            f.ProjectComplexityIDFilterComboBox.SelectedValue = Nothing
            f.LegacyProjectStatusIDFilterComboBox.SelectedValue = Nothing
            f.TeamMemberUIDFilterComboBox.SelectedValue = Nothing
            f.IsConvertibleFilterCheckBox.IsChecked = False
        End If

        ' Each lookup follows the same steps: fetch into its cache item, throw on failure, then
        ' bind the combo with a value field and a display field. The same user list call is made
        ' separately for the four user combos.
        FILTER_PANEL_DATA.FileHolderUID_CACHEITEM = RENNONOR.DataLayer.DBUser_SimpleList.Get(Nothing, Nothing, False)
        If (FILTER_PANEL_DATA.FileHolderUID_CACHEITEM.Success = False) Then Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.FileHolderUID_CACHEITEM, False, False)
        f.FileHolderUIDFilterComboBox.Initialize(FILTER_PANEL_DATA.FileHolderUID_CACHEITEM.Data, Common.DAL.Silos.DBUser_SimpleList.Fields.DBUSERID, Common.DAL.Silos.DBUser_SimpleList.Fields.DISPLAYNAME)
        'apply main filters to controls
        If Not _cfg.IsInitialised _
            AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then

            ' A client passed in by the caller that opened the screen is applied on first load
            ' only, so a later refresh does not overwrite the user's choice.
            f.ClientID = _cfg.SpawnParameters.ClientID
        End If

        FILTER_PANEL_DATA.FilterTaxYear_CACHEITEM = RENNONOR.DataLayer.CalendarYear.Get(True, False, True, False, False, False, False, Nothing, False, False, Nothing)
        If (FILTER_PANEL_DATA.FilterTaxYear_CACHEITEM.Success = False) Then Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.FilterTaxYear_CACHEITEM, False, False)
        ' The calendar year serves as both the stored value and the displayed text.
        f.FilterTaxYearFilterComboBox.Initialize(FILTER_PANEL_DATA.FilterTaxYear_CACHEITEM.Data, Common.DAL.Silos.CalendarYear.Fields.CALENDARYEAR, Common.DAL.Silos.CalendarYear.Fields.CALENDARYEAR)

        FILTER_PANEL_DATA.ProjectTypeID_CACHEITEM = RENNONOR.DataLayer.ProjectType_SimpleList.Get(False, Nothing, Nothing, False)
        If (FILTER_PANEL_DATA.ProjectTypeID_CACHEITEM.Success = False) Then Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.ProjectTypeID_CACHEITEM, False, False)
        f.ProjectTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProjectTypeID_CACHEITEM.Data, Common.DAL.Silos.ProjectType_SimpleList.Fields.PROJECTTYPEID, Common.DAL.Silos.ProjectType_SimpleList.Fields.PROJECTTYPECODE)

        FILTER_PANEL_DATA.OfficeID_CACHEITEM = RENNONOR.DataLayer.Office_SimpleList.Get(Nothing)
        If (FILTER_PANEL_DATA.OfficeID_CACHEITEM.Success = False) Then Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.OfficeID_CACHEITEM, False, False)
        f.OfficeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.OfficeID_CACHEITEM.Data, Common.DAL.Silos.Office_SimpleList.Fields.OFFICEID, Common.DAL.Silos.Office_SimpleList.Fields.OFFICENAME)

        FILTER_PANEL_DATA.TaxContactUID_CACHEITEM = RENNONOR.DataLayer.DBUser_SimpleList.Get(Nothing, Nothing, False)
        If (FILTER_PANEL_DATA.TaxContactUID_CACHEITEM.Success = False) Then Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.TaxContactUID_CACHEITEM, False, False)
        f.TaxContactUIDFilterComboBox.Initialize(FILTER_PANEL_DATA.TaxContactUID_CACHEITEM.Data, Common.DAL.Silos.DBUser_SimpleList.Fields.DBUSERID, Common.DAL.Silos.DBUser_SimpleList.Fields.DISPLAYNAME)

        FILTER_PANEL_DATA.AdminUID_CACHEITEM = RENNONOR.DataLayer.DBUser_SimpleList.Get(Nothing, Nothing, False)
        If (FILTER_PANEL_DATA.AdminUID_CACHEITEM.Success = False) Then Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.AdminUID_CACHEITEM, False, False)
        f.AdminUIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AdminUID_CACHEITEM.Data, Common.DAL.Silos.DBUser_SimpleList.Fields.DBUSERID, Common.DAL.Silos.DBUser_SimpleList.Fields.DISPLAYNAME)

        FILTER_PANEL_DATA.ProjectComplexityID_CACHEITEM = RENNONOR.DataLayer.ProjectComplexity.Get(Nothing)
        If (FILTER_PANEL_DATA.ProjectComplexityID_CACHEITEM.Success = False) Then Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.ProjectComplexityID_CACHEITEM, False, False)
        f.ProjectComplexityIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProjectComplexityID_CACHEITEM.Data, Common.DAL.Silos.ProjectComplexity.Fields.PROJECTCOMPLEXITYID, Common.DAL.Silos.ProjectComplexity.Fields.PROJECTCOMPLEXITYNAME)

        FILTER_PANEL_DATA.LegacyProjectStatusID_CACHEITEM = RENNONOR.DataLayer.LegacyProjectStatus.Get()
        If (FILTER_PANEL_DATA.LegacyProjectStatusID_CACHEITEM.Success = False) Then Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.LegacyProjectStatusID_CACHEITEM, False, False)
        f.LegacyProjectStatusIDFilterComboBox.Initialize(FILTER_PANEL_DATA.LegacyProjectStatusID_CACHEITEM.Data, Common.DAL.Silos.LegacyProjectStatus.Fields.LEGACYPROJECTSTATUSID, Common.DAL.Silos.LegacyProjectStatus.Fields.PROJECTSTATUSNAME)

        FILTER_PANEL_DATA.TeamMemberUID_CACHEITEM = RENNONOR.DataLayer.DBUser_SimpleList.Get(Nothing, Nothing, False)
        If (FILTER_PANEL_DATA.TeamMemberUID_CACHEITEM.Success = False) Then Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.TeamMemberUID_CACHEITEM, False, False)
        f.TeamMemberUIDFilterComboBox.Initialize(FILTER_PANEL_DATA.TeamMemberUID_CACHEITEM.Data, Common.DAL.Silos.DBUser_SimpleList.Fields.DBUSERID, Common.DAL.Silos.DBUser_SimpleList.Fields.DISPLAYNAME)

        If Not _cfg.IsInitialised AndAlso
            Not _cfg.SpawnParameters.HasSpawnCallValue Then

            ' On first load without spawn parameters the checkbox is set to False again after the
            ' combos are loaded.
            f.IsConvertibleFilterCheckBox.IsChecked = False
        End If

        ' Runs after ClientID may have been set from spawn parameters, so the selector shows the
        ' matching client name.
        ClientIDFilterSelector_SetDisplayValue()

        ' Turned off before the validity check, which writes the validation label caption.
        WFSV.IsSuppressEvents = False

        ' Filters_IsValid also updates Filter_ValidationLabel, so the message and the hidden
        ' filter button always appear together.
        If _cfg.DataBinder.Filters_IsValid Then
            f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Write
        Else
            f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
        End If

    End Sub

    ''' <summary>
    ''' Currently valid exactly when at least one filter is selected; combo load failures are not
    ''' checked.
    ''' </summary>
    Public Function Filters_IsValid() As Boolean
        Dim f = _cfg.Fields
        'Note: Also returns true if IsSelected even if cannot load all data for combos

        If Not Filters_IsSelected() Then Return False

        Return True

    End Function

    ''' <summary>
    ''' Clears the label, then returns True at the first filter holding a value. Example: with only
    ''' the convertible checkbox ticked, every earlier check fails, the checkbox check returns True,
    ''' and the label stays empty. The message is set only when nothing is chosen.
    ''' </summary>
    Public Function Filters_IsSelected() As Boolean
        Dim f = _cfg.Fields
        f.Filter_ValidationLabel.Caption = ""

        If f.FileHolderUIDFilterComboBox.SelectedValue.HasValue Then Return True
        If f.ClientID.HasValue Then Return True
        If f.FilterTaxYearFilterComboBox.SelectedValue.HasValue Then Return True
        If f.ProjectTypeIDFilterComboBox.SelectedValue.HasValue Then Return True
        If f.OfficeIDFilterComboBox.SelectedValue.HasValue Then Return True
        If f.TaxContactUIDFilterComboBox.SelectedValue.HasValue Then Return True
        If f.AdminUIDFilterComboBox.SelectedValue.HasValue Then Return True
        If f.ProjectComplexityIDFilterComboBox.SelectedValue.HasValue Then Return True
        If f.LegacyProjectStatusIDFilterComboBox.SelectedValue.HasValue Then Return True
        If f.TeamMemberUIDFilterComboBox.SelectedValue.HasValue Then Return True
        If f.IsConvertibleFilterCheckBox.IsChecked Then Return True

        f.Filter_ValidationLabel.Caption = "Please select at least one filter"
        Return False
    End Function

    ''' <summary>
    ''' Shows the client name for the selected ClientID, taken from the first row of a Client_Search
    ''' lookup. If no client matches, the selector is blanked while ClientID keeps its value. A
    ''' failed lookup throws ScreenDataException to the caller.
    ''' </summary>
    Public Sub ClientIDFilterSelector_SetDisplayValue()
        Dim f = _cfg.Fields
        'ClientID
        If f.ClientID.HasValue Then
            Dim c = RENNONOR.DataLayer.Client_Search.Get(Nothing, f.ClientID, False)
            If (c.Success = False) Then Throw New Common.Structures.ScreenDataException(c, False, False)
            If (c.IsEmpty = False) Then
                f.ClientIDFilterSelector.Value = c.Data.Rows(0).Field(Of String)(Common.DAL.Silos.Client_Search.Fields.CLIENTNAME)
            Else
                f.ClientIDFilterSelector.Value = Nothing
            End If
        Else
            f.ClientIDFilterSelector.Value = Nothing
        End If
    End Sub


End Class
End Namespace
