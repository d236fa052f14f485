Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Structures
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.ComboBoxes

Imports RalnoRo.Reporting
Imports TELRAREL.Common.Structures

Namespace TaxReturn_USSelfEmploymentExpense.Editor

  ''' <summary>
  ''' Loads one tax return's self-employment expense data and status flags into the configuration
  ''' fields, fills the business filter and binds the expense grid; load failures are turned into an
  ''' abort-and-close of the screen.
  ''' </summary>
  Public Class DataBinder
    '
    Private ReadOnly _cfg As Configuration
    '
    ' Properties
    ' 
    Public Property IsDirty As Boolean = False
    '
    ' Constructors
    ' 
    Sub New(configuration As Configuration)
      _cfg = configuration
      '
      ' Mark screen as not modified
      ' 
      Me.IsDirty = False
    End Sub

    ''' <summary>
    ''' Loads the screen data objects
    ''' </summary>
    Private Sub LoadScreenData()
      '
      ' Load data specific for the screen
      ' 
      With _cfg.Fields

        '
        ' SCREEN DATA
        '
        If .TaxReturnID IsNot Nothing Then
          Dim cacheItem = TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USSelfEmploymentExpense.Get(.TaxReturnID)
          '
          ' Cache Loaded Successfully
          ' 
          If Not cacheItem.Success Then
            Throw New ScreenDataException(cacheItem)
          ElseIf Not cacheItem.IsSingleRow Then
            ' Exactly one row is expected per tax return; none or several aborts the screen.
            Throw New ScreenDataException(cacheItem, True)
          ElseIf cacheItem.Data.Rows(0).Field(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxReturn_USSelfEmploymentExpense.Fields.TAXRETURNID) Is Nothing Then
            Throw New ScreenDataException("An error occurred while filtering results for 'Main_TaxSelfEmploymentIDFilterComboBox': 'TaxReturnID' is NULL", False, True, , cacheItem.ParameterText)
          End If
          SCREENDATA.CacheItem = cacheItem

        Else
          SCREENDATA.CacheItem = Nothing
        End If

      End With
    End Sub

    ''' <summary>
    ''' Bind controls on the screen with the values that are stored in the database.
    ''' </summary>
    Public Sub RefreshControls()

      With _cfg.Fields

        ' Events stay off while fields are set, so the assignments below trigger no screen
        ' handlers.
        WFSV.IsSuppressEvents = True
        '
        ' Spawn Initialisation
        ' 
        If Not _cfg.IsInitialised Then

          '
          ' Initialise
          ' 
          .HasProformaData = False
          ' Reset only on the first load; later refreshes keep the current TaxReturnID and flags
          ' until the cache values are read again.
          .HasTaxSelfEmploymentExpense_US = False
          .IsNotValidNationality = False
          .TaxReturnID = Nothing
          .TaxReturnStatusID_IsFinal = False

          '
          ' Apply Spawn Parameters
          ' 
          .TaxReturnID = _cfg.SpawnParameters.TaxReturnID

        End If
        '
        ' LOAD THE SCREEN
        ' 
        Try
          LoadScreenData()
        Catch
          WFSV.IsSuppressEvents = False
          Throw
        End Try
        '
        ' LOAD SCREEN DATA
        ' 
        If _cfg.IsAbortAndClose Then
          ' Events must be switched back on before leaving early, or the screen stays silent.
          WFSV.IsSuppressEvents = False
          Exit Sub
        End If
        '
        ' Cache 'TaxReturn_USSelfEmploymentExpense'
        ' 
        If .TaxReturnID IsNot Nothing Then .HasProformaData = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.TaxReturn_USSelfEmploymentExpense.Fields.HASPROFORMADATA, True)
        ' Read only when a return is set, because the cache item is Nothing otherwise.
        If .TaxReturnID IsNot Nothing Then .HasTaxSelfEmploymentExpense_US = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.TaxReturn_USSelfEmploymentExpense.Fields.HASTAXSELFEMPLOYMENTEXPENSE_US, True)
        If .TaxReturnID IsNot Nothing Then .IsNotValidNationality = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.TaxReturn_USSelfEmploymentExpense.Fields.ISNOTVALIDNATIONALITY, True)
        If .TaxReturnID IsNot Nothing Then .TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.TaxReturn_USSelfEmploymentExpense.Fields.TAXRETURNSTATUSID_ISFINAL, True)

        WFSV.IsSuppressEvents = False
        '
        ' Mark screen as not modified
        ' 
        IsDirty = False
      End With
    End Sub

    ''' <summary>
    ''' Set the initial values for empty controls on the screen (controls that get their values programatically).
    ''' </summary>
    Public Sub SetControlInitialValues()
    End Sub

    ''' <summary>
    ''' Gets the grid records and bind them to the grid
    ''' </summary>
    Public Sub Refresh_Grid()

      ' The list is filtered by the business combo's selected value, so the tab filters must be
      ' refreshed before this runs.
      With _cfg.Fields

        Try

          '
          ' Re-load the list if a Tax Return is specified
          ' 
          If .TaxReturnID IsNot Nothing Then
            '
            ' READ LIST - Get All
            ' 
            Grid_DATA.CacheItem = TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentExpense_USList.Get(.TaxReturnID, .Main_TaxSelfEmploymentIDFilterComboBox.SelectedValue)
            '
            ' Update Grid
            ' 
            If Not Grid_DATA.CacheItem.Success Then
              Throw New ScreenDataException(Grid_DATA.CacheItem)
            Else
              ' Runtime write permission is granted only after a successful load.
              CType(.Grid, BaseControl).ControlPermissions.RuntimePermissionType = PermissionType.WRITE
            End If
            ' 
            ' Refresh the Grid and Fill the Errors Column
            ' 
            Dim data = Grid_DATA.CacheItem.Data
            '
            ' IsValid Column
            ' 
            data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
            '
            ' IsDeleted Column
            ' 
            data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            '
            ' HasChanged Column
            ' 
            data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            '
            ' ErrorFlag Column
            ' 
            data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            '
            ' ErrorText Column
            ' 
            data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})
            '
            ' Implement Grid Errors 
            ' 
            If .Grid.ErrorData IsNot Nothing Then
              Dim invalidRowsList As New List(Of String)
              For Each row As DataRow In .Grid.ErrorData.Rows
                Dim pKey_grid As Integer? = row.Field(Of Integer?)(Fields.Grid_Columns.TaxSelfEmploymentExpenseID.ColumnName)
                If pKey_grid IsNot Nothing Then
                  ' Error rows are matched to fetched rows by TaxSelfEmploymentExpenseID; a row
                  ' with a null ID never matches.
                  Dim matchingRow = From row_data As DataRow In data.Rows Where row_data.Field(Of Integer?)(Fields.Grid_Columns.TaxSelfEmploymentExpenseID.ColumnName) = pKey_grid Select row_data
                  If Not matchingRow.Any Then
                    ' Keeps the error text from the first '*' onward.
                    Dim errorData As String = row.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                    invalidRowsList.Add($"{Fields.Grid_Columns.TaxSelfEmploymentExpenseID.ColumnName}: {pKey_grid}{vbNewLine}{errorData.Substring(errorData.IndexOf("*"c))}{vbNewLine}" & "")
                  Else
                    ' Replaces the whole fetched row with the saved-with-errors values, which
                    ' relies on ErrorData having the same column layout as data, including the
                    ' five columns added above.
                    data.Rows(data.Rows.IndexOf(matchingRow(0))).ItemArray = row.ItemArray
                  End If
                Else
                  ' A row without an ID has not been saved yet, so it is added as a new row at the
                  ' top of the grid.
                  Dim newRowData As DataRow = data.NewRow
                  newRowData.ItemArray = row.ItemArray
                  data.Rows.InsertAt(newRowData, 0)
                End If
              Next
              ' Lists the error rows whose ID no longer appears in the reloaded data.
              If invalidRowsList.Count > 0 Then
                MessageBoxHelper.ShowOK("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user." & vbNewLine & vbNewLine & "Rows affected:" & vbNewLine & vbNewLine & String.Join(vbNewLine, invalidRowsList.ToArray))
              End If
              ' If at least one error row was placed in the grid, the error button column is set
              ' to WRITE; if every error row was dropped, it is hidden.
              If .Grid.ErrorData.Rows.Count > invalidRowsList.Count Then
                Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.WRITE
              Else
                Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.HIDDEN
              End If
              ' Restored error rows are unsaved edits, so the grid is marked dirty.
              .Grid.IsDirty = True
            Else
              Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.HIDDEN
              .Grid.IsDirty = False
            End If
            ' Cleared so the same errors are not merged again on the next refresh.
            .Grid.ErrorData = Nothing
            .Grid.RefreshGrid(data)
            ' 
            ' Update the Permission for Grid
            ' 
            CType(.Grid, BaseControl).ControlPermissions.DesignPermissionType = PermissionType.WRITE

          Else
            CType(.Grid, BaseControl).ControlPermissions.DesignPermissionType = PermissionType.HIDDEN
          End If
          CType(.Grid, BaseControl).ControlPermissions.ApplyPermissionType()

        Catch ex As ScreenDataException
          _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
          _cfg.SetAbortAndClose(ex)
        Finally
          ' Runs after either catch and also reports an abort flag that was already set before
          ' this method ran.
          If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try

      End With
    End Sub

    ''' <summary>
    ''' Refreshes the 'Main' tab filters
    ''' </summary>
    Public Sub RefreshTabFilters_MainTab()
      Try

        With _cfg.Fields

          '
          ' Spawn Initialisation
          ' 
          If Not _cfg.IsInitialised Then
            '
            ' Initialise Controls (no Cue required)
            ' 
            .Main_TaxSelfEmploymentIDFilterComboBox.SelectedValue = Nothing
          End If

          ' The filter list is loaded even when TaxReturnID is Nothing.
          TAB_MAIN_FILTER_DATA.TaxSelfEmploymentID_CACHEITEM = TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment_USSimpleList.Get(.TaxReturnID, , True)
          If Not TAB_MAIN_FILTER_DATA.TaxSelfEmploymentID_CACHEITEM.Success Then Throw New ScreenDataException(TAB_MAIN_FILTER_DATA.TaxSelfEmploymentID_CACHEITEM)
          ' Filling the combo with events off raises no screen events.
          WFSV.IsSuppressEvents = True
          .Main_TaxSelfEmploymentIDFilterComboBox.Initialize(TAB_MAIN_FILTER_DATA.TaxSelfEmploymentID_CACHEITEM.Data, TELRAREL.Common.DAL.Silos.TaxSelfEmployment_USSimpleList.Fields.TAXSELFEMPLOYMENTID, TELRAREL.Common.DAL.Silos.TaxSelfEmployment_USSimpleList.Fields.BUSINESSFULLNAME)
          WFSV.IsSuppressEvents = False
          ' Runs with events back on, so picking the first business reaches the screen's handlers;
          ' an empty list leaves nothing selected.
          If .Main_TaxSelfEmploymentIDFilterComboBox.SelectedValue Is Nothing Then .Main_TaxSelfEmploymentIDFilterComboBox.SelectFirstItem()

        End With

      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try

    End Sub

    ''' <summary>
    ''' Validates the MainTab Filter(s) criteria by checking that it hasn't been
    ''' reset to an invalid value or had an invalid value entered.  This will be 
    ''' immediately after going onto the screen or after clicking the Reset Filters 
    ''' button (CUE) and passing other criteria before being provided with the grid
    ''' refresh logic. 
    ''' If the Filter is Invalid then the grid can't be refreshed and will show as 
    ''' error(s)
    ''' </summary>
    Public Function MainTabFilters_IsValid() As Boolean

      ' No filter rule is checked, so this always returns True.
      With _cfg.Fields

      End With

      ' 
      ' Finally Return whether a Filter is Valid or not
      ' 
      Return True
    End Function

  End Class

End Namespace
