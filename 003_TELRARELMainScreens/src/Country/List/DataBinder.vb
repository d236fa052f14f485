Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.Helpers

Namespace Country.List
''' <summary>
''' Loads the countries into the grid, merges back rows that failed the last save, and saves grid
''' changes one row at a time.
''' </summary>
Public Class DataBinder

#Region "Declarations - Private"

  Private ReadOnly _cfg As Configuration

#End Region

#Region "Declarations - Public"

  ''' <summary>
  ''' This is separate from Grid.IsDirty. Configuration clears it when the screen aborts.
  ''' </summary>
  Public Property IsDirty As Boolean = False

#End Region

#Region "Construction"

  Public Sub New(configuration As Configuration)

    _cfg = configuration

  End Sub

#End Region

#Region "Public"

#Region "Refresh"

  Public Sub Refresh_Grid()

    With _cfg.Fields

      Try

        ' TDO Version combo
        Grid_DATA.TaxReturnTypeID_CACHEITEM = RENNONOR.DataLayer.TaxReturnType.Get()
        If Not Grid_DATA.TaxReturnTypeID_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(Grid_DATA.TaxReturnTypeID_CACHEITEM, False, False)
        .Grid.SetComboData(Fields.Grid_Columns.TaxReturnTypeID, Grid_DATA.TaxReturnTypeID_CACHEITEM.Data)

        Grid_DATA.CacheItem = RENNONOR.DataLayer.Country.Get()

        ' A failed load throws, so the catch below aborts and closes the screen.
        If Not Grid_DATA.CacheItem.Success Then Throw New Common.Structures.ScreenDataException(Grid_DATA.CacheItem, False, False)

        ' Apply RunTime Access type on Grid
        .Grid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.Update

        ' Bind Grid control To DataTable
        Dim gridDataTable As DataTable = Grid_DATA.CacheItem.Data

        ' Add Columns to DataTable
        gridDataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
        ' These state columns, like IsValid above, are not in the loaded data. Their defaults mark
        ' every loaded row as valid, not deleted, unchanged and error-free, which the save filters
        ' depend on.
        gridDataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
        gridDataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
        gridDataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
        gridDataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = String.Empty})

        ' ErrorData holds rows that failed the last save. They are merged into the fresh data so
        ' the user can correct them.
        If .Grid.ErrorData IsNot Nothing Then

          ' Get the Grid Rows that have an Error
          ' and refresh into the current DataGrid
          Dim invalidNoLongerExist As New List(Of String)

          For Each row As DataRow In .Grid.ErrorData.Rows

            ' A row with a key replaces the freshly loaded row with the same key. A row without a
            ' key was never stored and is re-added at the top.
            Dim primaryKeyValue As Integer? = row.Field(Of Integer?)(Fields.Grid_Columns.CountryID.ColumnName)

            If primaryKeyValue.HasValue Then

              ' Get the Row from the Grid DataTable
              ' Check If the row exists in our Entity (grid table)
              Dim gridTableRow = From gridRow As DataRow In gridDataTable.Rows
                              Where gridRow.Field(Of Integer?)(Fields.Grid_Columns.CountryID.ColumnName) = primaryKeyValue
                              Select gridRow

              ' Row no longer exists
              If Not gridTableRow.Any Then
                Dim msg As String = row.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                ' Each entry is the key column name and key value, followed by the error text from
                ' its first "*" onward.
                invalidNoLongerExist.Add($"{Fields.Grid_Columns.CountryID.ColumnName}: {primaryKeyValue}{Environment.NewLine}{msg.Substring(msg.IndexOf("*"c))}{Environment.NewLine}")
                Continue For
              End If

              ' Copy the Cells values to the Grid
              gridDataTable.Rows.Item(gridDataTable.Rows.IndexOf(gridTableRow(0))).ItemArray = row.ItemArray

            Else
              ' Add a new Grid Row to the Grid Control
              ' at the TOP of the rows (ALWAYS)
              Dim remoteRow As DataRow = gridDataTable.NewRow()
              ' The ItemArray copy needs matching columns. ErrorData is cloned from Grid.Data in
              ' Grid_Save, so the layouts match.
              remoteRow.ItemArray = row.ItemArray
              gridDataTable.Rows.InsertAt(remoteRow, 0)

            End If

          Next

          If invalidNoLongerExist.Count > 0 Then RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{Environment.NewLine}{Environment.NewLine}Rows affected:{Environment.NewLine}{Environment.NewLine}{String.Join(Environment.NewLine, invalidNoLongerExist.ToArray())}", False)

          ' The error button is allowed only if at least one error row reached the grid. For
          ' example, 3 error rows with all 3 gone means access is denied.
          If .Grid.ErrorData.Rows.Count > invalidNoLongerExist.Count Then
            ' InvalidData
            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.AllowAction
          Else
            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.AccessDenied
          End If

          ' Dirty Grid
          ' Disable INSERT when there are invalid Rows in the Grid
          .Grid.IsInsertable = False
          ' The grid is marked dirty so the next save resubmits the restored rows.
          .Grid.IsDirty = True

        Else

          ' Clean Grid
          ' Enable INSERT when there are no invalid Rows in the Grid
          Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.AccessDenied
          .Grid.IsInsertable = True
          .Grid.IsDirty = False

        End If

        ' Refresh the Grid
        .Grid.ErrorData = Nothing
        ' ErrorData is cleared just above so the same errors are not merged again on the next
        ' load.
        .Grid.RefreshGrid(gridDataTable, Nothing)

        ' Defined permission
        .Grid.ControlPermissions.ApplyPermissionType

      Catch edEx As Common.Structures.ScreenDataException

        _cfg.SetAbortAndClose(edEx, edEx.Message, edEx.ParameterText, edEx.UserErrorMessage, Nothing)

      Catch ex As Exception

        _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

      Finally

        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

      End Try

    End With
  End Sub

#End Region

#Region "Save"

  ''' <summary>
  ''' Returns Grid.IsSuccess. When nothing changed, no data layer call is made and the last result
  ''' is returned.
  ''' </summary>
  Public Function Grid_Save() As Boolean

    With _cfg.Fields

      ' Check if the GridView has Changed
      ' required otherwise do nothing and just return TRUE (saved)
      If Not .Grid.IsDirty Then
        Return .Grid.IsSuccess
      End If

      ' Counts are reset so IsSuccess reflects only this save. The grid has no delete button, so
      ' only changed rows are saved.
      .Grid.ResetCounts()

      ' Save Rows required to inserted / updated
      For Each changedRow As DataRow In From cr In .Grid.Data Where cr.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName) AndAlso cr.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName) = False

        ' Rows without a key pass a null id; Refresh_Grid treats such rows as new.
        Dim procResult As Common.DAL.Framework.ProcResult = RENNONOR.DataLayer.Country.Save(
                                  changedRow.Field(Of Integer?)(Silos.Country.Fields.COUNTRYID),
                                  changedRow.Field(Of String)(Silos.Country.Fields.COUNTRYNAME),
                                  changedRow.Field(Of String)(Silos.Country.Fields.CCHCLIENTCOUNTRYCODE),
                                  changedRow.Field(Of String)(Silos.Country.Fields.CCHTAXCOUNTRYCODE),
                                  changedRow.Field(Of Boolean?)(Silos.Country.Fields.ISBFRAPPROVED).GetValueOrDefault(),
                                  changedRow.Field(Of Boolean?)(Silos.Country.Fields.ISSELFEMPLOYMENTTAXEXEMPT).GetValueOrDefault(),
                                  changedRow.Field(Of Boolean?)(Silos.Country.Fields.HASTAXCOMPANYSOCIALSECURITYAGREEMENT).GetValueOrDefault(),
                                  changedRow.Field(Of Integer?)(Silos.Country.Fields.TAXRETURNTYPEID))

        If Not procResult.Success Then

          ' Log error to database
          If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)

          ' Set error text in grid
          changedRow.SetField(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, procResult.UserErrorMessage(Nothing, Nothing))
          changedRow.SetField(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)

          ' Lazy Load Error Data Table
          If .Grid.ErrorData Is Nothing Then .Grid.ErrorData = .Grid.Data.Clone

          ' Add the error row to the error DataTable (which is displayed in the error window)
          .Grid.ErrorData.ImportRow(changedRow)

          ' Error Count
          .Grid.ErrorCount += 1

        Else

          ' Changes Success Count
          .Grid.SuccessCount += 1

        End If

      Next

      Return .Grid.IsSuccess

    End With

  End Function

#End Region

#End Region

End Class
End Namespace
