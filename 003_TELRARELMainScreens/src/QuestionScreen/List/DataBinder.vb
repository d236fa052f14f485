' Loads, merges and saves the rows of a question-screen list grid, and fills its filter combo
' boxes, through RENNONOR.DataLayer calls whose results are held in Grid_DATA and
' FILTER_PANEL_DATA. RefreshMainFilters fills the question filter, and fills the screen filter
' only when a question is chosen. Refresh_Grid reads rows for those filter values and adds
' bookkeeping columns. It then merges back any rows that a failed Grid_Save left in
' Grid.ErrorData, and enables or disables grid actions depending on whether such rows exist.
' Grid_Save sends deletions first and then changed rows, copying each failed row into
' Grid.ErrorData so the next Refresh_Grid shows it again.
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Helpers

Imports TELRAREL.Common
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Helpers


Namespace QuestionScreen.List

  Public Class DataBinder

    ''' <summary>
    ''' Shared screen configuration that gives access to the controls (fields), the abort state and
    ''' the screen's DataBinder.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Public Property IsDirty As Boolean = False

    Public Sub New(configuration As Configuration)

      _cfg = configuration

    End Sub

    ''' <summary>
    ''' Failures of either data call become exceptions that the catches turn into an abort through
    ''' SetAbortAndClose, so no partial table reaches the grid.
    ''' </summary>
    Public Sub Refresh_Grid()

      Dim flds = _cfg.fields

      Try
        ' Overkill, but ensures EditorControls have data for all rows in the Grid.Data; as the Grid.Data may contain
        '  extra rows after Insert(s)
        RefreshGridCombos_Grid()
        RefreshGridCombos_Grid()

        ' The filter combos' SelectedValue is passed as it stands, and may be Nothing when no
        ' filter is chosen.
        Grid_DATA.CacheItem = RENNONOR.DataLayer.QuestionScreen.Get(flds.WinScreenIDFilterComboBox.SelectedValue, flds.QuestionIDFilterComboBox.SelectedValue)
        If Not Grid_DATA.CacheItem.Success Then
          Throw New ScreenDataException(Grid_DATA.CacheItem, False, False)
        End If
        flds.Grid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled

        ' The fetched table is extended in place with support columns whose defaults mark every
        ' fetched row as valid, not deleted, unchanged and error-free; error rows from Grid_Save
        ' were cloned from a table holding these same columns, so the ItemArray copies below line
        ' up column for column.
        Dim gridDataTable As DataTable = Grid_DATA.CacheItem.Data

        'create our support columns
        gridDataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
        gridDataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
        gridDataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
        gridDataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
        gridDataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = String.Empty})

        'if there is a non empty flds.Grid.ErrorData datatable, then merge the error rows into the grid data table
        If flds.Grid.ErrorData IsNot Nothing Then
          ' Collects one message block for each error row whose QuestionScreenID is no longer
          ' among the fetched rows.
          Dim notFoundPrimaryValues = New List(Of String)

          For Each gridRow As DataRow In flds.Grid.ErrorData.Rows
            ' A row with an ID came from an update or delete of an existing record, and is matched
            ' back to that record by ID.
            Dim primaryValue As Integer? = gridRow.Field(Of Integer?)(Fields.Grid_Columns.QuestionScreenID.ColumnName)
            If primaryValue.HasValue Then
              Dim filteredRows As IEnumerable(Of DataRow) = From row As DataRow In gridDataTable.Rows Where row.Field(Of Integer?)(Fields.Grid_Columns.QuestionScreenID.ColumnName) = primaryValue
              ' Only the first matching row is used.
              Dim foundRows As IEnumerable(Of DataRow) = From row As DataRow In filteredRows Select row

              If Not foundRows.Any() Then
                'this error record could not be found in the grid as there are no rows with this value in the grid
                Dim errorText As String = gridRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                ' The block holds the column name and ID on one line, then the error text from its
                ' first "*" onward; when the error text is Nothing the `?.` yields Nothing and
                ' only the line break is appended.
                notFoundPrimaryValues.Add($"{Fields.Grid_Columns.QuestionScreenID.ColumnName}: {primaryValue}{vbCrLf}{errorText?.Substring(errorText.IndexOf("*")) & vbCrLf}")
              Else
                Dim foundRow As DataRow = foundRows(0)
                Dim index As Integer = gridDataTable.Rows.IndexOf(foundRow)
                ' Overwrites every value of the fetched row with the error row's, so the user's
                ' unsaved edits, IsDeleted/HasChanged flags and error text reappear at the row's
                ' current position.
                gridDataTable.Rows(index).ItemArray = gridRow.ItemArray
              End If

            Else
              'this error record is a Could Not Insert type error. That is, its a row from an insert we know it failed
              Dim newGridRow As DataRow = gridDataTable.NewRow()
              newGridRow.ItemArray = gridRow.ItemArray
              ' Each failed insert goes to index 0, so they appear in reverse order: error rows A
              ' then B end up as B at 0 and A at 1.
              gridDataTable.Rows.InsertAt(newGridRow, 0)
            End If
          Next

          If notFoundPrimaryValues.Count > 0 Then
            MessageBoxHelper.ShowOK("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user." & $"{vbCrLf & vbCrLf}Rows affected:{vbCrLf & vbCrLf}{String.Join(vbCrLf, notFoundPrimaryValues.ToArray())}", False)
          End If

          ' Rows without an ID are always shown, so they count toward this check; with 3 error
          ' rows and 1 not found, 3 > 1 enables the button, while 3 rows all not found gives 3 >
          ' 3, which is false, and hides it.
          If flds.Grid.ErrorData.Rows.Count > notFoundPrimaryValues.Count Then
            ' allow row errors which can be displayed to the user can be cleared
            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
          Else
            ' dont let the user clear row errors that could not be displayed to the user
            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
          End If

          'anything with row errors is NOT insertable, the error rows must be handled first
          flds.Grid.IsInsertable = False

          'and if any row errors are present then prevent sort order changes... on both modal and dialog rows
          Fields.Grid_Columns.COLUMN_SORTORDERUPBUTTON.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
          Fields.Grid_Columns.COLUMN_SORTORDERDOWNBUTTON.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled

          'keep the Grid Dirty state as dirty as everything was NOT successfully saved
          flds.Grid.IsDirty = True
        Else
          'no row errors in this grid
          Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
          flds.Grid.IsInsertable = True

          'the use to sort modal and dialog rows
          Fields.Grid_Columns.COLUMN_SORTORDERUPBUTTON.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
          Fields.Grid_Columns.COLUMN_SORTORDERDOWNBUTTON.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled

          'reset the Grid Dirty state to NOT dirty
          flds.Grid.IsDirty = False
        End If
        ' Cleared once merged so a later refresh does not reapply the same errors; from here the
        ' errors live only in the grid rows.
        flds.Grid.ErrorData = Nothing

        flds.Grid.RefreshGrid(gridDataTable, Nothing)
        ' Applies the Enabled runtime permission set before the load, together with the other
        ' permission types changed above.
        flds.Grid.ControlPermissions.ApplyPermissionType()
      Catch exp As ScreenDataException
        _cfg.SetAbortAndClose(exp, exp.Message, exp.ParameterText, exp.UserErrorMessage, Nothing)
      Catch exp As Exception
        _cfg.SetAbortAndClose(exp, Nothing, Nothing, Nothing, Nothing)
      Finally
        ' Runs after either catch, and also when the abort flag was already set before this call.
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try

    End Sub

    ''' <summary>
    ''' Loads every WinScreen, with both filters Nothing, as the list for the grid's WinScreenID
    ''' column; a failed load throws to the caller's catches.
    ''' </summary>
    Private Sub RefreshGridCombos_Grid()

      Dim flds = _cfg.fields

      Grid_DATA.WinScreenID_CACHEITEM = RENNONOR.DataLayer.WinScreen.Get(Nothing, Nothing)
      If Not Grid_DATA.WinScreenID_CACHEITEM.Success Then
        Throw New ScreenDataException(Grid_DATA.WinScreenID_CACHEITEM, False, False)
      End If
      flds.Grid.SetComboData(Fields.Grid_Columns.WinScreenID, Grid_DATA.WinScreenID_CACHEITEM?.Data)


    End Sub

    ''' <summary>
    ''' The ScreenDataException thrown here is not caught in this method; it reaches the caller
    ''' after the Finally has turned event suppression back off.
    ''' </summary>
    Public Sub RefreshMainFilters()

      Dim flds = _cfg.fields

      ' Suppresses events while the combo values and lists are changed, so handlers do not react
      ' to each intermediate value.
      WFSV.IsSuppressEvents = True
      Try

      ' Before the screen is initialised both filters start empty; later calls keep whatever
      ' selection the combos hold.
      If Not _cfg.IsInitialised Then
        flds.QuestionIDFilterComboBox.SelectedValue = Nothing
        flds.WinScreenIDFilterComboBox.SelectedValue = Nothing
      End If

      FILTER_PANEL_DATA.QuestionID_CACHEITEM = RENNONOR.DataLayer.QuestionSet.Get()
      If Not FILTER_PANEL_DATA.QuestionID_CACHEITEM.Success Then
        Throw New ScreenDataException(FILTER_PANEL_DATA.QuestionID_CACHEITEM, False, False)
      End If
      flds.QuestionIDFilterComboBox.Initialize(FILTER_PANEL_DATA.QuestionID_CACHEITEM.Data, TELRAREL.Common.DAL.Silos.QuestionSet.Fields.QUESTIONID, TELRAREL.Common.DAL.Silos.QuestionSet.Fields.QUESTIONTEXT)

      ' The screen filter depends on the question filter: a chosen question loads only that
      ' question's screens and enables the combo, while no question clears and disables it.
      If flds.QuestionIDFilterComboBox.SelectedValue IsNot Nothing Then
        FILTER_PANEL_DATA.WinScreenID_CACHEITEM = RENNONOR.DataLayer.WinScreen.Get(flds.QuestionIDFilterComboBox.SelectedValue, Nothing)
        If Not FILTER_PANEL_DATA.WinScreenID_CACHEITEM.Success Then
          Throw New ScreenDataException(FILTER_PANEL_DATA.WinScreenID_CACHEITEM, False, False)
        End If
        flds.WinScreenIDFilterComboBox.Initialize(FILTER_PANEL_DATA.WinScreenID_CACHEITEM.Data, TELRAREL.Common.DAL.Silos.WinScreen.Fields.WINSCREENID, TELRAREL.Common.DAL.Silos.WinScreen.Fields.SCREENNAME)
        flds.WinScreenIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
      Else
        flds.WinScreenIDFilterComboBox.SelectedValue = Nothing
        flds.WinScreenIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
      End If


      Finally
        WFSV.IsSuppressEvents = False
      End Try

      ' Runs after suppression ends, and shows or hides the filter button according to
      ' Filters_IsValid.
      If _cfg.DataBinder.Filters_IsValid() Then
        flds.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
      Else
        flds.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
      End If

    End Sub

    ''' <summary>
    ''' Returns True in every case.
    ''' </summary>
    Public Function Filters_IsValid() As Boolean

      Dim flds = _cfg.fields

      Return True

    End Function

#Region " Data Access "

    ''' <summary>
    ''' Makes no data calls unless the grid is dirty; the result is read from Grid.IsSuccess in
    ''' either case, after ResetCounts and the per-row counts when a save runs.
    ''' </summary>
    Public Function Grid_Save() As Boolean

      Dim flds = _cfg.fields

      If flds.Grid.IsDirty Then
        flds.Grid.ResetCounts()

        'Deleted
        For Each deletedRow As DataRow In (From row As DataRow In flds.Grid.Data Where row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName).GetValueOrDefault = True Select row)
          ' Deletions run first over rows whose IsDeleted is True, and a null IsDeleted counts as
          ' not deleted.
          Dim retProc As DAL.Framework.ProcResult = RENNONOR.DataLayer.QuestionScreen.Delete(deletedRow.Field(Of Integer?)(TELRAREL.Common.DAL.Silos.QuestionScreen.Fields.QUESTIONSCREENID))
          If Not retProc.Success Then
            'Any parameter that appears in the DAL.Silos.TABLENAME.API should have its ControlPermissions updated to display error. Use the RetProc.Errors to achive that
            If retProc.IsNotValidation Then
              ' Only non-validation failures are logged; validation failures are reported only
              ' through the row's error text.
              MainForm.LogScreenProcResultError(retProc)
            End If
            deletedRow.SetField(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, retProc.UserErrorMessage(Nothing, Nothing))
            deletedRow.SetField(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
            If flds.Grid.ErrorData Is Nothing Then
              ' Created on the first failure as an empty clone of Grid.Data's schema, then shared
              ' by both loops so that Refresh_Grid can copy its rows back by ItemArray.
              flds.Grid.ErrorData = flds.Grid.Data.Clone
            End If
            flds.Grid.ErrorData.ImportRow(deletedRow)
            flds.Grid.ErrorCount += 1
          Else
            flds.Grid.SuccessCount += 1
          End If
        Next

        'Modified or new
        For Each changedRow As DataRow In (From row As DataRow In flds.Grid.Data Where row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName) = True AndAlso row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName) <> True Select row)
          ' Changed rows that are flagged deleted are skipped here because the loop above already
          ' handled them; a null IsMenuItem or IsEditor is sent as False.
          Dim retProc As DAL.Framework.ProcResult = RENNONOR.DataLayer.QuestionScreen.Save(changedRow.Field(Of Boolean?)(TELRAREL.Common.DAL.Silos.QuestionScreen.Fields.ISMENUITEM).GetValueOrDefault, changedRow.Field(Of Integer?)(TELRAREL.Common.DAL.Silos.QuestionScreen.Fields.QUESTIONSCREENID), changedRow.Field(Of String)(TELRAREL.Common.DAL.Silos.QuestionScreen.Fields.SCREENNAME), changedRow.Field(Of Integer?)(TELRAREL.Common.DAL.Silos.QuestionScreen.Fields.SORTORDER), changedRow.Field(Of Integer?)(TELRAREL.Common.DAL.Silos.QuestionScreen.Fields.WINSCREENID), changedRow.Field(Of String)(TELRAREL.Common.DAL.Silos.QuestionScreen.Fields.CAPTION), changedRow.Field(Of Boolean?)(TELRAREL.Common.DAL.Silos.QuestionScreen.Fields.ISEDITOR).GetValueOrDefault)
          If Not retProc.Success Then
            'Any parameter that appears in the DAL.Silos.TABLENAME.API should have its ControlPermissions updated to display error. Use the RetProc.Errors to achive that
            If retProc.IsNotValidation Then
              MainForm.LogScreenProcResultError(retProc)
            End If
            ' Each failed row keeps its error text and flag in the grid and is also imported into
            ' ErrorData, adding one to ErrorCount; each success adds one to SuccessCount.
            changedRow.SetField(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, retProc.UserErrorMessage(Nothing, Nothing))
            changedRow.SetField(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
            If flds.Grid.ErrorData Is Nothing Then
              flds.Grid.ErrorData = flds.Grid.Data.Clone
            End If
            flds.Grid.ErrorData.ImportRow(changedRow)
            flds.Grid.ErrorCount += 1
          Else
            flds.Grid.SuccessCount += 1
          End If
        Next

      End If

      Return flds.Grid.IsSuccess

    End Function

#End Region

  End Class

End Namespace
