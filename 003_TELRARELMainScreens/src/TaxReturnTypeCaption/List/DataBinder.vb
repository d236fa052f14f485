' Loads the data for a tax return type caption list screen: filter lookups, grid rows, and the
' check that at least one filter is set. RefreshMainFilters fills the filter combo boxes from the
' data layer, caches each lookup in FILTER_PANEL_DATA, and enables the filter button through
' Filters_IsValid. Refresh_Grid passes the current filter values to the data layer and adds
' bookkeeping columns to the result. It then lays the rows that failed the last save over the
' fresh rows before handing the table to the grid. All state comes through the shared
' Configuration, and any data failure in Refresh_Grid sends the screen into its abort-and-close
' path.
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports RalnoRo.WinForms.Base
Imports TELRAREL.Common.Helpers.TaxReturnTypeCaption
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Helpers
Imports System.[Text]


Namespace TaxReturnTypeCaption.List
    Public Class DataBinder

        ''' <summary>
        ''' Shared screen configuration that supplies the field controls, spawn parameters, the
        ''' initialised flag and the abort-and-close state read in Refresh_Grid.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Property IsDirty As Boolean = False

        Public Sub New(ByVal configuration As Configuration)
            _cfg = configuration
        End Sub
        ''' <summary>
        ''' Rebuilds the grid from the data layer and re-applies any rows left in Grid.ErrorData by
        ''' the previous save. Errors are not rethrown; they are recorded through SetAbortAndClose.
        ''' </summary>
        Public Sub Refresh_Grid()
            Dim screenFields = _cfg.Fields
            Dim dtResultSet As DataTable
            Try
                ' Arguments are positional and follow the data layer's order, not the filter
                ' panel's order. For example, IsNotExtraLabel comes before QuestionID and
                ' IsNotMasterCaption comes last, so reordering them would send values to the wrong
                ' parameters.
                Grid_DATA.CacheItem = RENNONOR.DataLayer.TaxReturnTypeCaption_All.Get(Nothing, screenFields.TaxReturnTypeIDFilterComboBox.SelectedValue,
                screenFields.ScreenIDFilterComboBox.SelectedValue, screenFields.IsNotExtraLabelFilterCheckBox.IsChecked.Value, screenFields.QuestionIDFilterComboBox.SelectedValue,
                screenFields.CCHExportQuestionInfoStatusIDFilterComboBox.SelectedValue, screenFields.CCHImportQuestionInfoStatusIDFilterComboBox.SelectedValue,
                screenFields.CopyQuestionInfoStatusIDFilterComboBox.SelectedValue,
                screenFields.DBSearchTextFilterTextBox.Value, screenFields.IsNotMasterCaptionFilterCheckBox.IsChecked.Value)
                ' A failed fetch is wrapped so the first Catch can pass its parameter text and
                ' user message to SetAbortAndClose.
                If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem)

                ' Only the runtime permission is set here; it takes effect when
                ' ApplyPermissionType runs after the grid is rebound.
                screenFields.Grid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                dtResultSet = Grid_DATA.CacheItem.Data
                ' These five columns are added after the fetched columns, with defaults that mark
                ' each fetched row as valid, not deleted, unchanged and error-free. ErrorData rows
                ' are copied in below through ItemArray, which assigns by position, so their
                ' column order must match this layout.
                dtResultSet.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                dtResultSet.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                dtResultSet.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                dtResultSet.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                dtResultSet.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                If (screenFields.Grid.ErrorData IsNot Nothing) Then

                    ' Collects one message per error row whose TaxReturnTypeCaptionID no longer
                    ' appears in the fresh result set.
                    Dim missingRows As New List(Of String)
                    ' Show the previous CRUD errors for the last action in the system row error column
                    For Each dr As DataRow In screenFields.Grid.ErrorData.Rows
                        Dim TaxReturnTypeCaptionID = dr.Field(Of Integer?)(Fields.Grid_Columns.TaxReturnTypeCaptionID.ColumnName)
                        ' An error row with no TaxReturnTypeCaptionID was never saved. It goes to the
                        ' Else branch and is re-added as a new row.
                        If TaxReturnTypeCaptionID IsNot Nothing AndAlso TaxReturnTypeCaptionID.HasValue Then
                            ' Matches on TaxReturnTypeCaptionID. A fetched row with a null ID
                            ' compares as Nothing, so Where does not select it.
                            Dim rows = From row As DataRow In dtResultSet.Rows
                                       Where row.Field(Of Integer?)(Fields.Grid_Columns.TaxReturnTypeCaptionID.ColumnName) = TaxReturnTypeCaptionID
                                       Select row
                            If Not rows.Any Then
                                Dim errorText As String = dr.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                ' Keeps the error text from its first asterisk onward. For
                                ' example, "Row 4 *Duplicate caption" becomes "*Duplicate caption"
                                ' under the ID line.
                                missingRows.Add($"{Fields.Grid_Columns.TaxReturnTypeCaptionID.ColumnName}: {TaxReturnTypeCaptionID}{vbCrLf}{errorText.Substring(errorText.IndexOf("*"c)) + vbCrLf}")
                            Else
                                ' Replaces the fetched values with the error row's values, so the
                                ' user's unsaved edits and error flags are shown instead of the
                                ' database copy.
                                dtResultSet.Rows(dtResultSet.Rows.IndexOf(rows(0))).ItemArray = dr.ItemArray
                            End If
                        Else
                            ' Unsaved rows go in at index 0, so each one lands above the one
                            ' before it. Error rows A then B appear as B, A at the top of the
                            ' grid.
                            Dim newRow = dtResultSet.NewRow
                            newRow.ItemArray = dr.ItemArray
                            dtResultSet.Rows.InsertAt(newRow, 0)
                        End If
                    Next

                    'Output any errors due to missing rows
                    If missingRows.Count > 0 Then MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf & vbCrLf}Rows affected:{vbCrLf & vbCrLf}" &
                                                                 String.Join(vbCrLf, missingRows.ToArray))

                    ' Rows without an ID are never counted as missing, so any such row makes this
                    ' true. For example, 3 error rows with 1 missing gives ReadOnly, while 3 error
                    ' rows with 3 missing gives Disabled.
                    If screenFields.Grid.ErrorData.Rows.Count > missingRows.Count Then
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
                    Else
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                    End If

                    ' Restored error rows hold edits that were never saved, so the grid is flagged
                    ' as having pending changes.
                    screenFields.Grid.IsDirty = True
                Else
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                    screenFields.Grid.IsDirty = False
                End If

                ' Cleared so the same errors are not laid over the grid again on the next refresh.
                screenFields.Grid.ErrorData = Nothing

                screenFields.Grid.RefreshGrid(dtResultSet)

                ' Applies the runtime permission set above, now that the grid holds its new table.
                screenFields.Grid.ControlPermissions.ApplyPermissionType()

            Catch ex1 As ScreenDataException
                ' Passes the data layer's parameter text and user-facing message through to the
                ' abort handling.
                _cfg.SetAbortAndClose(ex1, ex1.Message, ex1.ParameterText, ex1.UserErrorMessage)
            Catch ex2 As Exception
                _cfg.SetAbortAndClose(ex2)
            Finally
                ' Runs after either Catch, and also when the flag was already set before this
                ' call, handing the screen to MainForm's critical error handling.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ''' <summary>
        ''' Binds every filter lookup. On first load it also resets all filter selections, then
        ''' enables or disables the filter button based on Filters_IsValid. Data failures are not
        ''' caught here, so the ScreenDataException reaches the caller.
        ''' </summary>
        Public Sub RefreshMainFilters()
            Dim screenFields = _cfg.Fields

            ' Stops change handlers from firing while selections are reset and combo boxes are
            ' rebound. Events are turned back on once all lookups are bound or one fails.
            WFSV.IsSuppressEvents = True
            ' The Finally clears event suppression even when a lookup throws, so later filter
            ' changes still raise events.
            Try
            ' Selections are reset only before the screen is initialised; later calls rebind the
            ' lookups and keep what the user chose.
            If Not _cfg.IsInitialised Then
                'Initialise filter selections
                screenFields.TaxReturnTypeIDFilterComboBox.SelectedValue = Nothing
                screenFields.QuestionIDFilterComboBox.SelectedValue = Nothing
                screenFields.ScreenIDFilterComboBox.SelectedValue = Nothing
                ' Refresh_Grid reads IsChecked.Value on both checkboxes, so they are given a
                ' definite False here.
                screenFields.IsNotMasterCaptionFilterCheckBox.IsChecked = False
                screenFields.IsNotExtraLabelFilterCheckBox.IsChecked = False
                screenFields.DBSearchTextFilterTextBox.Value = Nothing
                screenFields.CopyQuestionInfoStatusIDFilterComboBox.SelectedValue = Nothing
                screenFields.CCHExportQuestionInfoStatusIDFilterComboBox.SelectedValue = Nothing
                screenFields.CCHImportQuestionInfoStatusIDFilterComboBox.SelectedValue = Nothing
            End If

            ' Each lookup follows the same steps: fetch, throw on failure, then bind the data with
            ' its ID column as the value and its name column as the display text.
            FILTER_PANEL_DATA.TaxReturnTypeID_CACHEITEM = RENNONOR.DataLayer.TaxReturnType.Get()
            If Not FILTER_PANEL_DATA.TaxReturnTypeID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.TaxReturnTypeID_CACHEITEM)
            screenFields.TaxReturnTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.TaxReturnTypeID_CACHEITEM.Data,
                                                            TELRAREL.Common.DAL.Silos.TaxReturnType.Fields.TAXRETURNTYPEID,
                                                            TELRAREL.Common.DAL.Silos.TaxReturnType.Fields.TAXRETURNTYPEFULLNAME)

            FILTER_PANEL_DATA.QuestionID_CACHEITEM = RENNONOR.DataLayer.QuestionSet.Get()
            If Not FILTER_PANEL_DATA.QuestionID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.QuestionID_CACHEITEM)
            screenFields.QuestionIDFilterComboBox.Initialize(FILTER_PANEL_DATA.QuestionID_CACHEITEM.Data,
                                                            TELRAREL.Common.DAL.Silos.QuestionSet.Fields.QUESTIONID,
                                                            TELRAREL.Common.DAL.Silos.QuestionSet.Fields.QUESTIONTEXT)

            FILTER_PANEL_DATA.ScreenID_CACHEITEM = RENNONOR.DataLayer.DBScreen.Get()
            If Not FILTER_PANEL_DATA.ScreenID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ScreenID_CACHEITEM)
            screenFields.ScreenIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ScreenID_CACHEITEM.Data,
                                                            TELRAREL.Common.DAL.Silos.DBScreen.Fields.SCREENID,
                                                            TELRAREL.Common.DAL.Silos.DBScreen.Fields.SCREENFULLCAPTION)
            If Not _cfg.IsInitialised Then
                If Not _cfg.SpawnParameters.HasSpawnCallValue Then screenFields.IsNotMasterCaptionFilterCheckBox.IsChecked = False
            End If

            If Not _cfg.IsInitialised Then
                If Not _cfg.SpawnParameters.HasSpawnCallValue Then screenFields.IsNotExtraLabelFilterCheckBox.IsChecked = False
            End If

            ' The three status combos each fetch the QuestionInfoStatus list separately and keep
            ' it in their own cache item.
            FILTER_PANEL_DATA.CopyQuestionInfoStatusID_CACHEITEM = RENNONOR.DataLayer.QuestionInfoStatus.Get()
            If Not FILTER_PANEL_DATA.CopyQuestionInfoStatusID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.CopyQuestionInfoStatusID_CACHEITEM)
            screenFields.CopyQuestionInfoStatusIDFilterComboBox.Initialize(FILTER_PANEL_DATA.CopyQuestionInfoStatusID_CACHEITEM.Data,
                                                            TELRAREL.Common.DAL.Silos.QuestionInfoStatus.Fields.QUESTIONINFOSTATUSID,
                                                            TELRAREL.Common.DAL.Silos.QuestionInfoStatus.Fields.QUESTIONINFOSTATUSNAME)

            FILTER_PANEL_DATA.CCHExportQuestionInfoStatusID_CACHEITEM = RENNONOR.DataLayer.QuestionInfoStatus.Get()
            If Not FILTER_PANEL_DATA.CCHExportQuestionInfoStatusID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.CCHExportQuestionInfoStatusID_CACHEITEM)
            screenFields.CCHExportQuestionInfoStatusIDFilterComboBox.Initialize(FILTER_PANEL_DATA.CCHExportQuestionInfoStatusID_CACHEITEM.Data,
                                                            TELRAREL.Common.DAL.Silos.QuestionInfoStatus.Fields.QUESTIONINFOSTATUSID,
                                                            TELRAREL.Common.DAL.Silos.QuestionInfoStatus.Fields.QUESTIONINFOSTATUSNAME)

            FILTER_PANEL_DATA.CCHImportQuestionInfoStatusID_CACHEITEM = RENNONOR.DataLayer.QuestionInfoStatus.Get()
            If Not FILTER_PANEL_DATA.CCHImportQuestionInfoStatusID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.CCHImportQuestionInfoStatusID_CACHEITEM)
            screenFields.CCHImportQuestionInfoStatusIDFilterComboBox.Initialize(FILTER_PANEL_DATA.CCHImportQuestionInfoStatusID_CACHEITEM.Data,
                                                TELRAREL.Common.DAL.Silos.QuestionInfoStatus.Fields.QUESTIONINFOSTATUSID,
                                                TELRAREL.Common.DAL.Silos.QuestionInfoStatus.Fields.QUESTIONINFOSTATUSNAME)

            Finally
                WFSV.IsSuppressEvents = False
            End Try

            ' Filters_IsValid also sets or clears the validation label, so this call updates the
            ' message shown under the filters.
            If _cfg.DataBinder.Filters_IsValid Then
                screenFields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
            Else
                screenFields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
            End If

            screenFields = Nothing

        End Sub

        ''' <summary>
        ''' Validity currently depends only on whether some filter is set.
        ''' </summary>
        Public Function Filters_IsValid() As Boolean
            Dim screenFields = _cfg.Fields
            If Not Filters_IsSelected() Then Return False
            Return True
        End Function

        Public Function Filters_IsSelected() As Boolean
            Dim screenFields = _cfg.Fields

            ' Cleared first so a message left by an earlier failed check disappears as soon as any
            ' filter is set.
            screenFields.Filter_ValidationLabel.Caption = ""

            ' Returns at the first filter that holds a value; the order of these checks does not
            ' change the result.
            If screenFields.TaxReturnTypeIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
            If screenFields.QuestionIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
            If screenFields.ScreenIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
            If screenFields.IsNotMasterCaptionFilterCheckBox.IsChecked Then Return True
            If screenFields.IsNotExtraLabelFilterCheckBox.IsChecked Then Return True
            If screenFields.DBSearchTextFilterTextBox.Value IsNot Nothing Then Return True
            If screenFields.CopyQuestionInfoStatusIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
            If screenFields.CCHExportQuestionInfoStatusIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
            If screenFields.CCHImportQuestionInfoStatusIDFilterComboBox.SelectedValue IsNot Nothing Then Return True

            ' Reached only when every combo box is empty, both checkboxes are unchecked and the
            ' search text is Nothing.
            screenFields.Filter_ValidationLabel.Caption = "Please select at least one filter"
            Return False

        End Function

    End Class
End Namespace
