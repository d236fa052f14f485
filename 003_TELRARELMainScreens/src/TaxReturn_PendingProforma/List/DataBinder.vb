' Loads the pending proforma tax-return list into a grid, fills the four filter combo boxes, and
' saves the rows the user marked as deleted. Refresh_Grid reads the current filter values, fetches
' the list and adds bookkeeping columns. It then merges back any rows that Grid_Save put into the
' grid's ErrorData after a failed delete, so those errors stay visible after the reload, and it
' clears ErrorData once they have been used. RefreshMainFilters fills the combos with events
' suppressed, then sets the filter button's visibility from Filters_IsValid.
Imports RalnoRo
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers

Namespace TaxReturn_PendingProforma.List
Public Class DataBinder
    ''' <summary>
    ''' Shared screen configuration giving access to the controls (Fields), the abort-and-close
    ''' state and, through _cfg.DataBinder, this binder.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Public Property IsDirty As Boolean = False

    Public Sub New(configuration As Configuration)
        _cfg = configuration
    End Sub

    Public Sub Refresh_Grid()
        With _cfg.Fields
            Try
                ' The filter controls' current values are passed as they are, so after the reset
                ' in RefreshMainFilters each of them may be Nothing.
                Grid_DATA.CacheItem = RENNONOR.DataLayer.TaxReturn_ProformaPendingList.Get(.TaxYearFilterComboBox.SelectedValue, .ClientStatusIDFilterComboBox.SelectedValue, .TaxContactUIDFilterComboBox.SelectedValue, .DBSearchTextFilterTextBox.Value, .OfficeIDFilterComboBox.SelectedValue)
                ' A failed fetch is thrown as a ScreenDataException, which the catch below turns
                ' into an abort-and-close.
                If Not Grid_DATA.CacheItem.Success Then Throw New Structures.ScreenDataException(Grid_DATA.CacheItem)

                ' Full permission is set here but only takes effect through ApplyPermissionType
                ' after the grid is refreshed.
                .Grid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.Full

                Dim data As DataTable = Grid_DATA.CacheItem.Data
                'add extra columns
                data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})
                If .Grid.ErrorData IsNot Nothing Then
                    'handle row errors for save with no save and reload
                    Dim err As New List(Of String)
                    For Each rowe As DataRow In .Grid.ErrorData.Rows
                        ' Rows with no TaxReturnID were never stored, so they cannot be matched to
                        ' a fetched row.
                        Dim pkv = rowe.Field(Of Nullable(Of Integer))(Fields.Grid_Columns.TaxReturnID.ColumnName)
                        If pkv.HasValue Then
                            Dim newrow = data.Rows.Cast(Of Object)().Select(Function(row) CType(row, DataRow)).Where(Function(row) row.Field(Of Nullable(Of Integer))(Fields.Grid_Columns.TaxReturnID.ColumnName) = pkv).Select(Function(row) row)
                            If Not newrow.Any Then
                                Dim ers As String = rowe.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                ' Builds an entry such as "TaxReturnID: 42", a new line, then the
                                ' error text from its first "*" onward.
                                err.Add(String.Format("{0}: {1}{2}{3}", Fields.Grid_Columns.TaxReturnID.ColumnName, pkv, ControlChars.NewLine, ers.Substring(ers.IndexOf("*")) & ControlChars.NewLine))
                            Else
                                ' Overwrites the freshly fetched row with the failed row's values,
                                ' so the user's pending change and its error text reappear.
                                data.Rows(data.Rows.IndexOf(newrow(0))).ItemArray = rowe.ItemArray
                            End If
                        Else
                            ' Unkeyed error rows have no fetched counterpart, so they are added at
                            ' the top of the grid.
                            Dim newrow = data.NewRow()
                            newrow.ItemArray = rowe.ItemArray
                            data.Rows.InsertAt(newrow, 0)
                        End If
                    Next
                    ' Only rows whose fetched counterpart has disappeared are reported here. Rows
                    ' that were placed back show their errors in the grid.
                    If err.Count > 0 Then
                        WinForms.Helpers.MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{ControlChars.NewLine}{ControlChars.NewLine}Rows affected:{ControlChars.NewLine}{ControlChars.NewLine}{String.Join(ControlChars.NewLine, err.ToArray)}")
                    End If

                    'handle error button display
                    If .Grid.ErrorData.Rows.Count > err.Count Then
                        ' Shown when at least one error row was placed back: with 3 error rows and
                        ' 1 unplaced, 3 > 1 shows the button. If every error row is unplaced, the
                        ' button is hidden.
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Read
                    Else
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
                    End If
                    ' The grid now holds rows that still need saving, so it is flagged dirty.
                    .Grid.IsDirty = True
                Else
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
                    .Grid.IsDirty = False
                End If
                ' ErrorData is used only once, so a later refresh does not apply the same errors
                ' again.
                .Grid.ErrorData = Nothing


                'refresh grid
                .Grid.RefreshGrid(data)
                .Grid.ControlPermissions.ApplyPermissionType()

            Catch ex2 As Structures.ScreenDataException
                ' Passes the screen-specific message and parameter text on to the abort handling.
                _cfg.SetAbortAndClose(ex2, ex2.Message, ex2.ParameterText, ex2.UserErrorMessage)

            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)

            Finally
                ' Runs after either catch, and also after a successful load if the abort flag was
                ' already set.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

            End Try
        End With
    End Sub

    Public Sub RefreshMainFilters()
        With _cfg.Fields
            ' Events are suppressed while the combos are reset and filled. They are switched back
            ' on when loading ends, whether or not all four lists loaded.
            WFSV.IsSuppressEvents = True
            ' There is no Catch here, so a failed list load goes to the caller after events are
            ' switched back on.
            Try
            ' The filters are cleared only before the screen is initialised. Later calls leave the
            ' current selections alone at this point.
            If Not _cfg.IsInitialised Then
                'reset the filtercombos
                .TaxYearFilterComboBox.SelectedValue = Nothing
                .OfficeIDFilterComboBox.SelectedValue = Nothing
                .ClientStatusIDFilterComboBox.SelectedValue = Nothing
                .TaxContactUIDFilterComboBox.SelectedValue = Nothing
                .DBSearchTextFilterTextBox.Value = Nothing
            End If

            'populate the combos - tax year
            FILTER_PANEL_DATA.TaxYear_CACHEITEM = RENNONOR.DataLayer.CalendarYear.Get(False, True, True, True, False, False, False, Nothing, False, False, Nothing)
            If Not FILTER_PANEL_DATA.TaxYear_CACHEITEM.Success Then Throw New Structures.ScreenDataException(FILTER_PANEL_DATA.TaxYear_CACHEITEM, False, False)
            ' The calendar year serves as both the stored value and the displayed text.
            .TaxYearFilterComboBox.Initialize(FILTER_PANEL_DATA.TaxYear_CACHEITEM.Data, DAL.Silos.CalendarYear.Fields.CALENDARYEAR, DAL.Silos.CalendarYear.Fields.CALENDARYEAR)

            'officeid
            FILTER_PANEL_DATA.OfficeID_CACHEITEM = RENNONOR.DataLayer.Office_SimpleList.Get(Nothing)
            If Not FILTER_PANEL_DATA.OfficeID_CACHEITEM.Success Then Throw New Structures.ScreenDataException(FILTER_PANEL_DATA.OfficeID_CACHEITEM, False, False)
            .OfficeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.OfficeID_CACHEITEM.Data, DAL.Silos.Office_SimpleList.Fields.OFFICEID, DAL.Silos.Office_SimpleList.Fields.OFFICENAME)

            'clientstatusid
            FILTER_PANEL_DATA.ClientStatusID_CACHEITEM = RENNONOR.DataLayer.ClientStatus.Get
            If Not FILTER_PANEL_DATA.ClientStatusID_CACHEITEM.Success Then Throw New Structures.ScreenDataException(FILTER_PANEL_DATA.ClientStatusID_CACHEITEM, False, False)
            .ClientStatusIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ClientStatusID_CACHEITEM.Data, DAL.Silos.ClientStatus.Fields.CLIENTSTATUSID, DAL.Silos.ClientStatus.Fields.CLIENTSTATUSNAME)

            'taxcontactuid
            FILTER_PANEL_DATA.TaxContactUID_CACHEITEM = RENNONOR.DataLayer.DBUser_TeamRole.Get(False, False, True)
            If Not FILTER_PANEL_DATA.TaxContactUID_CACHEITEM.Success Then Throw New Structures.ScreenDataException(FILTER_PANEL_DATA.TaxContactUID_CACHEITEM, False, False)
            .TaxContactUIDFilterComboBox.Initialize(FILTER_PANEL_DATA.TaxContactUID_CACHEITEM.Data, DAL.Silos.DBUser_TeamRole.Fields.DBUSERID, DAL.Silos.DBUser_TeamRole.Fields.DISPLAYNAME)

            'finished
            Finally
                ' Runs even when a load throws, so events are never left suppressed.
                WFSV.IsSuppressEvents = False
            End Try
            ' Reached only if all four lists loaded without an exception.
            If _cfg.DataBinder.Filters_IsValid Then
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Full
            Else
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
            End If
        End With
    End Sub

    ''' <summary>
    ''' Returns True for any filter state, so RefreshMainFilters always gives the filter button Full
    ''' permission.
    ''' </summary>
    Public Function Filters_IsValid() As Boolean
        With _cfg.Fields

        End With
        Return True
    End Function

    Public Function Grid_Save() As Boolean
        With _cfg.Fields
            ' When the grid is not dirty, no deletes are sent and the result comes from the grid's
            ' state as it already is.
            If .Grid.IsDirty Then
                'save deleted
                .Grid.ResetCounts()
                ' A null deleted flag counts as not deleted.
                For Each deletedRow As DataRow In From deletedRow1 In .Grid.Data Where deletedRow1.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName).GetValueOrDefault Select deletedRow1
                    ' Deletes by TaxReturnID. A row that was never stored passes Nothing as its
                    ' key.
                    Dim result As DAL.Framework.ProcResult = RENNONOR.DataLayer.TaxReturn.Delete(deletedRow.Field(Of Nullable(Of Integer))(DAL.Silos.TaxReturn_ProformaPendingList.Fields.TAXRETURNID), Nothing)
                    If Not result.Success Then
                        ' Only non-validation failures are logged. Validation messages are just
                        ' shown on the row.
                        If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
                        deletedRow.SetField(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage(Nothing, Nothing))
                        deletedRow.SetField(Of Boolean)(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
                        ' Created on the first failure from Grid.Data.Clone, so the failed rows go
                        ' into a table shaped like the grid. Refresh_Grid depends on this when it
                        ' copies values by position.
                        If .Grid.ErrorData Is Nothing Then .Grid.ErrorData = .Grid.Data.Clone
                        ' The imported copy carries the error text and flag, which Refresh_Grid
                        ' puts back into the reloaded grid.
                        .Grid.ErrorData.ImportRow(deletedRow)
                        .Grid.ErrorCount += 1
                    Else
                        .Grid.SuccessCount += 1
                    End If
                Next
            End If
            ' The result comes from the grid's IsSuccess, read after the counts above have been
            ' updated.
            Return .Grid.IsSuccess
        End With
    End Function

End Class
End Namespace
