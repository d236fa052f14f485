' Loads, filters, shows and saves client team-member assignment rows for a screen whose controls
' and state are held by a shared Configuration. RefreshMainFilters fills the four filter combo
' boxes from the data layer while events are suppressed, and enables the filter button only when
' Filters_IsValid finds a team member selected. Refresh_Grid queries rows using those four filter
' values, adds private tracking columns, merges back rows that failed the last save, and hands the
' table to the grid. Grid_Save sends changed, non-deleted rows to the data layer and copies
' failures into the grid's ErrorData, which the next Refresh_Grid consumes and clears.
Imports System.Windows.Forms
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports TELRAREL.Common
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.Helpers.RENNONOR
Imports TELRAREL.Common.Structures
Imports TELRAREL.Main.Screens.Client_TeamMember.Details.Fields
Imports TELRAREL.Main.Screens.Client_TeamMember.Details.Fields.Grid_Columns

Namespace Client_TeamMember.Details
Public Class DataBinder
    Private ReadOnly _cfg As Configuration
    Public Property IsDirty As Boolean = False

    Public Sub New(configuration As Configuration)
        _cfg = configuration
    End Sub

    ''' <summary>
    ''' Failures are not thrown to the caller: a failed data-layer result or any other exception
    ''' goes to SetAbortAndClose, and the Finally block raises the screen critical error whenever
    ''' the configuration reports abort-and-close.
    ''' </summary>
    Public Sub Refresh_Grid()
        Dim screenFields = _cfg.Fields
        Try
            ' reload from DB
            Grid_DATA.CacheItem = DataLayer.Client_TeamMemberList.Get(screenFields.TeamMemberUIDFilterComboBox.SelectedValue, screenFields.NewAdminUIDFilterComboBox.SelectedValue, screenFields.NewSalesPersonUIDFilterComboBox.SelectedValue, screenFields.NewTaxContactUIDFilterComboBox.SelectedValue)
            ' Turning an unsuccessful result into ScreenDataException lets the first catch pass
            ' its message, parameter text and user error message on.
            If Not Grid_DATA.CacheItem.Success Then
                Throw New ScreenDataException(Grid_DATA.CacheItem)
            End If

            ' set the runtime permissions
            screenFields.Grid.ControlPermissions.RuntimePermissionType = PermissionType.Edit

            Dim dt_data = Grid_DATA.CacheItem.Data

            ' add private columns
            dt_data.Columns.Add(New DataColumn(COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
            dt_data.Columns.Add(New DataColumn(COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            dt_data.Columns.Add(New DataColumn(COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            dt_data.Columns.Add(New DataColumn(COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            dt_data.Columns.Add(New DataColumn(COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

            ' add back the error rows
            If screenFields.Grid.ErrorData IsNot Nothing Then
                Dim rowErrors As New List(Of String)
                For Each errorRow As DataRow In screenFields.Grid.ErrorData.Rows
                    ' A row with no ClientID has never been stored, so it cannot be matched and is
                    ' inserted at the top instead.
                    Dim intID = errorRow.Field(Of Integer?)(ClientID.ColumnName)
                    If intID Is Nothing Then
                        Dim dtRow As DataRow = dt_data.NewRow
                        dtRow.ItemArray = errorRow.ItemArray
                        dt_data.Rows.InsertAt(dtRow, 0)
                    Else
                        ' Comparing two Integer? values with = gives Nothing when either is
                        ' Nothing, and Where treats that as false, so fresh rows with a null
                        ' ClientID never match.
                        Dim matched = From row As DataRow In dt_data.Rows Where row.Field(Of Integer?)(ClientID.ColumnName) = intID Select row
                        If Not matched.Any Then
                            Dim errorText = errorRow.Field(Of String)(COLUMN_ERRORTEXT.ColumnName)
                            ' The listed text keeps the error from its first '*' onward, so it
                            ' expects a '*' in it; with none, IndexOf gives -1, Substring throws,
                            ' and the general catch aborts the screen.
                            rowErrors.Add($"{ClientID.ColumnName}: {intID}{vbCrLf}{errorText.Substring(errorText.IndexOf("*"c))}{vbCrLf}" & "")
                        Else
                            ' The fresh row is overwritten with the failed edit so the user sees
                            ' their unsaved values together with the error flag and text.
                            dt_data.Rows(dt_data.Rows.IndexOf(matched(0))).ItemArray = errorRow.ItemArray
                        End If
                    End If
                Next
                If rowErrors.Count > 0 Then
                    MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf}{vbCrLf}Rows affected:{vbCrLf}{vbCrLf}{String.Join(vbCrLf, rowErrors.ToArray)}", False)
                End If
                ' The error button shows if at least one error row reached the grid: with 3 error
                ' rows and 1 unmatched, 3 > 1 gives View; with all 3 unmatched it is Hidden. Rows
                ' with no ClientID always count as placed.
                If screenFields.Grid.ErrorData.Rows.Count > rowErrors.Count Then
                    COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.View
                Else
                    COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                End If
                ' Restored error rows still hold unsaved changes, so the grid is marked dirty and
                ' a later Grid_Save retries them.
                screenFields.Grid.IsDirty = True
            Else
                COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                screenFields.Grid.IsDirty = False
            End If
            ' Clearing here stops the same errors being merged again on the next refresh;
            ' Grid_Save rebuilds ErrorData.
            screenFields.Grid.ErrorData = Nothing

            screenFields.Grid.RefreshGrid(dt_data)
            screenFields.Grid.ControlPermissions.ApplyPermissionType()

        Catch ex_sd As ScreenDataException
            _cfg.SetAbortAndClose(ex_sd, ex_sd.Message, ex_sd.ParameterText, ex_sd.UserErrorMessage)
        Catch ex_gen As Exception
            _cfg.SetAbortAndClose(ex_gen)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    Public Sub RefreshMainFilters()
        Dim screenFields = _cfg.Fields
        ' Suppressing events keeps selection-change handlers from firing while the combo boxes are
        ' reset and reinitialised.
        Settings.WFSV.IsSuppressEvents = True

        ' Selections are cleared only before the configuration is initialised; later calls leave
        ' the current selections in place before Initialize runs.
        If Not _cfg.IsInitialised Then
            screenFields.TeamMemberUIDFilterComboBox.SelectedValue = Nothing
            screenFields.NewTaxContactUIDFilterComboBox.SelectedValue = Nothing
            screenFields.NewAdminUIDFilterComboBox.SelectedValue = Nothing
            screenFields.NewSalesPersonUIDFilterComboBox.SelectedValue = Nothing
        End If

        FILTER_PANEL_DATA.TeamMemberUID_CACHEITEM = DataLayer.DBUser_SimpleList.Get(Nothing, Nothing, False)
        If Not FILTER_PANEL_DATA.TeamMemberUID_CACHEITEM.Success Then
            Throw New ScreenDataException(FILTER_PANEL_DATA.TeamMemberUID_CACHEITEM)
        End If
        screenFields.TeamMemberUIDFilterComboBox.Initialize(FILTER_PANEL_DATA.TeamMemberUID_CACHEITEM.Data, DAL.Silos.DBUser_SimpleList.Fields.DBUSERID, DAL.Silos.DBUser_SimpleList.Fields.DISPLAYNAME)
        ' Each role list comes from the same call with exactly one flag true: third for tax
        ' contact, first for admin, second for sales person.
        FILTER_PANEL_DATA.NewTaxContactUID_CACHEITEM = DataLayer.DBUser_TeamRole.Get(False, False, True)
        If Not FILTER_PANEL_DATA.NewTaxContactUID_CACHEITEM.Success Then
            Throw New ScreenDataException(FILTER_PANEL_DATA.NewTaxContactUID_CACHEITEM)
        End If
        screenFields.NewTaxContactUIDFilterComboBox.Initialize(FILTER_PANEL_DATA.NewTaxContactUID_CACHEITEM.Data, DAL.Silos.DBUser_TeamRole.Fields.DBUSERID, DAL.Silos.DBUser_TeamRole.Fields.DISPLAYNAME)
        FILTER_PANEL_DATA.NewAdminUID_CACHEITEM = DataLayer.DBUser_TeamRole.Get(True, False, False)
        If Not FILTER_PANEL_DATA.NewAdminUID_CACHEITEM.Success Then
            Throw New ScreenDataException(FILTER_PANEL_DATA.NewAdminUID_CACHEITEM)
        End If
        screenFields.NewAdminUIDFilterComboBox.Initialize(FILTER_PANEL_DATA.NewAdminUID_CACHEITEM.Data, DAL.Silos.DBUser_TeamRole.Fields.DBUSERID, DAL.Silos.DBUser_TeamRole.Fields.DISPLAYNAME)
        FILTER_PANEL_DATA.NewSalesPersonUID_CACHEITEM = DataLayer.DBUser_TeamRole.Get(False, True, False)
        If Not FILTER_PANEL_DATA.NewSalesPersonUID_CACHEITEM.Success Then
            Throw New ScreenDataException(FILTER_PANEL_DATA.NewSalesPersonUID_CACHEITEM)
        End If
        screenFields.NewSalesPersonUIDFilterComboBox.Initialize(FILTER_PANEL_DATA.NewSalesPersonUID_CACHEITEM.Data, DAL.Silos.DBUser_TeamRole.Fields.DBUSERID, DAL.Silos.DBUser_TeamRole.Fields.DISPLAYNAME)

        Settings.WFSV.IsSuppressEvents = False
        ' The filter button is only usable once a team member filter is chosen.
        If _cfg.DataBinder.Filters_IsValid Then
            screenFields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Edit
        Else
            screenFields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
        End If
        screenFields = Nothing
    End Sub

    ''' <summary>
    ''' Only the team member filter is required; the other three may stay empty and are passed to
    ''' the list query as they are.
    ''' </summary>
    Public Function Filters_IsValid() As Boolean
        If Not _cfg.Fields.TeamMemberUIDFilterComboBox.SelectedValue.HasValue Then
            Return False
        End If
        Return True
    End Function

    Public Function Grid_Save() As Boolean
        Dim screenFields = _cfg.Fields
        If screenFields.Grid.IsDirty Then
            screenFields.Grid.ResetCounts()
            ' A row is saved only if HasChanged is True and IsDeleted is False; with nullable And,
            ' a null flag never yields True, so such rows are skipped.
            For Each saveRow As DataRow In (From changedRow In screenFields.Grid.Data Where changedRow.Field(Of Boolean?)(COLUMN_HASCHANGED.ColumnName) And Not changedRow.Field(Of Boolean?)(COLUMN_ISDELETED.ColumnName) Select changedRow)
                ' A null ISSELECTED is sent as False.
                Dim result = DataLayer.Client_TeamMember.Execute(saveRow.Field(Of Integer?)(DAL.Silos.Client_TeamMemberList.Fields.CLIENTID), saveRow.Field(Of Integer?)(DAL.Silos.Client_TeamMemberList.Fields.NEWADMINUID), saveRow.Field(Of Integer?)(DAL.Silos.Client_TeamMemberList.Fields.NEWSALESPERSONUID), saveRow.Field(Of Integer?)(DAL.Silos.Client_TeamMemberList.Fields.NEWTAXCONTACTUID), saveRow.Field(Of Integer?)(DAL.Silos.Client_TeamMemberList.Fields.TEAMMEMBERUID), saveRow.Field(Of Boolean?)(DAL.Silos.Client_TeamMemberList.Fields.ISSELECTED).GetValueOrDefault())
                If Not result.Success Then
                    ' Only non-validation failures are logged, but every failure gets its user
                    ' error message and error flag on the row.
                    If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
                    saveRow.SetField(COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage)
                    saveRow.SetField(COLUMN_ERRORFLAG.ColumnName, True)
                    If screenFields.Grid.ErrorData Is Nothing Then
                        ' Clone copies the schema without rows, so ImportRow can then take failed
                        ' rows with all columns, private ones included.
                        screenFields.Grid.ErrorData = screenFields.Grid.Data.Clone
                    End If
                    screenFields.Grid.ErrorData.ImportRow(saveRow)
                    screenFields.Grid.ErrorCount += 1
                Else
                    screenFields.Grid.SuccessCount += 1
                End If
            Next
        End If
        ' IsSuccess comes from the grid's counts reset above; when the grid is not dirty, no rows
        ' are sent and the counts are left as they were.
        Return screenFields.Grid.IsSuccess
    End Function

End Class
End Namespace
