' Loads the filter panel and the grid for a client price list screen, and merges any rows that
' carry errors into the grid data. RefreshMainFilters fills the filter combo boxes from data-layer
' lookups and, on first initialisation, picks their starting values. Refresh_Grid then queries
' grid rows using the filter values those combos hold. Shared state lives on the configuration's
' Fields and in the Grid_DATA and FILTER_PANEL_DATA cache holders. Failed lookups raise
' ScreenDataException; in Refresh_Grid that ends in an abort-and-close of the screen.
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Silos
Imports RalnoRo.WinForms.Helpers

Namespace ClientPrice.List

    Public Class DataBinder
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Only the constructor sets this here. It is separate from Fields.Grid.IsDirty, which
        ''' Refresh_Grid maintains.
        ''' </summary>
        Public Property [IsDirty]() As Boolean

        Public Sub New(ByVal configuration As Configuration)
            [IsDirty] = False
            _cfg = configuration
        End Sub

        ''' <summary>
        ''' Fetches rows for the current filters and adds client-side status columns. Error rows
        ''' held in Fields.Grid.ErrorData are then overlaid or inserted. Any exception is turned
        ''' into an abort-and-close request rather than rethrown.
        ''' </summary>
        Public Sub Refresh_Grid()
            Dim Fields = _cfg.Fields

            Try

                'grid data
                Grid_DATA.CacheItem =
                    RENNONOR.DataLayer.ClientPrice_List.Get(
                        Fields.CalendarYearFilterComboBox.SelectedValue, Fields.ClientID,
                        False,
                        Fields.OfficeIDFilterComboBox.SelectedValue,
                        Fields.ProjectTypeIDFilterComboBox.SelectedValue,
                        Fields.TaxContactUIDFilterComboBox.SelectedValue,
                        Nothing)

                ' The catch below turns this into SetAbortAndClose with the exception's parameter
                ' and user message text.
                If Not Grid_DATA.CacheItem.Success Then
                    Throw New ScreenDataException(Grid_DATA.CacheItem)
                End If

                Fields.Grid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.Visible
                Dim dt As DataTable = Grid_DATA.CacheItem.Data

                ' Gives each fetched row the defaults valid, not deleted, unchanged, no error flag
                ' and empty error text. ItemArray copies below map values by position, so error
                ' rows are expected to share this exact column layout, including these five
                ' columns.
                dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                Dim fixNotification As List(Of String)

                ' When ErrorData is Nothing, no error rows are merged, the error button is hidden
                ' and the grid is marked clean.
                If Fields.Grid.ErrorData IsNot Nothing Then
                    'apply error rows

                    fixNotification = New List(Of String)

                    For Each row As DataRow In Fields.Grid.ErrorData.Rows
                        ' A Nothing ID marks an error row for a record that has no ClientPriceID
                        ' yet; such rows are inserted rather than matched.
                        Dim ClientPriceID? As Integer = row.Field(Of Nullable(Of Integer))(Fields.Grid_Columns.ClientPriceID.ColumnName)

                        If ClientPriceID IsNot Nothing Then
                            'update existing row with the error information
                            'NOTE: only update rows already returned by the main stored procedure. should be others with ClientPriceID's returned in the ErrorsTempTable but with those 'new' rows should NOT be added to the grid (those errors should be raised against the original ClientPriceID they were affecting)

                            Dim foundRows = (From rw As DataRow In dt.Rows
                                    Where rw.Field(Of Nullable(Of Integer))(Fields.Grid_Columns.ClientPriceID.ColumnName) = ClientPriceID
                                    Select rw)

                            ' Only the first row with the same ClientPriceID is overwritten. Its
                            ' whole ItemArray is replaced, so its values and error columns come
                            ' from the error row.
                            If foundRows.Any Then
                                dt.Rows(dt.Rows.IndexOf(foundRows(0))).ItemArray = row.ItemArray
                            Else
                                ' Keeps the error text from the first "*" onward. For example,
                                ' "abc *bad value" contributes "*bad value" to the message.
                                Dim errText = row.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                fixNotification.Add(Fields.Grid_Columns.ClientPriceID.ColumnName & ": " & ClientPriceID & vbCrLf & (errText.Substring(errText.IndexOf("*"c)) & vbCrLf) & "")
                            End If
                        Else
                            'errors attached to new/added rows
                            Dim newRow = dt.NewRow
                            newRow.ItemArray() = row.ItemArray()
                            ' Inserted at index 0, so rows for records without an ID appear at the
                            ' top of the grid.
                            dt.Rows.InsertAt(newRow, 0)
                        End If
                    Next

                    ' The message lists one entry per error row whose ClientPriceID is not in the
                    ' freshly fetched data.
                    If fixNotification.Count > 0 Then
                        MessageBoxHelper.ShowOK(("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user." & vbCrLf & vbCrLf & "Rows affected:" & vbCrLf & vbCrLf & String.Join(vbCrLf, fixNotification.ToArray())), False)
                    End If

                    'hide the errors button if all rows fixed
                    If Fields.Grid.ErrorData.Rows.Count > fixNotification.Count Then
                        ' The error button stays editable while at least one error row was placed
                        ' on the grid. For example, 3 error rows with 1 unmatched gives 3 > 1, so
                        ' it is editable; with 3 unmatched, 3 > 3 is false and it is hidden.
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Editable
                    Else
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Invisible
                    End If

                    ' The grid is marked dirty whenever error rows were present, even if none
                    ' could be matched.
                    Fields.Grid.IsDirty = True
                Else
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Invisible
                    Fields.Grid.IsDirty = False
                End If

                ' Cleared here so a later refresh does not apply the same error rows again.
                Fields.Grid.ErrorData = Nothing

                ' Binds the table only after all merging, so the grid receives the added columns
                ' and inserted rows in one pass.
                Fields.Grid.RefreshGrid(dt)

                'apply control permissions
                Fields.Grid.ControlPermissions.ApplyPermissionType()   'If you apply permissions to the grid, you DON'T MIX RULES ON THE GRID. Child controls do NOT inherit by rules, ie SetChildren_Permission to False for the grid. You WILL FORGET which of these not defers. You must always write grid level code for all child detail controls. You CANT rely on the general Form rules to handle the children.

            Catch s As ScreenDataException
                _Cfg.SetAbortAndClose(s, s.Message, s.ParameterText, s.UserErrorMessage)

            Catch ex As Exception
                _Cfg.SetAbortAndClose(ex)

            Finally

                ' Runs on success and failure alike. Any abort flag on the configuration,
                ' including one set before this call, escalates to a critical screen error.
                If _Cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_Cfg)
                End If

            End Try


        End Sub

        ''' <summary>
        ''' Rebuilds every filter combo's data source and, on the first call (IsInitialised False),
        ''' chooses defaults from spawn parameters or the remembered selection. Failed lookups throw
        ''' ScreenDataException out of this method; only the event-suppression flag is restored on
        ''' the way out.
        ''' </summary>
        Public Sub RefreshMainFilters()
            Dim Fields = _cfg.Fields

            ' Programmatic selection changes below would otherwise raise change events. The
            ' Finally block turns suppression off again even when a lookup throws.
            RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
            Try
            ' Clears every filter before the combos are reloaded, so only spawn values or
            ' remembered values chosen below survive first initialisation.
            If _cfg.IsInitialised = False Then
                'set default filter entries
                Fields.CalendarYearFilterComboBox.SelectedValue = Nothing
                Fields.ClientID = Nothing
                Fields.ProjectTypeIDFilterComboBox.SelectedValue = Nothing
                Fields.TaxContactUIDFilterComboBox.SelectedValue = Nothing
                Fields.OfficeIDFilterComboBox.SelectedValue = Nothing
            End If

            FILTER_PANEL_DATA.CalendarYear_CACHEITEM =
                RENNONOR.DataLayer.CalendarYear.Get(True, False, False, False, False, False, True, Nothing, False, False, Nothing)
            If Not FILTER_PANEL_DATA.CalendarYear_CACHEITEM.Success Then
                Throw New ScreenDataException(FILTER_PANEL_DATA.CalendarYear_CACHEITEM, False, False)
            End If
            Fields.CalendarYearFilterComboBox.Initialize(
                FILTER_PANEL_DATA.CalendarYear_CACHEITEM.Data,
                CalendarYear.Fields.CALENDARYEAR,
                CalendarYear.Fields.CALENDARYEAR)
            ' The calendar year comes from the spawn parameters when the screen was spawned with
            ' values, otherwise from the last remembered selection. The value actually selected is
            ' then stored back for the next time.
            If _cfg.IsInitialised = False Then
                If _cfg.SpawnParameters.HasSpawnCallValue Then
                    Fields.CalendarYearFilterComboBox.SelectedValue = _cfg.SpawnParameters.CalendarYear
                End If
                If _cfg.SpawnParameters.HasSpawnCallValue = False Then 'Will default select the first combo item if the cache is empty. Will AutoPop the last user selection.
                    Fields.CalendarYearFilterComboBox.SelectedValue = FilterAutoPopulateHelper.CalendarYear
                End If
                FilterAutoPopulateHelper.CalendarYear = Fields.CalendarYearFilterComboBox.SelectedValue
            End If

            ' Only the client ID is taken from the spawn parameters here. Its display text is
            ' resolved later by ClientIDFilterSelector_SetDisplayValue.
            If _cfg.IsInitialised = False Then
                If _cfg.SpawnParameters.HasSpawnCallValue Then
                    Fields.ClientID = _cfg.SpawnParameters.ClientID
                End If
            End If

            FILTER_PANEL_DATA.ProjectTypeID_CACHEITEM =
                RENNONOR.DataLayer.ProjectType_SimpleList.Get(False, Nothing, Nothing, False)
            If Not FILTER_PANEL_DATA.ProjectTypeID_CACHEITEM.Success Then
                Throw New ScreenDataException(FILTER_PANEL_DATA.ProjectTypeID_CACHEITEM, False, False)
            End If
            Fields.ProjectTypeIDFilterComboBox.Initialize(
                FILTER_PANEL_DATA.ProjectTypeID_CACHEITEM.Data,
                ProjectType_SimpleList.Fields.PROJECTTYPEID,
                ProjectType_SimpleList.Fields.PROJECTTYPECODE)

            ' Applied only on first initialisation without spawn values, so a spawned screen keeps
            ' the project type filter empty.
            If _cfg.IsInitialised = False AndAlso _cfg.SpawnParameters.HasSpawnCallValue = False Then
                'set Asset as default, First one in the list
                Fields.ProjectTypeIDFilterComboBox.SelectedValue = 0
            End If

            FILTER_PANEL_DATA.TaxContactUID_CACHEITEM =
                RENNONOR.DataLayer.DBUser_TeamRole.Get(False, False, True)
            If Not FILTER_PANEL_DATA.TaxContactUID_CACHEITEM.Success Then
                Throw New ScreenDataException(FILTER_PANEL_DATA.TaxContactUID_CACHEITEM, False, False)
            End If
            Fields.TaxContactUIDFilterComboBox.Initialize(
                FILTER_PANEL_DATA.TaxContactUID_CACHEITEM.Data,
                DBUser_TeamRole.Fields.DBUSERID,
                DBUser_TeamRole.Fields.DISPLAYNAME)

            FILTER_PANEL_DATA.OfficeID_CACHEITEM =
                RENNONOR.DataLayer.Office_SimpleList.Get(Nothing)
            If Not FILTER_PANEL_DATA.OfficeID_CACHEITEM.Success Then
                Throw New ScreenDataException(FILTER_PANEL_DATA.OfficeID_CACHEITEM, False, False)
            End If
            Fields.OfficeIDFilterComboBox.Initialize(
                FILTER_PANEL_DATA.OfficeID_CACHEITEM.Data,
                Office_SimpleList.Fields.OFFICEID,
                Office_SimpleList.Fields.OFFICENAME)

            ' Runs last inside the Try, after ClientID is final, so the selector shows the name
            ' for the chosen client.
            ClientIDFilterSelector_SetDisplayValue()

            Finally
            RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
            End Try

            ' Evaluated after event suppression ends. As a side effect, it sets the validation
            ' label caption shown to the user.
            If _cfg.DataBinder.Filters_IsValid Then
                Fields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible
            Else
                Fields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Invisible
            End If

        End Sub


        ''' <summary>
        ''' Validity currently equals having at least one filter selected, including that method's
        ''' label side effect.
        ''' </summary>
        Public Function Filters_IsValid() As Boolean
            Dim Fields = _cfg.Fields

            If Filters_IsSelected() = False Then Return False

            Return True
        End Function

        ''' <summary>
        ''' Returns True as soon as any single filter has a value, checking calendar year first. The
        ''' label is cleared first so a stale warning disappears when a filter is chosen. A combo
        ''' value of 0, such as the default project type, counts as selected.
        ''' </summary>
        Public Function Filters_IsSelected() As Boolean
            Dim Fields = _cfg.Fields

            Fields.Filter_ValidationLabel.Caption = ""

            'must select at least one criteria
            If Fields.CalendarYearFilterComboBox.SelectedValue IsNot Nothing Then Return True
            If Fields.ClientID IsNot Nothing Then Return True
            If Fields.ProjectTypeIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
            If Fields.TaxContactUIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
            If Fields.OfficeIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
            Fields.Filter_ValidationLabel.Caption = "Please select at least one filter"
            Return False
        End Function


        ''' <summary>
        ''' Looks up the client by ID to show its name rather than the raw ID. A lookup failure
        ''' throws ScreenDataException to the caller, and an empty result clears the selector.
        ''' </summary>
        Public Sub ClientIDFilterSelector_SetDisplayValue()
            Dim Fields = _cfg.Fields

            If Fields.ClientID IsNot Nothing Then
                Dim cache = RENNONOR.DataLayer.Client_Search.Get(Nothing, Fields.ClientID, False)
                If Not cache.Success Then
                    Throw New ScreenDataException(cache, False, False)
                End If
                If Not cache.IsEmpty Then
                    ' Takes the name from the first returned row only.
                    Fields.ClientIDFilterSelector.Value = cache.Data.Rows(0).Field(Of String)(Client_Search.Fields.CLIENTNAME)
                Else
                    Fields.ClientIDFilterSelector.Value = Nothing
                End If
            Else
                Fields.ClientIDFilterSelector.Value = Nothing
            End If
        End Sub

    End Class

End Namespace
