' Binds the dependent-expense screen of a tax return to its data. It loads one record by
' TaxReturnID into shared screen data, copies its values and a yes/no lookup list into the form
' fields, and reloads two grids, merging in any rows the grid still holds in ErrorData.
' RefreshControls must run before the grid refreshes, because it sets TaxReturnID, which every
' later load depends on. Main_PreSave collects validation messages before Main_Save writes the
' yes/no answer back. Failures while loading become a ScreenDataException or an abort-and-close
' request on the shared configuration.
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common
Imports TELRAREL.Common.DAL.Silos


Namespace TaxReturn_DependentExpense.Editor
Public Class DataBinder
  ''' <summary>
  ''' Shared screen configuration: it holds the Fields being bound, the spawn parameters, the
  ''' initialised and abort flags, and the row-version flag that Main_Save sets.
  ''' </summary>
  Private ReadOnly _cfg As Configuration

#Region " Dirty Handling "

  ''' <summary>
  ''' Cleared by the constructor, at the end of a successful RefreshControls and after a successful
  ''' Main_Save.
  ''' </summary>
  Public Property IsDirty As Boolean = False

#End Region

#Region " Constructor "

  Public Sub New(configuration As Configuration)
    _cfg = configuration
    IsDirty = False
  End Sub

#End Region

#Region " Data Access "

  ''' <summary>
  ''' A failed fetch, or a result that is not exactly one row, throws ScreenDataException rather
  ''' than returning. With no TaxReturnID the cache item is set to Nothing, which is why every read
  ''' in RefreshControls is guarded by a TaxReturnID check.
  ''' </summary>
  Private Sub LoadScreenData()

    With _cfg.Fields

      If .TaxReturnID IsNot Nothing Then
        Dim item As CacheItem = RENNONOR.DataLayer.TaxReturn_DependentExpense.Get(.TaxReturnID)
        If Not item.Success Then Throw New ScreenDataException(item)
        ' Both zero rows and several rows fail here; the second argument marks this as the
        ' row-count case.
        If Not item.IsSingleRow Then Throw New ScreenDataException(item, True)
        ' SCREENDATA is shared state that RefreshControls reads right after this call.
        SCREENDATA.CACHEITEM = item
      Else
        SCREENDATA.CACHEITEM = Nothing
      End If

    End With

  End Sub

#End Region

#Region " Control Functionality "

#Region " Form Controls "


#End Region

#Region " Grid & Tree Controls "


#End Region

#End Region

#Region " Screen Data and Controls "

  ''' <summary> This redraws controls visible on screen. It copies data from screen data variables to their respective controls. </summary>
  Public Sub RefreshControls()

    With _cfg.Fields

      ' The flag stays raised while the fields are filled; the Finally below clears it even when
      ' loading throws.
      WFSV.IsSuppressEvents = True

      ' On first display every field is reset, and TaxReturnID is then taken from the spawn
      ' parameters. That makes it the only key used by the loads that follow.
      If Not _cfg.IsInitialised Then
        .ClientID = Nothing
        .HasTaxDependentExpense = False
        .IsNotValidNationality = False
        .TaxReturnID = Nothing
        .TaxReturnStatusID_IsFinal = False
        .DependentExpenseYNAnswerIDComboBox.SelectedValue = Nothing
        .TaxReturnID = _cfg.SpawnParameters.TaxReturnID
      End If

      Try
      ' This block has no Catch, so a ScreenDataException from here or from the lookup load goes
      ' to the caller once the Finally has reset the event flag.
      LoadScreenData()
      ' Stops before reading any values when the configuration already asks to abort.
      If _cfg.IsAbortAndClose Then WFSV.IsSuppressEvents = False : Return

      ' These reads need CACHEITEM to be set, which LoadScreenData does only when TaxReturnID is
      ' present.
      If .TaxReturnID IsNot Nothing Then .ClientID = SCREENDATA.CACHEITEM.GetSingleValue(Of Integer?)(Silos.TaxReturn_DependentExpense.FIELDS.ClientID)
      If .TaxReturnID IsNot Nothing Then .HasTaxDependentExpense = SCREENDATA.CACHEITEM.GetSingleValue(Of Boolean)(Silos.TaxReturn_DependentExpense.FIELDS.HasTaxDependentExpense)
      If .TaxReturnID IsNot Nothing Then .IsNotValidNationality = SCREENDATA.CACHEITEM.GetSingleValue(Of Boolean)(Silos.TaxReturn_DependentExpense.FIELDS.IsNotValidNationality)
      If .TaxReturnID IsNot Nothing Then .TaxReturnStatusID_IsFinal = SCREENDATA.CACHEITEM.GetSingleValue(Of Boolean)(Silos.TaxReturn_DependentExpense.FIELDS.TaxReturnStatusID_IsFinal)
      ' The lookup list is loaded even for a screen without a tax return, so the combo always has
      ' its items.
      SCREENDATA.DependentExpenseYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
      If Not SCREENDATA.DependentExpenseYNAnswerIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.DependentExpenseYNAnswerIDComboBox_CACHEITEM)
      .DependentExpenseYNAnswerIDComboBox.Initialize(SCREENDATA.DependentExpenseYNAnswerIDComboBox_CACHEITEM.Data, Silos.YNAnswer.FIELDS.YNAnswerID, Silos.YNAnswer.FIELDS.YNAnswerName)
      ' The selection is set after Initialize so that the stored ID can match an item already
      ' bound to the combo.
      If .TaxReturnID IsNot Nothing Then .DependentExpenseYNAnswerIDComboBox.SelectedValue = SCREENDATA.CACHEITEM.GetSingleValue(Of Integer?)(Silos.TaxReturn_DependentExpense.FIELDS.DependentExpenseYNAnswerID)

      WFSV.IsSuppressEvents = False
      IsDirty = False
      Finally
        WFSV.IsSuppressEvents = False
      End Try

    End With

  End Sub

  ''' <summary> This gets called when we first launch the screen. Use this to set initial values for Addable grid rows</summary>
  Public Sub SetControlInitialValues()

  End Sub

  ''' <summary> This refreshes the TaxDependentExpenseGrid </summary>
  Public Sub Refresh_TaxDependentExpenseGrid()

    ' The flow runs as follows: fetch the list, add five tracking columns, merge in the rows kept
    ' in ErrorData, clear ErrorData, bind, and set permissions. Without a TaxReturnID nothing is
    ' fetched and the grid's design permission is turned off.
    With _cfg.Fields
      Try
        If .TaxReturnID IsNot Nothing Then

          TaxDependentExpenseGrid_DATA.CACHEITEM = RENNONOR.DataLayer.TaxDependentExpense_List.Get(.TaxReturnID)
          If Not TaxDependentExpenseGrid_DATA.CACHEITEM.Success Then Throw New ScreenDataException(TaxDependentExpenseGrid_DATA.CACHEITEM)
          .TaxDependentExpenseGrid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.Boolean_True

          Dim dt = TaxDependentExpenseGrid_DATA.CACHEITEM.Data
          ' The added columns hold the same values for every loaded row: valid True, not deleted,
          ' unchanged, no error flag and empty error text.
          dt.Columns.Add(New DataColumn(Fields.TaxDependentExpenseGrid_Columns.Column_IsValid.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
          dt.Columns.Add(New DataColumn(Fields.TaxDependentExpenseGrid_Columns.Column_IsDeleted.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          dt.Columns.Add(New DataColumn(Fields.TaxDependentExpenseGrid_Columns.Column_HasChanged.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          dt.Columns.Add(New DataColumn(Fields.TaxDependentExpenseGrid_Columns.Column_ErrorFlag.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          dt.Columns.Add(New DataColumn(Fields.TaxDependentExpenseGrid_Columns.Column_ErrorText.ColumnName, GetType(String)) With {.DefaultValue = ""})

          'get data table, insert any new rows, add any error rows
          If .TaxDependentExpenseGrid.ErrorData IsNot Nothing Then
            Dim ProblemRowsCouldNotBeTransferred As New List(Of String)
            For Each DeletedRow As DataRow In .TaxDependentExpenseGrid.ErrorData.Rows
              ' A null ID marks a row that was never saved; any other ID must be found again in
              ' the freshly loaded table.
              Dim SearchForRowID As Integer? = DeletedRow.Field(Of Integer?)(Fields.TaxDependentExpenseGrid_Columns.TaxDependentExpenseID.ColumnName)
              If SearchForRowID IsNot Nothing Then
                Dim ExistingRow = From row As DataRow In dt.Rows Where row.Field(Of Integer?)(Fields.TaxDependentExpenseGrid_Columns.TaxDependentExpenseID.ColumnName) = SearchForRowID Select row Order By row("IsDeleted") Descending 'bring back deleted rows first, doesn't matter which one the error option was selected against
                If ExistingRow.Any = False Then
                  Dim ErrorMessage As String = DeletedRow.Field(Of String)(Fields.TaxDependentExpenseGrid_Columns.Column_ErrorText.ColumnName)
                  ' Each unmatched row is recorded as the ID column name and its value, followed
                  ' by the error text from the first asterisk onward.
                  ProblemRowsCouldNotBeTransferred.Add($"{Fields.TaxDependentExpenseGrid_Columns.TaxDependentExpenseID.ColumnName}: {SearchForRowID}{vbCrLf}{If(ErrorMessage.Substring(ErrorMessage.IndexOf("*"c)) & vbCrLf, "")}")
                Else
                    ' ItemArray is copied by position, so ErrorData must have the same column
                    ' order as dt, including the five columns added above. The matched row then
                    ' takes every value the error row held.
                    dt.Rows(dt.Rows.IndexOf(ExistingRow(0))).ItemArray = DeletedRow.ItemArray
                End If
              Else 'new row
                Dim newRow As DataRow = dt.NewRow()
                newRow.ItemArray = DeletedRow.ItemArray
                ' Unsaved rows go in at index 0, so they appear at the top of the grid.
                dt.Rows.InsertAt(newRow, 0)
              End If
            Next
            ' After the message, the error button column is shown only when more error rows exist
            ' than could not be placed. For example, 3 error rows with 1 unmatched shows it, while
            ' 2 rows with both unmatched hides it.
            If ProblemRowsCouldNotBeTransferred.Count > 0 Then
              MessageBoxHelper.ShowOK("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user." & vbCrLf & vbCrLf & "Rows affected:" & vbCrLf & vbCrLf & String.Join(vbCrLf, ProblemRowsCouldNotBeTransferred.ToArray))
            End If

            'Display Error Info button if < # of problem rows
            If .TaxDependentExpenseGrid.ErrorData.Rows.Count > ProblemRowsCouldNotBeTransferred.Count Then _
              Fields.TaxDependentExpenseGrid_Columns.Column_ErrorButton.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Boolean_True Else _
              Fields.TaxDependentExpenseGrid_Columns.Column_ErrorButton.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Boolean_False
            .TaxDependentExpenseGrid.IsDirty = True 'We have an error so we definitely have a dirty screen.
          Else
            Fields.TaxDependentExpenseGrid_Columns.Column_ErrorButton.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Boolean_False
            .TaxDependentExpenseGrid.IsDirty = False 'We have no errors here. The screen could still be dirty. Let whatever set this one decide.
          End If
          ' Cleared so that a later refresh does not merge the same error rows again.
          .TaxDependentExpenseGrid.ErrorData = Nothing

          ' The grid is bound to the merged table, and only then is its design permission enabled.
          .TaxDependentExpenseGrid.RefreshGrid(dt)
          .TaxDependentExpenseGrid.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Boolean_True
        Else
          .TaxDependentExpenseGrid.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Boolean_False
        End If
        .TaxDependentExpenseGrid.ControlPermissions.ApplyPermissionType()

      Catch ex As ScreenDataException
        ' Exceptions are not rethrown; they are turned into an abort request on the shared
        ' configuration.
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText,ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        ' This checks the configuration flag rather than the exception, so an abort requested
        ' earlier by another method also leads to the critical-error call here.
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try

    End With
  End Sub

  ''' <summary> This refreshes the TaxDependentProviderGrid </summary>
  Public Sub Refresh_TaxDependentProviderGrid()

    ' Works the same way as Refresh_TaxDependentExpenseGrid, but uses the provider list and
    ' TaxDependentProviderID as the match key.
    With _cfg.Fields
      Try
        If .TaxReturnID IsNot Nothing Then

          TaxDependentProviderGrid_DATA.CACHEITEM = RENNONOR.DataLayer.TaxDependentProvider_List.Get(.TaxReturnID)
          If Not TaxDependentProviderGrid_DATA.CACHEITEM.Success Then Throw New ScreenDataException(TaxDependentProviderGrid_DATA.CACHEITEM)
          .TaxDependentProviderGrid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.Boolean_True

          Dim dt = TaxDependentProviderGrid_DATA.CACHEITEM.Data
          dt.Columns.Add(New DataColumn(Fields.TaxDependentProviderGrid_Columns.Column_IsValid.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
          dt.Columns.Add(New DataColumn(Fields.TaxDependentProviderGrid_Columns.Column_IsDeleted.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          dt.Columns.Add(New DataColumn(Fields.TaxDependentProviderGrid_Columns.Column_HasChanged.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          dt.Columns.Add(New DataColumn(Fields.TaxDependentProviderGrid_Columns.Column_ErrorFlag.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          dt.Columns.Add(New DataColumn(Fields.TaxDependentProviderGrid_Columns.Column_ErrorText.ColumnName, GetType(String)) With {.DefaultValue = ""})

          'get data table, insert any new rows, add any error rows
          If .TaxDependentProviderGrid.ErrorData IsNot Nothing Then
            Dim ProblemRowsCouldNotBeTransferred As New List(Of String)
            ' ErrorData rows with an ID overwrite the matching loaded row by position, rows with
            ' no ID are inserted at the top, and IDs that are no longer found are listed for the
            ' message below.
            For Each DeletedRow As DataRow In .TaxDependentProviderGrid.ErrorData.Rows
              Dim SearchForRowID As Integer? = DeletedRow.Field(Of Integer?)(Fields.TaxDependentProviderGrid_Columns.TaxDependentProviderID.ColumnName)
              If SearchForRowID IsNot Nothing Then
                Dim ExistingRow = From row As DataRow In dt.Rows Where row.Field(Of Integer?)(Fields.TaxDependentProviderGrid_Columns.TaxDependentProviderID.ColumnName) = SearchForRowID Select row Order By row("IsDeleted") Descending 'bring back deleted rows first, doesn't matter which one the error option was selected against
                If ExistingRow.Any = False Then
                  Dim ErrorMessage As String = DeletedRow.Field(Of String)(Fields.TaxDependentProviderGrid_Columns.Column_ErrorText.ColumnName)
                  ProblemRowsCouldNotBeTransferred.Add($"{Fields.TaxDependentProviderGrid_Columns.TaxDependentProviderID.ColumnName}: {SearchForRowID}{vbCrLf}{If(ErrorMessage.Substring(ErrorMessage.IndexOf("*"c)) & vbCrLf, "")}")
                Else
                    dt.Rows(dt.Rows.IndexOf(ExistingRow(0))).ItemArray = DeletedRow.ItemArray
                End If
              Else 'new row
                Dim newRow As DataRow = dt.NewRow()
                newRow.ItemArray = DeletedRow.ItemArray
                dt.Rows.InsertAt(newRow, 0)
              End If
            Next
            If ProblemRowsCouldNotBeTransferred.Count > 0 Then
              MessageBoxHelper.ShowOK("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user." & vbCrLf & vbCrLf & "Rows affected:" & vbCrLf & vbCrLf & String.Join(vbCrLf, ProblemRowsCouldNotBeTransferred.ToArray))
            End If

            'Display Error Info button if < # of problem rows
            If .TaxDependentProviderGrid.ErrorData.Rows.Count > ProblemRowsCouldNotBeTransferred.Count Then _
              Fields.TaxDependentProviderGrid_Columns.Column_ErrorButton.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Boolean_True Else _
              Fields.TaxDependentProviderGrid_Columns.Column_ErrorButton.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Boolean_False
            ' With errors present, the grid is forced dirty so that its error rows are not treated
            ' as saved.
            .TaxDependentProviderGrid.IsDirty = True 'We have an error so we definitely have a dirty screen.
          Else
            Fields.TaxDependentProviderGrid_Columns.Column_ErrorButton.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Boolean_False
            .TaxDependentProviderGrid.IsDirty = False 'We have no errors here. The screen could still be dirty. Let whatever set this one decide.
          End If
          .TaxDependentProviderGrid.ErrorData = Nothing

          .TaxDependentProviderGrid.RefreshGrid(dt)
          .TaxDependentProviderGrid.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Boolean_True
        Else
          .TaxDependentProviderGrid.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Boolean_False
        End If
        .TaxDependentProviderGrid.ControlPermissions.ApplyPermissionType()

      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText,ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        ' The same flag check as the expense grid, so an abort set anywhere in the configuration
        ' reports a critical error here too.
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try

    End With
  End Sub

#End Region

#Region " Data Validation "

  ''' <summary>
  ''' Returns True only when AllErrors is empty; otherwise it shows all the messages joined by line
  ''' breaks and returns False. No checks add to the list, so it returns True.
  ''' </summary>
  Public Function Main_PreSave() As Boolean
    With _cfg.Fields

      Dim AllErrors As New List(Of String)


      If AllErrors.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbCrLf, AllErrors))
      Return AllErrors.Count = 0
    End With
  End Function

  Public Function Main_Save() As Boolean
    With _cfg.Fields


      ' Saves the current TaxReturnID together with the combo's selected answer; the two remaining
      ' arguments are passed as Nothing.
      Dim result As ProcResult = RENNONOR.DataLayer.TaxReturn_DependentExpense.Save(
        .TaxReturnID, _
        .DependentExpenseYNAnswerIDComboBox.SelectedValue, _
        Nothing,
        Nothing
      )

      If result.Success Then
        ' ReturnValue becomes the key for later loads and saves on this screen.
        .TaxReturnID = result.ReturnValue
        Me.IsDirty = False
      Else

        ' Only failures that are not validation failures are logged, but the user message is shown
        ' in both cases.
        If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
        MessageBoxHelper.ShowOK(result.UserErrorMessage())

      End If

      ' Copied whether the save succeeded or failed, so the configuration always reflects the
      ' latest save.
      _cfg.HasRowVersionValidation = result.HasRowVersionValidation

      Return result.Success
    End With
  End Function

#End Region

End Class
End Namespace
