Option Explicit On
Option Infer Off
Option Strict On

Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports TELRAREL.Main.Screens.Project_Fileholder.List.Fields


Namespace Project_Fileholder.List

    ''' <summary>
    ''' An object containing methods to build and manage data control for the current screen. Accessed via the Configuration objects Databinder property.
    ''' </summary>
    Public Class DataBinder


        ''' The parent screen configuration
        Private ReadOnly _cfg As Configuration



        ''' <summary>
        ''' Indicates whether the screen grid has had changes made to data that are waiting processing.
        ''' </summary>
        Public Property IsDirty As Boolean = False


        ''' <summary>
        ''' Class constructor
        ''' </summary>
        ''' <param name="configuration"></param>
        Public Sub New(configuration As Configuration)
            _cfg = configuration
        End Sub


        ''' <summary>
        ''' Method called from Process_OpenScreen and Grid PostRead event handlers to read grid lookup data and update the grid object.
        ''' </summary>
        ''' <exception cref="ScreenDataException"></exception>
        ''' <exception cref="Exception"></exception>
        Public Sub Refresh_Grid()

            Dim f As Screens.Project_Fileholder.List.Fields = _cfg.Fields

            Try

                Grid_DATA.CacheItem = TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_FileholderList.Get(f.AssignedToUIDFilterComboBox.SelectedValue, f.ClientID, f.FilterWorkflowStatusIDFilterComboBox.SelectedValue, f.ProjectStatusIDFilterComboBox.SelectedValue, f.ProjectTypeIDFilterComboBox.SelectedValue, f.TaxAuthorityIDFilterComboBox.SelectedValue)
                ' A failed read throws so the catch below records abort and close, and the grid
                ' keeps its previous data.
                If Not Grid_DATA.CacheItem.Success Then
                    Throw New ScreenDataException(Grid_DATA.CacheItem)
                End If


                'Set default runtime permissions before grid data is refeshed to avoid 
                'any cell control update code being fired incorrectly
                f.Grid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.Write


                'Initialise the grid source data: add data columns required by the screen grid to the current grid 
                'data table and set default values
                With Grid_DATA.CacheItem.Data

                    ' These columns must exist before error rows are copied in, because ItemArray
                    ' assignment below matches values by position and the error rows carry these
                    ' extra columns.
                    .Columns.Add(New DataColumn(Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                    .Columns.Add(New DataColumn(Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    .Columns.Add(New DataColumn(Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})


                    .Columns.Add(New DataColumn(Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    .Columns.Add(New DataColumn(Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})


                    If f.Grid.ErrorData IsNot Nothing Then

                        Dim ErrorRows As New List(Of String)

                        'This grid was populated with data from the database prior to error rows being 
                        'copied into it, so all error rows returned will match a row within the current grid 
                        'data unless the related data row has been updated and/or soft deleted. In such cases 
                        'the grid row will be updated, but the user will not be able to correct the error at  
                        'this time; warn the user that outstanding errors exist. 

                        'Match error row to the current grid data row using primary key value, and copy error 
                        'row to the current table if found. 
                        For Each ErrorRow As DataRow In f.Grid.ErrorData.Rows

                            Dim pkValue As Integer? = ErrorRow.Field(Of Integer?)(Fields.Grid_Columns.ProjectID.ColumnName)

                            If pkValue IsNot Nothing Then

                                ' The nullable comparison yields no match for rows whose ProjectID
                                ' is null, so only saved rows can receive an error row.
                                Dim rowMatches As IEnumerable(Of DataRow) = From row As DataRow In .Rows Where row.Field(Of Integer?)(Fields.Grid_Columns.ProjectID.ColumnName) = pkValue

                                ' Only keyed error rows reach this report; appended rows without a
                                ' key are always inserted below.
                                If Not rowMatches.Any Then

                                    'Row may have been updated or deleted after the error report was initiated
                                    'Add to error list for reporting to user.
                                    Dim errData As String = ErrorRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                    ' The report keeps the error text from its first '*' onward,
                                    ' so the text must be non-null and contain '*'; otherwise
                                    ' Substring throws and the outer handler aborts and closes the
                                    ' screen.
                                    Dim reportRow As String = $"{Fields.Grid_Columns.ProjectID.ColumnName}: {pkValue}{vbCrLf}{errData.Substring(errData.IndexOf("*"c))}{vbCrLf}"

                                    ErrorRows.Add(reportRow)

                                Else
                                    'Replace current data row with error data row
                                    .Rows(.Rows.IndexOf(rowMatches(0))).ItemArray = ErrorRow.ItemArray
                                End If


                            Else    'This is an append row error; append this row

                                ' An error row with no ProjectID has not been saved yet, so there
                                ' is nothing to match; it is added as a new row.
                                Dim r As DataRow = .NewRow
                                r.ItemArray = ErrorRow.ItemArray
                                ' Appended error rows go to the top of the grid, ahead of the
                                ' database rows.
                                .Rows.InsertAt(r, 0)

                            End If
                        Next


                        If ErrorRows.Count > 0 Then
                            'Warn the user that some error corrections have been lost, and why.
                            Dim msg As String
                            msg = $"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf}{vbCrLf}" _
                                     & $"Rows affected:{vbCrLf}{vbCrLf}" & String.Join(vbCrLf, ErrorRows.ToArray())

                            RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(msg)
                        End If

                        'Enable or disable error handling component
                        If f.Grid.ErrorData.Rows.Count > ErrorRows.Count Then
                            ' The error button shows when at least one error row landed on the
                            ' grid, e.g. 5 error rows with 2 unmatched gives 5 > 2, so ReadOnly.
                            ' With 2 of 2 unmatched it is hidden.
                            Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
                        Else
                            Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.NoAccess
                        End If

                        'Force flag to ensure the grid is updated with the new column configurations
                        'and saves data cache when saved.
                        f.Grid.IsDirty = True

                    Else
                        'No error data (on open screen, save, refresh actions), therefore disable error handling component
                        Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.NoAccess

                        ' With no error rows the freshly read data needs no saving.
                        f.Grid.IsDirty = False
                    End If


                End With


                'Update the grid with the limited set of columns 
                f.Grid.ErrorData = Nothing
                ' ErrorData is cleared just before this, so a later refresh does not merge the
                ' same errors again.
                f.Grid.RefreshGrid(Grid_DATA.CacheItem.Data)

                'Submit any other permission changes to the grid for the current runtime state
                f.Grid.ControlPermissions.ApplyPermissionType()

            Catch ex As ScreenDataException
                ' ScreenDataException carries its own parameter text and user message; any other
                ' exception passes only itself.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                ' This runs after either handler and also after success; the screen is torn down
                ' only if an abort was recorded.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub


        ''' <summary>
        ''' Method that reads lookup tables and other data required to set the screen filter panel lookup objects.
        ''' This method is called from cfg.DataBinder.Refresh_FilterPanel().
        ''' </summary>
        ''' <exception cref="ScreenDataException"></exception>
        ''' <exception cref="Exception"></exception>
        Public Sub RefreshMainFilters()

            Dim f As Screens.Project_Fileholder.List.Fields = _cfg.Fields
            ' Events stay suppressed while filter values and lookups are set, so the changes below
            ' do not fire grid refreshes. Suppression is lifted only on the path that reaches the
            ' filter button step.
            RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True

            ' Lookup failures throw ScreenDataException out to the caller; only the custom step
            ' further down is caught here.
            Try

                ' Filter values are reset only while the screen is not yet initialised; later
                ' calls keep the user's selections.
                If Not _cfg.IsInitialised Then

                    '1. Set filter values to defaults when re-populating the filter panel in certain situations

                    'a. Screen under construction, but previous filter selection values are retained because
                    '   the filter panel values only reset when the user does so manually (click on the Reset button).

                    'and/or:

                    'b. Forced re-initialisation on Screen open but this is a call from inside the application 
                    '   rather than a user initiated action e.g. an image or file attachment refresh action within 
                    '   the grid triggered by hovering the mouse over a grid row, or user click on a grid row to view 
                    '   an errors current database values. All other screen values are retained.


                    f.AssignedToUIDFilterComboBox.SelectedValue = Nothing
                    f.ClientID = Nothing
                    f.FilterWorkflowStatusIDFilterComboBox.SelectedValue = Nothing
                    f.TaxAuthorityIDFilterComboBox.SelectedValue = Nothing
                    f.ProjectTypeIDFilterComboBox.SelectedValue = Nothing
                    f.ProjectStatusIDFilterComboBox.SelectedValue = Nothing

                End If


                'Programming note: IMPORTANT - the read of the data source code must be performed after the 
                'filter values have been set to default above (i.e. in a forced Reset), but before the filter 
                'panel lookup objects are set below; otherwise, a second call for a Grid refresh would occur 
                'when we set the filter panel lookup objects default value below.


                '2. Set lookup tables for the filter panel

                'Set the filter panel text combobox options

                'Assigned To lookup
                'If the current user is a member of the Administrator's group (HasEntitlementOverrideAccess = true), the method returns the full user list, 
                'otherwise only the list of users within the same group as the current user is returned. This also avoids an additional database call to 
                'set the current user object.
                FILTER_PANEL_DATA.AssignedToUID_CACHEITEM = RENNONOR.DataLayer.DBUser_SimpleList.Get(includeAllUsers:=True)
                If Not FILTER_PANEL_DATA.AssignedToUID_CACHEITEM.Success Then
                    Throw New ScreenDataException(FILTER_PANEL_DATA.AssignedToUID_CACHEITEM)
                End If
                f.AssignedToUIDFilterComboBox.Initialize(
                              listDataSource:=FILTER_PANEL_DATA.AssignedToUID_CACHEITEM.Data,
                              valueMember:=Common.DAL.Silos.DBUser_SimpleList.Fields.DBUSERID,
                              displayMember:=Common.DAL.Silos.DBUser_SimpleList.Fields.DISPLAYNAME)
                ' Defaults apply only on first build and only when the screen was not spawned with
                ' a call value, so values passed in by the caller are kept.
                If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then
                    f.AssignedToUIDFilterComboBox.SelectedValue = RalnoRo.WinForms.Settings.WFSV.CurrentUser.UserID
                End If


                'Filter Workflow Status ID
                FILTER_PANEL_DATA.FilterWorkflowStatusID_CACHEITEM = RENNONOR.DataLayer.WorkflowStatus_SimpleList.Get(includeBlankSelectRow:=False, includeAllOptionRow:=True)
                If Not FILTER_PANEL_DATA.FilterWorkflowStatusID_CACHEITEM.Success Then
                    Throw New ScreenDataException(FILTER_PANEL_DATA.FilterWorkflowStatusID_CACHEITEM)
                End If
                f.FilterWorkflowStatusIDFilterComboBox.Initialize(
                              listDataSource:=FILTER_PANEL_DATA.FilterWorkflowStatusID_CACHEITEM.Data,
                              valueMember:=Common.DAL.Silos.WorkflowStatus_SimpleList.Fields.WORKFLOWSTATUSID,
                              displayMember:=Common.DAL.Silos.WorkflowStatus_SimpleList.Fields.WORKFLOWSTATUSNAME)
                If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then
                    ' This value has to exist as a WORKFLOWSTATUSID in the list just loaded, which
                    ' includes the all-option row.
                    f.FilterWorkflowStatusIDFilterComboBox.SelectedValue = -1
                End If


                'TaxAuthorityID
                FILTER_PANEL_DATA.TaxAuthorityID_CACHEITEM = RENNONOR.DataLayer.TaxAuthority.Get(includeBlankSelectRow:=False, taxAuthorityId:=Nothing)
                If Not FILTER_PANEL_DATA.TaxAuthorityID_CACHEITEM.Success Then
                    Throw New ScreenDataException(FILTER_PANEL_DATA.TaxAuthorityID_CACHEITEM)
                End If

                f.TaxAuthorityIDFilterComboBox.Initialize(
                              listDataSource:=FILTER_PANEL_DATA.TaxAuthorityID_CACHEITEM.Data,
                              valueMember:=Common.DAL.Silos.TaxAuthority.Fields.TAXAUTHORITYID,
                              displayMember:=Common.DAL.Silos.TaxAuthority.Fields.TAXAUTHORITYNAME)


                'ProjectStatusID
                FILTER_PANEL_DATA.ProjectStatusID_CACHEITEM = RENNONOR.DataLayer.ProjectStatus.Get()
                If Not FILTER_PANEL_DATA.ProjectStatusID_CACHEITEM.Success Then
                    Throw New ScreenDataException(FILTER_PANEL_DATA.ProjectStatusID_CACHEITEM)
                End If

                f.ProjectStatusIDFilterComboBox.Initialize(
                              listDataSource:=FILTER_PANEL_DATA.ProjectStatusID_CACHEITEM.Data,
                              valueMember:=Common.DAL.Silos.ProjectStatus.Fields.PROJECTSTATUSID,
                              displayMember:=Common.DAL.Silos.ProjectStatus.Fields.PROJECTSTATUSNAME)


                'ProjectTypeID
                If f.TaxAuthorityIDFilterComboBox.SelectedValue IsNot Nothing Then

                    ' Project types depend on the selected tax authority. Tax authority is never
                    ' defaulted here, so after a reset this branch is skipped.
                    FILTER_PANEL_DATA.ProjectTypeID_CACHEITEM = RENNONOR.DataLayer.ProjectType_SimpleList.Get(includeBlankSelectRow:=False, projectTypeId:=Nothing, taxAuthorityId:=f.TaxAuthorityIDFilterComboBox.SelectedValue, includeAllOptionRow:=False)
                    If Not FILTER_PANEL_DATA.ProjectTypeID_CACHEITEM.Success Then
                        Throw New ScreenDataException(FILTER_PANEL_DATA.ProjectTypeID_CACHEITEM)
                    End If

                    f.ProjectTypeIDFilterComboBox.Initialize(
                              listDataSource:=FILTER_PANEL_DATA.ProjectTypeID_CACHEITEM.Data,
                              valueMember:=Common.DAL.Silos.ProjectType_SimpleList.Fields.PROJECTTYPEID,
                              displayMember:=Common.DAL.Silos.ProjectType_SimpleList.Fields.PROJECTTYPECODE)

                    'PROJECT_FILEHOLDER
                    f.ProjectTypeIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Write
                Else

                    ' With no tax authority the project type is cleared and made read-only, so it
                    ' can't filter against an authority that is not chosen.
                    f.ProjectTypeIDFilterComboBox.SelectedValue = Nothing
                    'PROJECT_FILEHOLDER
                    f.ProjectTypeIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly

                End If


                ' This can throw ScreenDataException if the client lookup fails, which leaves the
                ' method before events are re-enabled.
                ClientIDFilterSelector_SetDisplayValue()


                'Finally, set the filter panel button permission
                RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
                ' Checked after events are re-enabled; the filter button is available only when an
                ' assignee is selected.
                If _cfg.DataBinder.Filters_IsValid Then
                    f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Write
                Else
                    f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.NoAccess
                End If

                'Screen developer customised functionality
                Try
                    ' Any message from the custom step is treated as a failure and aborts the
                    ' screen.
                    _cfg.CustomMethodResult = _cfg.CustomMethods.PostFilterInitialise
                    If _cfg.CustomMethodResult.HasMessage Then Throw New ScreenDataException(_cfg.CustomMethodResult)

                Catch ex As ScreenDataException
                    _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
                Catch ex As Exception
                    _cfg.SetAbortAndClose(ex)
                Finally
                    If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
                End Try


            Finally
                ' This clears only the local reference; the Fields object itself is untouched.
                f = Nothing
            End Try

        End Sub


        ''' <summary>
        ''' Validates filter values.
        ''' </summary>
        ''' <returns></returns>
        Public Function Filters_IsValid() As Boolean

            ' Assigned To is the only required filter; every other filter may be left empty.
            If _cfg.Fields.AssignedToUIDFilterComboBox.SelectedValue Is Nothing Then

                Return False

            Else
                Return True
            End If

        End Function


        ''' <summary>
        ''' Populates the filter panel client selector text from the search data layer.
        ''' </summary>
        Public Sub ClientIDFilterSelector_SetDisplayValue()

            With _cfg.Fields

                If .ClientID IsNot Nothing Then

                    'Get the client display value for the current client ID value set on the filter panel
                    Dim ClientReadResult As Common.DAL.Framework.CacheItem = RENNONOR.DataLayer.Client_Search.Get(, .ClientID)

                    ' A failed read throws out to the caller; an empty result only clears the
                    ' display text.
                    If Not ClientReadResult.Success Then Throw New ScreenDataException(ClientReadResult)

                    If Not ClientReadResult.IsEmpty Then
                        ' Only the first returned row supplies the client name.
                        .ClientIDFilterSelector.Value = ClientReadResult.Data.Rows(0).Field(Of String)(TELRAREL.Common.DAL.Silos.Client_Search.Fields.CLIENTNAME)
                    Else
                        .ClientIDFilterSelector.Value = Nothing 'Nothing value was returned; may point to inconsistent data in the table
                    End If

                Else
                    .ClientIDFilterSelector.Value = Nothing
                End If

            End With

        End Sub


    End Class

End Namespace
