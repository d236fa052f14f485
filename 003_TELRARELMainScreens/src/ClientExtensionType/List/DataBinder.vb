' Loads and saves the client extension type list screen: it fills the filter combo boxes from the
' data layer, fetches the grid rows that match the chosen filters, overlays rows that failed an
' earlier save, and deletes rows flagged for deletion. Every method works on the controls reached
' through the configuration's Fields, so they share that state with the rest of the screen. The
' usual order is RefreshMainFilters, then Refresh_Grid, then Grid_Save. Rows that fail in
' Grid_Save are collected in the grid's ErrorData, and the next Refresh_Grid merges them over the
' fresh data and then clears it.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Helpers

Imports TELRAREL.Common
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports TELRAREL.Main.Screens.Shared

Namespace ClientExtensionType.List
Public Class DataBinder
    ''' <summary>
    ''' Supplies the screen's controls, its ClientID and its initialised and abort state; it is set
    ''' once in the constructor.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Public Property IsDirty As Boolean = False
    Public Sub New(configuration As Configuration)
        _cfg = configuration
    End Sub

    ''' <summary>
    ''' Queries rows for the current filter values, adds the bookkeeping columns, merges pending
    ''' error rows, then binds the table to the grid and applies permissions. Any failure here marks
    ''' the screen to abort and close instead of propagating.
    ''' </summary>
    Public Sub Refresh_Grid()
        With _cfg.Fields
            Try

                ' Unselected filters pass Nothing straight through, along with ClientID.
                Grid_DATA.CacheItem = RENNONOR.DataLayer.ClientExtensionType_List.Get(.ExtensionStatusIDFilterComboBox.SelectedValue, .ExtensionTypeIDFilterComboBox.SelectedValue, .TaxAuthorityIDFilterComboBox.SelectedValue, .TaxYearFilterComboBox.SelectedValue, .AdminUIDFilterComboBox.SelectedValue, .TaxContactUIDFilterComboBox.SelectedValue, .ClientID)
                ' The ScreenDataException is caught below so that its message and user text reach
                ' SetAbortAndClose.
                If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem)


                .Grid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.Full

                Dim workingTable As DataTable = Grid_DATA.CacheItem.Data

                ' Adding columns with defaults fills every fetched row as valid, not deleted,
                ' unchanged and error free. These columns must exist before the ItemArray copies
                ' below, so that error rows, which are clones of this grid's table, line up column
                ' for column.
                workingTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                workingTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                workingTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                workingTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                workingTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})


                ' ErrorData is only non-Nothing after a Grid_Save in which at least one row
                ' failed.
                If .Grid.ErrorData IsNot Nothing Then
                    Dim rowsNotApplied As New List(Of String)

                    For Each row As DataRow In .Grid.ErrorData.Rows
                        ' A row with an ID is an existing record, and its error row replaces the
                        ' fetched copy. A row without an ID was never saved, so it is re-added as
                        ' a new row.
                        Dim rowID As Nullable(Of Integer) = row.Field(Of Nullable(Of Integer))(Fields.Grid_Columns.ClientExtensionTypeID.ColumnName)
                        If rowID.HasValue Then
                            ' A fetched row whose ID is null yields a null comparison, which the
                            ' Where clause treats as no match.
                            Dim dataTableMatch = From row1 As DataRow In workingTable.Rows Where row1.Field(Of Nullable(Of Integer))(Fields.Grid_Columns.ClientExtensionTypeID.ColumnName) = rowID
                            Dim dataTableMatchProjection = From row1 In dataTableMatch Select row1

                            If Not dataTableMatchProjection.Any Then
                                Dim pmRow As String = row.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                ' Only the error text from its first asterisk onward is listed,
                                ' below the ID.
                                rowsNotApplied.Add($"{Fields.Grid_Columns.ClientExtensionTypeID.ColumnName}: {rowID}{vbCrLf}{pmRow.Substring(pmRow.IndexOf("*"c)) & vbCrLf}")
                            Else
                                ' Overwrites the whole fetched row, so the user again sees their
                                ' failed edit together with its error flag and text.
                                workingTable.Rows(workingTable.Rows.IndexOf(dataTableMatchProjection(0))).ItemArray = row.ItemArray
                            End If

                        Else
                            Dim newRow As DataRow = workingTable.NewRow()
                            newRow.ItemArray = row.ItemArray
                            ' New rows are added at the top. Several of them end up in reverse
                            ' order of ErrorData.
                            workingTable.Rows.InsertAt(newRow, 0)       'Add new row to top

                        End If
                    Next

                    ' All unmatched errors are reported together in one message instead of being
                    ' dropped silently.
                    If rowsNotApplied.Count > 0 Then
                        MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf & vbCrLf}Rows affected:{vbCrLf & vbCrLf}{String.Join(vbCrLf, rowsNotApplied.ToArray)}", False)
                    End If

                    ' The error button is enabled only if at least one error row reached the grid.
                    ' For example, with 3 error rows of which all 3 were unmatched it is disabled,
                    ' but with 3 rows and 1 unmatched it is enabled. Rows without an ID always
                    ' count as applied.
                    If .Grid.ErrorData.Rows.Count > rowsNotApplied.Count Then
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                    Else
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                    End If
                    ' The restored edits are marked dirty so that they can be saved again.
                    .Grid.IsDirty = True
                Else
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                    .Grid.IsDirty = False
                End If

                ' Cleared so the same errors are merged only once.
                .Grid.ErrorData = Nothing
                .Grid.RefreshGrid(workingTable, Nothing)
                .Grid.ControlPermissions.ApplyPermissionType()

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
            Finally
                ' Checks the flag whether or not an exception occurred, so an abort already set on
                ' the configuration also reaches ScreenCriticalError.
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Reloads every filter list and refreshes the client name display. Unlike Refresh_Grid, data
    ''' failures here throw to the caller. Only the Finally block runs before that, so the filter
    ''' button permission is not updated.
    ''' </summary>
    Public Sub RefreshMainFilters()
        With _cfg.Fields
            ' Initialising combos and setting values would otherwise raise change events mid-load.
            ' The Finally block restores event handling even on failure.
            RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
            Try

            ' Until the screen is initialised, every filter, including ClientID, starts empty.
            If Not _cfg.IsInitialised Then
                .ClientID = Nothing
                .TaxYearFilterComboBox.SelectedValue = Nothing
                .TaxAuthorityIDFilterComboBox.SelectedValue = Nothing
                .ExtensionTypeIDFilterComboBox.SelectedValue = Nothing
                .TaxContactUIDFilterComboBox.SelectedValue = Nothing
                .AdminUIDFilterComboBox.SelectedValue = Nothing
                .ExtensionStatusIDFilterComboBox.SelectedValue = Nothing
            End If

            ' Each lookup follows the same steps: fetch, throw if unsuccessful, then initialise
            ' the combo with its value and display columns. Tax year uses one column for both.
            FILTER_PANEL_DATA.TaxYear_CACHEITEM = RENNONOR.DataLayer.CalendarYear.Get(False, True, True, True, False, False, False, Nothing, False, False, Nothing)
            If Not FILTER_PANEL_DATA.TaxYear_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.TaxYear_CACHEITEM, False, False)
            .TaxYearFilterComboBox.Initialize(FILTER_PANEL_DATA.TaxYear_CACHEITEM.Data, CalendarYear.Fields.CALENDARYEAR, CalendarYear.Fields.CALENDARYEAR)

            'Initialise Tax Authority Filter
            FILTER_PANEL_DATA.TaxAuthorityID_CACHEITEM = RENNONOR.DataLayer.TaxAuthority.Get(False, Nothing)
            If Not FILTER_PANEL_DATA.TaxAuthorityID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.TaxAuthorityID_CACHEITEM, False, False)
            .TaxAuthorityIDFilterComboBox.Initialize(FILTER_PANEL_DATA.TaxAuthorityID_CACHEITEM.Data, TELRAREL.Common.DAL.Silos.TaxAuthority.Fields.TAXAUTHORITYID, TELRAREL.Common.DAL.Silos.TaxAuthority.Fields.TAXAUTHORITYNAME)

            'Initialise Tax Contact Filter
            FILTER_PANEL_DATA.TaxContactUID_CACHEITEM = RENNONOR.DataLayer.DBUser_TeamRole.Get(False, False, True)
            If Not FILTER_PANEL_DATA.TaxContactUID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.TaxContactUID_CACHEITEM, False, False)
            .TaxContactUIDFilterComboBox.Initialize(FILTER_PANEL_DATA.TaxContactUID_CACHEITEM.Data, DBUser_TeamRole.Fields.DBUSERID, DBUser_TeamRole.Fields.DISPLAYNAME)


            'Initialise Admin Filter
            FILTER_PANEL_DATA.AdminUID_CACHEITEM = RENNONOR.DataLayer.DBUser_TeamRole.Get(True, False, False)
            If Not FILTER_PANEL_DATA.AdminUID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.AdminUID_CACHEITEM, False, False)
            .AdminUIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AdminUID_CACHEITEM.Data, DBUser_TeamRole.Fields.DBUSERID, DBUser_TeamRole.Fields.DISPLAYNAME)

            'Initialise Extension Status Filter section
            FILTER_PANEL_DATA.ExtensionStatusID_CACHEITEM = RENNONOR.DataLayer.ExtensionStatus.Get(Nothing)
            If Not FILTER_PANEL_DATA.ExtensionStatusID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ExtensionStatusID_CACHEITEM, False, False)
            .ExtensionStatusIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ExtensionStatusID_CACHEITEM.Data, ExtensionStatus.Fields.EXTENSIONSTATUSID, ExtensionStatus.Fields.EXTENSIONSTATUSNAME)

            ' Extension types are loaded for the selected tax authority, so the list depends on
            ' that choice.
            If .TaxAuthorityIDFilterComboBox.SelectedValue.HasValue Then
                'get extension type for the selected tax authority
                FILTER_PANEL_DATA.ExtensionTypeID_CACHEITEM = RENNONOR.DataLayer.ExtensionType.Get(.TaxAuthorityIDFilterComboBox.SelectedValue, False, Nothing)
                If Not FILTER_PANEL_DATA.ExtensionTypeID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ExtensionTypeID_CACHEITEM, False, False)
                .ExtensionTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ExtensionTypeID_CACHEITEM.Data, TELRAREL.Common.DAL.Silos.ExtensionType.Fields.EXTENSIONTYPEID, TELRAREL.Common.DAL.Silos.ExtensionType.Fields.EXTENSIONTYPENAME)
                .ExtensionTypeIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Full
            Else
                ' Without an authority, the extension type selection is cleared and given a
                ' dependency permission of Enabled instead of Full.
                .ExtensionTypeIDFilterComboBox.SelectedValue = Nothing
                .ExtensionTypeIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
            End If

            ClientIDFilterSelector_SetDisplayValue()

            Finally
                RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
            End Try

            ' Runs after events are restored. The filter button gets Full permission only when at
            ' least one filter is set.
            If _cfg.DataBinder.Filters_IsValid Then
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Full
            Else
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
            End If

        End With
    End Sub

    ''' <summary>
    ''' Validity currently means only that something is selected. It also updates the validation
    ''' label as a side effect.
    ''' </summary>
    Public Function Filters_IsValid() As Boolean
        With _cfg.Fields
            If Not Filters_IsSelected() Then Return False


            Return True
        End With
    End Function
    Public Function Filters_IsSelected() As Boolean
        With _cfg.Fields
            ' Cleared first, so the message appears only when every check below fails.
            .Filter_ValidationLabel.Caption = ""

            ' Any single selection is enough, whichever one it is.
            If .ClientID.HasValue Then Return True
            If .TaxYearFilterComboBox.SelectedValue.HasValue Then Return True
            If .TaxAuthorityIDFilterComboBox.SelectedValue.HasValue Then Return True
            If .ExtensionTypeIDFilterComboBox.SelectedValue.HasValue Then Return True
            If .TaxContactUIDFilterComboBox.SelectedValue.HasValue Then Return True
            If .AdminUIDFilterComboBox.SelectedValue.HasValue Then Return True
            If .ExtensionStatusIDFilterComboBox.SelectedValue.HasValue Then Return True

            .Filter_ValidationLabel.Caption = "Please select at least one filter"
            Return False
        End With
    End Function

    ''' <summary>
    ''' Shows the client's name for ClientID in the selector, and throws ScreenDataException if the
    ''' lookup fails.
    ''' </summary>
    Public Sub ClientIDFilterSelector_SetDisplayValue()
        With _cfg.Fields
            If .ClientID.HasValue Then
                Dim cI As DAL.Framework.CacheItem = RENNONOR.DataLayer.Client_Search.Get(Nothing, .ClientID, False)

                If Not cI.Success Then Throw New ScreenDataException(cI, False, False)
                ' An empty lookup blanks the display but leaves ClientID unchanged.
                If cI.IsEmpty Then
                    .ClientIDFilterSelector.Value = Nothing
                Else
                    .ClientIDFilterSelector.Value = cI.Data.Rows(0).Field(Of String)(Client_Search.Fields.CLIENTNAME)
                End If
            Else
                .ClientIDFilterSelector.Value = Nothing
            End If
        End With
    End Sub

    ''' <summary>
    ''' Saving consists only of deleting flagged rows. Each failure is recorded on its row and
    ''' copied into ErrorData for the next Refresh_Grid.
    ''' </summary>
    Public Function Grid_Save() As Boolean
        With _cfg.Fields
            If .Grid.IsDirty Then
                ' Resetting the counts makes IsSuccess reflect only this pass.
                .Grid.ResetCounts()

                ' A null deleted flag counts as False, so only rows explicitly flagged are
                ' deleted.
                For Each deletedRow As DataRow In From deletedRow_walker As DataRow In .Grid.Data Where deletedRow_walker.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName).GetValueOrDefault Select deletedRow_walker
                    Dim rslt As DAL.Framework.ProcResult
                    rslt = RENNONOR.DataLayer.ClientExtensionType.Delete(deletedRow.Field(Of Integer?)(ClientExtensionType_List.Fields.CLIENTEXTENSIONTYPEID), Nothing)


                    If Not rslt.Success Then
                        ' Only non-validation failures are logged. Validation failures just appear
                        ' on the row.
                        If rslt.IsNotValidation Then
                            MainForm.LogScreenProcResultError(rslt)
                        End If

                        deletedRow.SetField(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, rslt.UserErrorMessage(Nothing, Nothing))
                        deletedRow.SetField(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)

                        ' Clone copies the structure but not the rows, which gives ImportRow a
                        ' table with matching columns. It is created on the first failure only.
                        If .Grid.ErrorData Is Nothing Then .Grid.ErrorData = .Grid.Data.Clone
                        .Grid.ErrorData.ImportRow(deletedRow)
                        .Grid.ErrorCount += 1
                    Else
                        .Grid.SuccessCount += 1
                    End If
                Next
            End If

            ' When the grid is not dirty, the counts are neither reset nor changed before this
            ' result is read.
            Return .Grid.IsSuccess

        End With
    End Function
End Class
End Namespace
