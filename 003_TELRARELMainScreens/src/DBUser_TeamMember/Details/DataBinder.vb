' Loads, filters and saves a grid of team-member rows, with all shared state reached through the
' Configuration held by DataBinder. RefreshMainFilters fills the four filter combo boxes with
' events suppressed, then enables the filter button only when Filters_IsValid sees a team member
' chosen. Refresh_Grid fetches rows for the current combo selections, adds bookkeeping columns,
' and merges back any rows that failed the last save. Grid_Save sends each changed, non-deleted
' row to the data layer, counts outcomes, and copies failed rows into the grid's ErrorData. The
' next Refresh_Grid consumes that ErrorData and then clears it.
Namespace DBUser_TeamMember.Details

    Public Class DataBinder

#Region "Public Properties"

        ''' <summary>
        ''' Screen configuration giving access to the fields, the screen's DataBinder and the
        ''' abort-and-close state.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Property IsDirty As Boolean = False

#End Region

#Region "Constructor"

        Public Sub New(configuration As Configuration)
            _cfg = configuration
        End Sub

#End Region

#Region "Public Methods"

        ''' <summary>
        ''' Reloads the grid from the data layer, re-applies rows that failed the previous
        ''' Grid_Save, and sets the error button's visibility and the grid's dirty flag. Any
        ''' exception ends in an abort-and-close of the screen rather than propagating.
        ''' </summary>
        Public Sub Refresh_Grid()

            Dim f = _cfg.Fields

            Try
                ' The four combo selections are passed in this order: alternative leave approver,
                ' coach, leave approver, team member. The result is kept in the shared Grid_DATA
                ' cache item.
                Grid_DATA.CacheItem = RENNONOR.DataLayer _
                                        .DBUser_TeamMemberList _
                                        .Get(
                                             f.NewAlternativeLeaveApproverUIDFilterComboBox.SelectedValue _
                                             , f.NewCoachUIDFilterComboBox.SelectedValue _
                                             , f.NewLeaveApproverUIDFilterComboBox.SelectedValue _
                                             , f.TeamMemberUIDFilterComboBox.SelectedValue)


                ' A failed fetch is rethrown as a ScreenDataException so the matching catch below
                ' passes its parameter text and user message on to the abort.
                If Not Grid_DATA.CacheItem.Success Then
                    Throw New TELRAREL.Common.Structures.ScreenDataException(Grid_DATA.CacheItem)
                End If

                f.Grid.ControlPermissions.RuntimePermissionType = Security.PermissionType.Enabled

                ' The bookkeeping columns below get defaults, so every fetched row starts as
                ' valid, not deleted, unchanged and error-free. Grid_Save reads the changed and
                ' deleted flags and writes the error flag and text.
                Dim gridData = Grid_DATA.CacheItem.Data

                'add/set extra columns
                gridData.Columns.Add(
                    New DataColumn(
                        Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)
                        ) With {.DefaultValue = True})

                gridData.Columns.Add(
                    New DataColumn(
                        Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)
                        ) With {.DefaultValue = False})

                gridData.Columns.Add(
                    New DataColumn(
                        Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)
                        ) With {.DefaultValue = False})

                'set error columns
                gridData.Columns.Add(
                    New DataColumn(
                        Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)
                        ) With {.DefaultValue = False})

                gridData.Columns.Add(
                    New DataColumn(
                        Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)
                        ) With {.DefaultValue = ""})

                'if there are error rows, merge them with the refreshed data

                If Not f.Grid.ErrorData Is Nothing Then

                    ' Collects a message for each error row whose ID no longer appears in the
                    ' refreshed data.
                    Dim rowErrors As New List(Of String)

                    For Each row As DataRow In f.Grid.ErrorData.Rows

                        ' Error rows are matched to refreshed rows by DBUserID. A row with no ID
                        ' cannot be matched, so it is re-added at the top of the grid instead.
                        Dim keyID = row.Field(Of Int32?)(Fields.Grid_Columns.DBUserID.ColumnName)
                        If keyID.HasValue Then

                            ' Finds the refreshed row or rows carrying the same ID as the failed
                            ' row.
                            Dim gridRows = gridData.Rows _
                                    .Cast(Of DataRow)() _
                                    .Where(Function(gridRow)
                                               Return _
                                                   gridRow.Field(Of Int32?) _
                                                       (Fields.Grid_Columns.DBUserID.ColumnName) = keyID
                                           End Function) _
                                    .Select(Function(gridRow) gridRow)

                            If Not gridRows.Any Then
                                ' The message keeps the ID column's name, the ID, and only the
                                ' part of the stored error text from its first '*' onward.
                                Dim errorTEXT = row.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                rowErrors.Add(
                                    $"{Fields.Grid_Columns.DBUserID.ColumnName}: {keyID}{vbNewLine}{errorTEXT.Substring(errorTEXT.IndexOf("*"c)) & vbNewLine}")
                            Else
                                ' Overwrites the refreshed row with the failed row's values. This
                                ' works because ErrorData is a clone of the grid's table, so the
                                ' column layout matches. The user sees their unsaved edits
                                ' together with the error flag and text.
                                gridData.Rows(gridData.Rows.IndexOf(gridRows(0))).ItemArray = row.ItemArray
                            End If

                        Else
                            Dim newRow = gridData.NewRow()
                            newRow.ItemArray = row.ItemArray
                            gridData.Rows.InsertAt(newRow, 0)
                        End If
                    Next

                    ' Reports every unplaceable error in a single message box rather than one per
                    ' row.
                    If rowErrors.Count > 0 Then
                        WinForms.Helpers.MessageBoxHelper.ShowOK(
                                $"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine & vbNewLine}Rows affected:{vbNewLine & vbNewLine}{String.Join(vbNewLine, rowErrors.ToArray)}")
                    End If

                    ' The error button shows only if at least one error row landed on the grid.
                    ' For example, 3 error rows with 1 missing gives 3 > 1, so the button is
                    ' selectable; 2 rows that are both missing gives 2 > 2 false, so it is hidden.
                    If (f.Grid.ErrorData.Rows.Count > rowErrors.Count) Then
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.
                            DesignPermissionType = Security.PermissionType.Selectable
                    Else
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.
                            DesignPermissionType = Security.PermissionType.Hidden
                    End If

                    ' Marked dirty so the next Grid_Save resends the merged rows.
                    f.Grid.IsDirty = True
                Else
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.
                        DesignPermissionType = Security.PermissionType.Hidden
                    f.Grid.IsDirty = False
                End If

                ' Cleared so the same errors are merged only once.
                f.Grid.ErrorData = Nothing

                f.Grid.RefreshGrid(gridData, Nothing)
                f.Grid.ControlPermissions.ApplyPermissionType()

            Catch ex As TELRAREL.Common.Structures.ScreenDataException

                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex)

            Finally

                ' Runs on success too, so an abort flag already set on the configuration is also
                ' reported here.
                If (_cfg.IsAbortAndClose) Then MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub

        ''' <summary>
        ''' Rebuilds the four filter combo lists and then sets the filter button's state. A failed
        ''' list fetch throws a ScreenDataException to the caller, but only after events are
        ''' re-enabled.
        ''' </summary>
        Public Sub RefreshMainFilters()

            Dim f = _cfg.Fields

            ' Events are suppressed so that clearing and re-initialising the combos does not fire
            ' their change handlers; the Finally block always restores them.
            RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
            Try

            ' Selections are cleared only on the first load, so later refreshes keep the user's
            ' filters.
            If Not _cfg.IsInitialised Then
                f.TeamMemberUIDFilterComboBox.SelectedValue = Nothing
                f.NewLeaveApproverUIDFilterComboBox.SelectedValue = Nothing
                f.NewAlternativeLeaveApproverUIDFilterComboBox.SelectedValue = Nothing
                f.NewCoachUIDFilterComboBox.SelectedValue = Nothing
            End If

            ' The team-member list is fetched with a third argument of False. The three approver
            ' and coach lists use True, so their contents can differ.
            FILTER_PANEL_DATA.TeamMemberUID_CACHEITEM =
                        RENNONOR.DataLayer.DBUser_SimpleList.Get(Nothing, Nothing, False)
            If Not FILTER_PANEL_DATA.TeamMemberUID_CACHEITEM.Success Then _
                Throw New TELRAREL.Common.Structures.ScreenDataException(FILTER_PANEL_DATA.TeamMemberUID_CACHEITEM)
            f.TeamMemberUIDFilterComboBox.Initialize(FILTER_PANEL_DATA.TeamMemberUID_CACHEITEM.Data,
                                                     Common.DAL.Silos.DBUser_SimpleList.Fields.DBUSERID,
                                                     Common.DAL.Silos.DBUser_SimpleList.Fields.DISPLAYNAME)

            FILTER_PANEL_DATA.NewLeaveApproverUID_CACHEITEM =
                        RENNONOR.DataLayer.DBUser_SimpleList.Get(Nothing, Nothing, True)
            If Not FILTER_PANEL_DATA.NewLeaveApproverUID_CACHEITEM.Success Then _
                Throw New TELRAREL.Common.Structures.ScreenDataException(FILTER_PANEL_DATA.NewLeaveApproverUID_CACHEITEM)
            f.NewLeaveApproverUIDFilterComboBox.Initialize(FILTER_PANEL_DATA.NewLeaveApproverUID_CACHEITEM.Data,
                                                           Common.DAL.Silos.DBUser_SimpleList.Fields.DBUSERID,
                                                           Common.DAL.Silos.DBUser_SimpleList.Fields.DISPLAYNAME)

            FILTER_PANEL_DATA.NewAlternativeLeaveApproverUID_CACHEITEM =
                        RENNONOR.DataLayer.DBUser_SimpleList.Get(Nothing, Nothing, True)
            If Not FILTER_PANEL_DATA.NewAlternativeLeaveApproverUID_CACHEITEM.Success Then _
                Throw New TELRAREL.Common.Structures.ScreenDataException(FILTER_PANEL_DATA.NewAlternativeLeaveApproverUID_CACHEITEM)
            f.NewAlternativeLeaveApproverUIDFilterComboBox.Initialize(FILTER_PANEL_DATA.NewAlternativeLeaveApproverUID_CACHEITEM.Data,
                                                           Common.DAL.Silos.DBUser_SimpleList.Fields.DBUSERID,
                                                           Common.DAL.Silos.DBUser_SimpleList.Fields.DISPLAYNAME)

            FILTER_PANEL_DATA.NewCoachUID_CACHEITEM =
                        RENNONOR.DataLayer.DBUser_SimpleList.Get(Nothing, Nothing, True)
            If Not FILTER_PANEL_DATA.NewCoachUID_CACHEITEM.Success Then _
                Throw New TELRAREL.Common.Structures.ScreenDataException(FILTER_PANEL_DATA.NewCoachUID_CACHEITEM)
            f.NewCoachUIDFilterComboBox.Initialize(FILTER_PANEL_DATA.NewCoachUID_CACHEITEM.Data,
                                                   Common.DAL.Silos.DBUser_SimpleList.Fields.DBUSERID,
                                                   Common.DAL.Silos.DBUser_SimpleList.Fields.DISPLAYNAME)

            Finally
                RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
            End Try

            ' Called through the configuration's binder. It must run after the combos are
            ' initialised, because it reads their selection.
            If _cfg.DataBinder.Filters_IsValid Then
                f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
            Else
                f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
            End If

            f = Nothing

        End Sub

        ''' <summary>
        ''' Only the team-member filter is required; the other three may be left empty.
        ''' </summary>
        Public Function Filters_IsValid() As Boolean
            If Not _cfg.Fields.TeamMemberUIDFilterComboBox.SelectedValue.HasValue Then
                Return False
            Else
                Return True
            End If
        End Function

        ''' <summary>
        ''' Saves every changed, non-deleted row one at a time and returns the grid's IsSuccess. If
        ''' the grid is not dirty, nothing is sent and the counts are not reset.
        ''' </summary>
        Public Function Grid_Save() As Boolean

            Dim gridFields = _cfg.Fields

            If gridFields.Grid.IsDirty Then

                ' Zeroes the success and error counts so that IsSuccess reflects this save only.
                gridFields.Grid.ResetCounts()


                ' Selects rows whose changed flag is True and whose deleted flag is False. Rows
                ' flagged as deleted are not sent at all.
                For Each changedRow In gridFields.Grid.Data _
                            .AsEnumerable() _
                            .Where(Function(row)
                                       Return (Not row.Field(Of Boolean?) _
                                                        (Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName) = False AndAlso
                                               row.Field(Of Boolean?) _
                                                    (Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName) = False)
                                   End Function) _
                            .Select(Function(row)
                                        Return row
                                    End Function)


                    ' The arguments are the ID, the selected flag (null becomes False), then the
                    ' new alternative leave approver, coach, leave approver and team-member IDs.
                    ' This order differs from the order Refresh_Grid uses for its fetch.
                    Dim saveResult =
                        RENNONOR.DataLayer.DBUser_TeamMember _
                            .Execute(
                                        changedRow.Field(Of Int32?) _
                                            (Common.DAL.Silos.DBUser_TeamMemberList.Fields.DBUSERID) _
                                            , changedRow.Field(Of Boolean?) _
                                                (Common.DAL.Silos.DBUser_TeamMemberList.Fields.ISSELECTED).GetValueOrDefault() _
                                            , changedRow.Field(Of Int32?) _
                                                (Common.DAL.Silos.DBUser_TeamMemberList.Fields.NEWALTERNATIVELEAVEAPPROVERUID) _
                                            , changedRow.Field(Of Int32?) _
                                                (Common.DAL.Silos.DBUser_TeamMemberList.Fields.NEWCOACHUID) _
                                            , changedRow.Field(Of Int32?) _
                                                (Common.DAL.Silos.DBUser_TeamMemberList.Fields.NEWLEAVEAPPROVERUID) _
                                            , changedRow.Field(Of Int32?) _
                                                (Common.DAL.Silos.DBUser_TeamMemberList.Fields.TEAMMEMBERUID)
                                    )

                    If Not saveResult.Success Then
                        ' Only failures that are not validation failures are logged. Validation
                        ' failures are shown on the row alone.
                        If saveResult.IsNotValidation Then MainForm.LogScreenProcResultError(saveResult)
                        changedRow.SetField(Of String) _
                                    (Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName,
                                     saveResult.UserErrorMessage)
                        changedRow.SetField(Of Boolean) _
                                    (Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)

                        ' ErrorData is created on the first failure as an empty copy of the grid's
                        ' table structure. ImportRow then copies the row, including the error text
                        ' and flag just set, for Refresh_Grid to merge back.
                        If gridFields.Grid.ErrorData Is Nothing Then _
                                    gridFields.Grid.ErrorData = gridFields.Grid.Data.Clone()
                        gridFields.Grid.ErrorData.ImportRow(changedRow)

                        gridFields.Grid.ErrorCount += 1
                    Else
                        gridFields.Grid.SuccessCount += 1
                    End If

                Next

            End If

            ' The result depends on the counts accumulated above.
            Return gridFields.Grid.IsSuccess

        End Function

#End Region

    End Class

End Namespace
