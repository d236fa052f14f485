Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures

Namespace TaxReturn_PFICSale.Editor
''' <summary>
''' Screen helper that loads the sale flags and the sale grid for one tax return, and fills the
''' investment filter that narrows the grid.
''' </summary>
Public Class DataBinder

  Private ReadOnly _cfg As Configuration

  ' False means no changes or data has been saved since last check. Has
  ' nothing to do with the database, so is not exhaustive.
  Public Property IsDirty As Boolean = False

  Public Sub New(configuration As Configuration)

    _cfg = configuration

    ' Disable the IsDirty here, initially, to prevent controls using it on
    ' initialisation. We will trigger this ourselves once completed, once,
    ' in RefreshControls().
    Me.IsDirty = False

  End Sub

  Private Sub LoadScreenData()

    With _cfg.Fields

      ' Note: You shouldn't need to load any lookup tables here.

      ' This screen requires data passed-in from parent screen.

      If Not .TaxReturnID.HasValue Then

        SCREENDATA.CacheItem = Nothing

      Else

        Dim cacheItem = RENNONOR.DataLayer.TaxReturn_PFICSale.Get(.TaxReturnID, Nothing)
        If Not cacheItem.Success Then Throw New ScreenDataException(cacheItem, False, False)
        ' Exactly one row is required, because the check below and the single-value reads in
        ' RefreshControls use only the first row.
        If Not cacheItem.IsSingleRow Then Throw New ScreenDataException(cacheItem, True, False)

        If Not cacheItem.Data.Rows(0).Field(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxReturn_PFICSale.Fields.TAXRETURNID).HasValue Then
          Throw New ScreenDataException("An error occurred while filtering results for 'Main_TaxPFICIDFilterComboBox': 'TaxReturnID' is NULL", False, True, Nothing, cacheItem.ParameterText)
        End If

        SCREENDATA.CacheItem = cacheItem

      End If

    End With

  End Sub

  ''' <summary>
  ''' The order matters: defaults and the spawn TaxReturnID first, then the load that depends on it,
  ''' then single-row values. IsDirty is reset last so values set while loading don't count as user
  ''' changes.
  ''' </summary>
  Public Sub RefreshControls()

    With _cfg.Fields

      ' Disable all automatic change events while this form is loading.

      WFSV.IsSuppressEvents = True

      '- - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
      ' INITIALISATION - e.g. set default values
      '- - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -

      If Not _cfg.IsInitialised Then

        .HasTaxPFICSale = False
        .IsNotValidNationality = False
        .TaxReturnID = Nothing
        .TaxReturnStatusID_IsFinal = False

        ' This was, we assume, set by the calling parent, so re-assign it to the control field.

        .TaxReturnID = _cfg.SpawnParameters.TaxReturnID

        ' Set any other control's VALUE here, that are defined programattically or by the parent form/screen via Spawn Parameters.
        ' Set any other control's VALUE here, that have default values via code either for consistancy or for ease of design.

      End If

      '- - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
      ' LOAD ALL SCREEN DATA & CONVERT CONTROL VALUES TO READABLE FORMAT
      '- - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -

      LoadScreenData()

      If _cfg.IsAbortAndClose Then
        ' Events must be turned back on before leaving early, or they stay suppressed after the
        ' screen aborts.
        WFSV.IsSuppressEvents = False
        Exit Sub
      End If

      '- - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
      ' UPDATE CONTROL VALUES FROM MAIN SCREEN DATA, IF APPLICABLE
      ' You can assume any required 'single row records' have been loaded as per above.
      '- - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -

      ' Refresh all controls that are 'single-row'.

      If .TaxReturnID.HasValue Then .HasTaxPFICSale = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.TaxReturn_PFICSale.Fields.HASTAXPFICSALE, True)

      ' Guarded like the line above because CacheItem is Nothing when there is no TaxReturnID.
      If .TaxReturnID.HasValue Then .IsNotValidNationality = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.TaxReturn_PFICSale.Fields.ISNOTVALIDNATIONALITY, True)

      If .TaxReturnID.HasValue Then .TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.TaxReturn_PFICSale.Fields.TAXRETURNSTATUSID_ISFINAL, True)

      WFSV.IsSuppressEvents = False

      ' RESET DIRTY FLAG
      Me.IsDirty = False

    End With

  End Sub

  Public Sub SetControlInitialValues()

    ' SET CONTROL 'INITIAL' VALUES. e.g. for detecting changes or undo.

    '- - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    ' GRID DATA HANDLERS
    '- - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -

  End Sub

  Public Sub Refresh_Grid()

    With _cfg.Fields

      Try

        If .TaxReturnID.HasValue Then

          ' We always get the latest underlying grid data, however if there are user decisions outstanding, we will
          ' merge the original contents into this rebind.

          ' Note: When binding to the grid, the grid uses a copy, so any change to .DataSource or .Tag will not automatically propogate up.
          Grid_DATA.CacheItem = RENNONOR.DataLayer.TaxPFICSale_List.Get(.Main_TaxPFICIDFilterComboBox.SelectedValue, .TaxReturnID)
          If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem, False, False)

          .Grid.ControlPermissions.RuntimePermissionType = PermissionType.Normal

          Dim gridData As DataTable = Grid_DATA.CacheItem.Data

          ' CACHING OF GRID COLUMNS NO LONGER REQUIRED

          '- - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
          ' PREPARE TABLE FOR CONVERSION - e.g. add columns
          '- - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -

          gridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
          ' These columns are added before merging because ErrorData rows are copied in by
          ' ItemArray, which is positional. ErrorData must have the same columns in the same order
          ' as this table once the columns are added.
          gridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          gridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          gridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          gridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = "N/A"})

          '- - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
          ' RESOLVE PROCESSING/CRITICAL ERROR CONFLICTS
          '- - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -

          If .Grid.ErrorData IsNot Nothing Then

            'Attempt to update rows that have been locked for processing or had an error on update.
            'The 'ErrorData' table is a full copy of the original rows. We first clone the current data
            'and attempt to merge the ErrorData in, and if we have no conflicts, we rebind with the latest
            'underlying data. If conflicts exist (e.g. un-committed data exists on row that has been removed)
            'we inform the user which rows couldn't be matched (and relied on their tracking the changes)
            'and the data that is unmatched is thrown away.

            ' Note: 'ErrorData' is where we place copies of rows we cannot automatically merge, and the user
            ' needs to manually merge manually. This happens when the underlying data no longer exists.
            ' We include the text of the error depuff for support so all the information that would have helped
            ' is included 'as is'. This is not for the user themselves.

            Dim ignoredMergeText As New Generic.List(Of String)

            For Each row As DataRow In .Grid.ErrorData.Rows

              ' A null ID means the row never got a database ID, so no current row can match it.
              Dim id = row.Field(Of Integer?)(Fields.Grid_Columns.TaxPFICSaleID.ColumnName)

              If Not id.HasValue Then

                ' Row has been added in processing, with an exception.
                ' Add it directly to the data.

                ' We do this as we need to reinsert the row with its validation fail so the user can clean up the row. However, any new rows 
                ' would not have been included when we landed the data, as they had not (fully) entered the database, so they need to be reinserted.

                Dim newRow As DataRow = gridData.NewRow()
                newRow.ItemArray = row.ItemArray
                ' Rows added back are placed at the top of the grid.
                gridData.Rows.InsertAt(newRow, 0)

              Else

                ' Row was updated (or deleted? - unlikely) in processing, with an exception.

                Dim affectedRows As IEnumerable(Of DataRow) = (From r In gridData.Rows.Cast(Of DataRow)() Where r.Field(Of Integer?)(Fields.Grid_Columns.TaxPFICSaleID.ColumnName) = id)

                If Not affectedRows.Any() Then

                  'Data has been modified manually by the user and the row no longer exists, or has been locked by another user.
                  'Append this conflict, as well as the error, to a list, to inform the user after the fact.

                  Dim errorText = row.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                  ' Only the text from the first '*' onward is kept. The stored error text must
                  ' contain a '*', because IndexOf returns -1 and Substring(-1) throws, which
                  ' aborts the screen.
                  ignoredMergeText.Add($"{Fields.Grid_Columns.TaxPFICSaleID.ColumnName}: {id}{vbCrLf}{errorText.Substring(errorText.IndexOf("*"c))}{vbCrLf}" & "")

                Else

                  'Merge ErrorData with data from current or existing row

                  Dim existingRow As DataRow = affectedRows(0)
                  Dim errorUpdateRow As DataRow = row

                  ' With duplicate IDs, only the first matching row takes the error copy.
                  Dim currentRowIndex As Integer = gridData.Rows.IndexOf(existingRow)
                  gridData.Rows(currentRowIndex).ItemArray = errorUpdateRow.ItemArray

                End If

              End If
            Next

            If ignoredMergeText.Count > 0 Then

              MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf & vbCrLf}Rows affected:{vbCrLf & vbCrLf}{String.Join(vbCrLf, ignoredMergeText.ToArray)}")

            End If

            ' Rows without an ID and matched rows both count as shown. For example, 3 error rows
            ' with 1 unmatched gives 3 > 1, so the button is read-only. If all 2 rows are
            ' unmatched, 2 > 2 is false and the button is hidden.
            If .Grid.ErrorData.Rows.Count > ignoredMergeText.Count Then
              Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            Else
              Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
            End If

            ' Error rows put back on the grid are still unsaved, so the grid stays dirty.
            .Grid.IsDirty = True

          Else

            ' With no outstanding errors, every column is read-only and nothing is pending.
            .Grid.ControlPermissions.SetControlPermissionTypeForAllColumns(PermissionType.ReadOnly)

            .Grid.IsDirty = False

          End If

          ' Clear after last use.
          .Grid.ErrorData = Nothing

          '- - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -

          .Grid.RefreshGrid(gridData, Nothing)

          .Grid.ControlPermissions.DesignPermissionType = PermissionType.Normal

        Else

          ' With no tax return, nothing is loaded and the grid is hidden. ErrorData is left as it
          ' is on this path.
          .Grid.ControlPermissions.DesignPermissionType = PermissionType.Hidden

        End If

        .Grid.ControlPermissions.ApplyPermissionType()

      Catch exS As ScreenDataException

        _cfg.SetAbortAndClose(exS, exS.Message, exS.ParameterText, exS.UserErrorMessage)

      Catch ex As Exception

        _cfg.SetAbortAndClose(ex)

      Finally

        ' This runs on success as well, so an abort set before this call also triggers the
        ' critical-error handling.
        If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)

      End Try

    End With

  End Sub


#Region "Filter Data Handlers"
  Public Sub RefreshTabFilters_MainTab()

    Try

      With _cfg.Fields

        If Not _cfg.IsInitialised Then

          ' A Selected Index of zero placed automatically.

          .Main_TaxPFICIDFilterComboBox.SelectedValue = Nothing

        End If

        ' Only investments for this tax return are loaded.
        TAB_MAIN_FILTER_DATA.TaxPFICID_CACHEITEM = RENNONOR.DataLayer.TaxPFIC_SimpleList.Get(Nothing, .TaxReturnID, True, Nothing)
        If Not TAB_MAIN_FILTER_DATA.TaxPFICID_CACHEITEM.Success Then Throw New ScreenDataException(TAB_MAIN_FILTER_DATA.TaxPFICID_CACHEITEM, False, False)

        ' Events are suppressed while the combo box is filled, so filling it does not act as a
        ' user selection.
        WFSV.IsSuppressEvents = True
        .Main_TaxPFICIDFilterComboBox.Initialize(TAB_MAIN_FILTER_DATA.TaxPFICID_CACHEITEM.Data, TaxPFIC_SimpleList.Fields.TAXPFICID, TaxPFIC_SimpleList.Fields.TAXPFICFULLNAME)
        WFSV.IsSuppressEvents = False

        ' SelectFirstItem runs after events are turned back on, so its selection change is handled
        ' normally. It runs only when no value survived initialisation.
        If Not .Main_TaxPFICIDFilterComboBox.SelectedValue.HasValue Then .Main_TaxPFICIDFilterComboBox.SelectFirstItem()

      End With

    Catch exS As ScreenDataException

      _cfg.SetAbortAndClose(exS, exS.Message, exS.ParameterText, exS.UserErrorMessage)

    Catch ex As Exception

      _cfg.SetAbortAndClose(ex)

    Finally

      If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)

    End Try

  End Sub
#End Region


#Region "Filter Rule Checkers"

  Public Function MainTabFilters_IsValid() As Boolean

    ' The filter is valid only when an investment is selected. Refresh_Grid passes this value to
    ' the list query.
    Return If(_cfg.Fields.Main_TaxPFICIDFilterComboBox.SelectedValue.HasValue, True, False)

  End Function

#End Region

End Class
End Namespace
