' Loads the quality to-do list grid and its team-member filter for a list screen, reading and
' writing every control through the shared configuration's Fields. RefreshMainFilters fills the
' filter combo box and picks a default member, Filters_IsValid checks that a member is chosen, and
' Refresh_Grid fetches that member's rows, merges in rows from a failed save and hands the table
' to the grid. Failures in either refresh go through the configuration's abort-and-close path, and
' the main form's critical-error handler is called when the abort flag is set.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings

Namespace ProjectQuality.List
    Public Class DataBinder

#Region "Declarations"

        ''' <summary>
        ''' Shared screen configuration that gives access to the field controls, spawn parameters,
        ''' custom methods and abort state; it is set once in the constructor.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Refresh_Grid sets the grid's own IsDirty flag, not this property.
        ''' </summary>
        Public Property IsDirty As Boolean = False

#End Region

#Region "Constructor, Dispose"

        Public Sub New(configuration As Configuration)
            _cfg = configuration
        End Sub

#End Region

#Region "DataBinder Functions"

        Public Sub Refresh_Grid()
            With _cfg.Fields
                ' An unsuccessful fetch throws ScreenDataException, which the first Catch routes
                ' to SetAbortAndClose, so RefreshGrid is never reached with bad data.
                Try
                    'CACHEITEM
                    Grid_DATA.CacheItem = Common.Helpers.RENNONOR.DataLayer.ProjectQuality_ToDoList.Get(.QualityTeamMemberUIDFilterComboBox.SelectedValue)

                    'CACHEITEM IS VALID?
                    If Not Grid_DATA.CacheItem.Success Then Throw New Common.Structures.ScreenDataException(Grid_DATA.CacheItem, False, False)

                    'SET RUNTIME PERMISSIONS
                    .Grid.ControlPermissions.RuntimePermissionType = PermissionType.Enabled

                    'WORKING DATATABLE
                    Dim ItemsTable As DataTable = Grid_DATA.CacheItem.Data

                    'ADD COLUMN(S) UNBOUND TO THE GRID AND RELATED DB FIELDS
                    ItemsTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                    ' These unbound flag columns start each fetched row as valid, not deleted,
                    ' unchanged and error-free. The merge below copies whole ItemArrays, so
                    ' ErrorData rows must carry the same columns in the same order.
                    ItemsTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    ItemsTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    ItemsTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    ItemsTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                    'MERGE ANY ERROR DATA WITH ITEMSTABLE
                    If .Grid.ErrorData IsNot Nothing Then
                        ' Collects one message for each error row whose record is no longer in the
                        ' freshly fetched data.
                        Dim skippedErrors As New List(Of String)()

                        For Each row As DataRow In .Grid.ErrorData.Rows
                            ' A null ID marks a row that was new and never got a database key.
                            Dim unsuccessfulSaveRecordId As Integer? = row.Field(Of Integer?)(Fields.Grid_Columns.ProjectQualityID.ColumnName)

                            If unsuccessfulSaveRecordId IsNot Nothing Then
                                ' Matches on ProjectQualityID; if several rows share the ID, only
                                ' the first one is replaced.
                                Dim tableRow = From r As DataRow In ItemsTable.Rows Where r.Field(Of Integer?)(Fields.Grid_Columns.ProjectQualityID.ColumnName) = unsuccessfulSaveRecordId Select r

                                If Not tableRow.Any Then
                                    Dim wErrorText As String = row.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                    ' Keeps the error text from its first asterisk onward, so
                                    ' "Save failed *Name required" becomes "*Name required" under
                                    ' its ID line.
                                    skippedErrors.Add($"{Fields.Grid_Columns.ProjectQualityID.ColumnName}: {unsuccessfulSaveRecordId}{ControlChars.NewLine}{wErrorText.Substring(wErrorText.IndexOf("*"c)) + ControlChars.NewLine}")
                                Else
                                    ' Overwrites the fetched row with the failed version, so the
                                    ' user sees their unsaved edits together with the error flags.
                                    ItemsTable.Rows(ItemsTable.Rows.IndexOf(tableRow(0))).ItemArray = row.ItemArray
                                End If
                            Else
                                'NEW DATA THAT BLEW UP DURING SAVE
                                Dim newGridRow As DataRow = ItemsTable.NewRow
                                newGridRow.ItemArray = row.ItemArray
                                ' Each new failed row goes to the top, so the order is reversed:
                                ' error rows A then B end up with B at index 0 and A at index 1.
                                ItemsTable.Rows.InsertAt(newGridRow, 0)
                            End If
                        Next

                        If skippedErrors.Count > 0 Then MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{ControlChars.NewLine}{ControlChars.NewLine}Rows affected:{ControlChars.NewLine}{ControlChars.NewLine}{String.Join(ControlChars.NewLine, skippedErrors.ToArray())}", False)
                        ' The error button is shown only when at least one error row reached the
                        ' grid; for example, 3 error rows with 3 skipped leaves it hidden.
                        If .Grid.ErrorData.Rows.Count > skippedErrors.Count Then
                            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.ModalCheck
                        Else
                            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                        End If

                        ' Restored failed rows still need saving, so the grid is marked dirty.
                        .Grid.IsDirty = True
                    Else
                        'SET DESIGN PERMISSIONS
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden

                        'SET ISDIRTY PROPERTY
                        .Grid.IsDirty = False
                    End If

                    ' Clearing ErrorData stops the next refresh from merging the same errors
                    ' again.
                    .Grid.ErrorData = Nothing

                    'REFRESH GRID
                    .Grid.RefreshGrid(ItemsTable, Nothing)

                    'RUN PERMISSIONS
                    .Grid.ControlPermissions.ApplyPermissionType()
                Catch ex As Common.Structures.ScreenDataException
                    _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\ProjectQuality\ProjectQuality.List\DataBinder.vb", "Refresh_Grid")
                Catch ex As Exception
                    _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\ProjectQuality\ProjectQuality.List\DataBinder.vb", "Refresh_Grid")
                Finally
                    ' Finally runs after either Catch, so the critical-error handler fires
                    ' whenever the abort flag is set.
                    If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
                End Try
            End With
        End Sub

        ''' <summary>
        ''' Events are suppressed while the combo box is reset and repopulated, so its SelectedValue
        ''' changes do not trigger handlers.
        ''' </summary>
        Public Sub RefreshMainFilters()
            With _cfg.Fields
                'SET API PROCESSING TO TRUE
                WFSV.IsSuppressEvents = True

                'RUN INITIALISE HERE
                If Not _cfg.IsInitialised Then .QualityTeamMemberUIDFilterComboBox.SelectedValue = Nothing

                'QualityTeamMemberUID
                FILTER_PANEL_DATA.QualityTeamMemberUID_CACHEITEM = Common.Helpers.RENNONOR.DataLayer.DBUser_SimpleList.Get(Nothing, Nothing, False)
                If Not FILTER_PANEL_DATA.QualityTeamMemberUID_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.QualityTeamMemberUID_CACHEITEM, False, False)
                ' Binds the user list with DBUSERID as the selected value and DISPLAYNAME as the
                ' shown text.
                .QualityTeamMemberUIDFilterComboBox.Initialize(FILTER_PANEL_DATA.QualityTeamMemberUID_CACHEITEM.Data, Common.DAL.Silos.DBUser_SimpleList.Fields.DBUSERID, Common.DAL.Silos.DBUser_SimpleList.Fields.DISPLAYNAME)

                ' The current user is chosen only on first load and only when the screen was not
                ' spawned with a call value, so a spawned or earlier selection is kept.
                If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then
                    .QualityTeamMemberUIDFilterComboBox.SelectedValue = WFSV.CurrentUser.UserID
                End If

                'RESET API PROCESSING TO FALSE
                WFSV.IsSuppressEvents = False

                'SET PANEL COLOURS
                If _cfg.DataBinder.Filters_IsValid Then
                    ' The filter button is enabled only when a team member is selected.
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                End If

                Try
                    ' A custom hook runs after the filters are set, and any message it returns is
                    ' treated as an error that aborts the screen.
                    _cfg.CustomMethodResult = _cfg.CustomMethods.PostFilterInitialise()
                    If _cfg.CustomMethodResult.HasMessage Then Throw New Common.Structures.ScreenDataException(_cfg.CustomMethodResult)
                Catch ex As Common.Structures.ScreenDataException
                    _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\ProjectQuality\ProjectQuality.List\DataBinder.vb", "RefreshMainFilters")
                Catch ex As Exception
                    _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\ProjectQuality\ProjectQuality.List\DataBinder.vb", "RefreshMainFilters")
                Finally
                    If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
                End Try
            End With
        End Sub

        ''' <summary>
        ''' The only requirement is a selected team member; the null selection set on first load
        ''' makes this return False.
        ''' </summary>
        Public Function Filters_IsValid() As Boolean
            'REQUIRED CRITERIA
            If Not _cfg.Fields.QualityTeamMemberUIDFilterComboBox.SelectedValue.HasValue Then Return False

            Return True
        End Function

#End Region

    End Class
End Namespace
