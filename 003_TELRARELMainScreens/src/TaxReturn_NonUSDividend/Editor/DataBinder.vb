' Loads one tax return's non-US dividend record into the editor fields, fills the yes/no combo
' box, builds the dividend grid with error-tracking columns and saves the chosen answer back.
' RefreshControls resets the fields on first use, calls LoadScreenData to fill
' SCREENDATA.CacheItem, and then reads single values from that cache. Refresh_Grid relies on the
' TaxReturnID that RefreshControls or Main_Save has set. All methods share state through
' _cfg.Fields and the SCREENDATA and Grid_DATA caches. Control values are written while
' WFSV.IsSuppressEvents is true.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Structures
Imports TELRAREL.Common
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Collections
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Helpers

Namespace TaxReturn_NonUSDividend.Editor
Public Class DataBinder

   Private ReadOnly _cfg As Configuration

   ''' <summary>
   ''' Cleared after a completed refresh and after a successful save.
   ''' </summary>
   Public Property IsDirty As Boolean = False

   Public Sub New(configuration As Configuration)
      _cfg = configuration
      IsDirty = False
   End Sub

   ''' <summary>
   ''' Initialise the Screen Data cache.
   ''' </summary>
   Private Sub LoadScreenData()

      With _cfg.Fields
         'Main Form
         If .TaxReturnID IsNot Nothing Then
            ' A failed fetch throws, and a result that is not exactly one row also throws, so
            ' later single-value reads always have one row to read.
            Dim screenItem As CacheItem = RENNONOR.DataLayer.TaxReturn_NonUSDividend.Get(.TaxReturnID, Nothing)
            If Not screenItem.Success Then Throw New ScreenDataException(screenItem)
            If Not screenItem.IsSingleRow Then Throw New ScreenDataException(screenItem, True, False)
            SCREENDATA.CacheItem = screenItem
         Else
            ' With no tax return the cache is emptied, and every later read of it in
            ' RefreshControls is guarded by the same TaxReturnID check.
            SCREENDATA.CacheItem = Nothing
         End If
      End With
   End Sub

   Public Sub RefreshControls()

      With _cfg.Fields

         ' Suppresses change events while controls are filled, so programmatic assignments don't
         ' fire handlers; the Finally block turns them back on even when an exception escapes.
         RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
         Try

         ' This branch runs only before initialisation, so later refreshes keep the TaxReturnID
         ' that Main_Save assigned instead of going back to the spawn parameter.
         If Not _cfg.IsInitialised Then
            .ClientID = Nothing
            .HasTaxDividend_NonUS = False
            .IsNotValidNationality = False
            .TaxReturnID = Nothing
            .TaxReturnStatusID_IsFinal = False
            .NonUSDividendYNAnswerIDComboBox.SelectedValue = Nothing
            .TaxReturnID = _cfg.SpawnParameters.TaxReturnID
         End If

         ' Load Screen data
         LoadScreenData()

         ' Leaves before any cached value is read when the configuration is already marked to
         ' abort.
         If _cfg.IsAbortAndClose Then
            RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
            Exit Sub
         End If

         'Main Form
         If .TaxReturnID IsNot Nothing Then
            .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TaxReturn_NonUSDividend.Fields.CLIENTID, True)
         End If
         If .TaxReturnID IsNot Nothing Then
            .HasTaxDividend_NonUS = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.TaxReturn_NonUSDividend.Fields.HASTAXDIVIDEND_NONUS, True)
         End If
         If .TaxReturnID IsNot Nothing Then
            .IsNotValidNationality = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.TaxReturn_NonUSDividend.Fields.ISNOTVALIDNATIONALITY, True)
         End If
         If .TaxReturnID IsNot Nothing Then
            .TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.TaxReturn_NonUSDividend.Fields.TAXRETURNSTATUSID_ISFINAL, True)
         End If
         ' The answer list is fetched on every refresh, whether or not a tax return exists, and
         ' the combo is initialised before SelectedValue is set so the stored ID can match a list
         ' item.
         SCREENDATA.NonUSDividendYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
         If Not SCREENDATA.NonUSDividendYNAnswerIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.NonUSDividendYNAnswerIDComboBox_CACHEITEM)
         .NonUSDividendYNAnswerIDComboBox.Initialize(SCREENDATA.NonUSDividendYNAnswerIDComboBox_CACHEITEM.Data, DAL.Silos.YNAnswer.Fields.YNANSWERID, DAL.Silos.YNAnswer.Fields.YNANSWERNAME)
         If .TaxReturnID IsNot Nothing Then
            .NonUSDividendYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TaxReturn_NonUSDividend.Fields.NONUSDIVIDENDYNANSWERID, True)
         End If

         Finally
            RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
         End Try

         ' Reached only when nothing threw, because an exception from the data layer leaves the
         ' method before this line.
         IsDirty = False

      End With
   End Sub

   Public Sub SetControlInitialValues()
   End Sub

   Public Sub Refresh_Grid()
      Try
         With _cfg.Fields
            If .TaxReturnID IsNot Nothing Then

               ' The grid is filled only for an existing tax return; otherwise it is hidden below.
               Grid_DATA.CacheItem = RENNONOR.DataLayer.TaxDividend_NonUSList.Get(.TaxReturnID)
               If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem)
               .Grid.ControlPermissions.RuntimePermissionType = PermissionType.Enabled

               Dim GridTable As DataTable = Grid_DATA.CacheItem.Data
               ' Tracking columns get defaults, so every fetched row starts valid, not deleted,
               ' unchanged and without error text.
               GridTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {
                     .DefaultValue = True})
               GridTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {
                     .DefaultValue = False})
               GridTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {
                     .DefaultValue = False})
               GridTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {
                     .DefaultValue = False})
               GridTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {
                     .DefaultValue = ""})
               ' ErrorData holds rows from an earlier failed save, which are merged into the
               ' freshly fetched data.
               If .Grid.ErrorData IsNot Nothing Then
                  Dim missingRows As List(Of String) = New List(Of String)
                  For Each errorRow As DataRow In .Grid.ErrorData.Rows
                     Dim taxdividend_NonUSID As Integer? = errorRow.Field(Of Integer?)(Fields.Grid_Columns.TaxDividendID.ColumnName)
                     ' A row with an ID overwrites the whole matching fetched row via ItemArray,
                     ' which only works when both tables have the same column order.
                     If taxdividend_NonUSID IsNot Nothing Then
                        Dim gridRows = From row As DataRow In GridTable.Rows
                                       Select row
                                       Where row.Field(Of Integer?)(Fields.Grid_Columns.TaxDividendID.ColumnName) = taxdividend_NonUSID
                        If Not gridRows.Any Then
                           Dim errorText As String = errorRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                           ' For example, an error row for ID 42 with no fetched row 42 adds a
                           ' line made of the ID column name, 42, and the error text from its
                           ' first asterisk onward.
                           missingRows.Add($"{Fields.Grid_Columns.TaxDividendID.ColumnName}: {taxdividend_NonUSID}{vbCrLf}{errorText.Substring(errorText.IndexOf("*"c))}{vbCrLf}")
                        Else
                           GridTable.Rows(GridTable.Rows.IndexOf(gridRows(0))).ItemArray = errorRow.ItemArray
                        End If
                     Else
                        ' Error rows without an ID have no fetched counterpart, so they are
                        ' inserted at the top of the grid.
                        Dim newErrorRow As DataRow = GridTable.NewRow
                        newErrorRow.ItemArray = errorRow.ItemArray
                        GridTable.Rows.InsertAt(newErrorRow, 0)
                     End If
                  Next
                  If missingRows.Count > 0 Then
                     MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf}{vbCrLf}Rows affected:{vbCrLf}{vbCrLf}{String.Join(vbCrLf, missingRows.ToArray)}", False)
                  End If
                  ' For example, 3 error rows with 1 missing leave 2 on the grid, so the error
                  ' button is shown read-only; with all 3 missing it is hidden.
                  If .Grid.ErrorData.Rows.Count > missingRows.Count Then
                     Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
                  Else
                     Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Invisible
                  End If
                  ' The grid is marked dirty because the merged error rows hold changes that are
                  ' not yet saved.
                  .Grid.IsDirty = True
               Else
                  Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Invisible
                  .Grid.IsDirty = False
               End If
               ' Cleared so that the next refresh does not merge the same errors again.
               .Grid.ErrorData = Nothing
               .Grid.RefreshGrid(GridTable, Nothing)
               .Grid.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            Else
               .Grid.ControlPermissions.DesignPermissionType = PermissionType.Invisible
            End If

            ' Applies whichever permission was chosen in either branch.
            .Grid.ControlPermissions.ApplyPermissionType()
         End With
      Catch ex As ScreenDataException
         ' Data errors mark the screen to abort, and the Finally block then reports a critical
         ' error through MainForm.
         _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
         _cfg.SetAbortAndClose(ex)
      Finally
         If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
   End Sub

   Public Function Main_PreSave() As Boolean

      Dim errorList As New List(Of String)

      With _cfg.Fields
      End With

      If errorList.Count > 0 Then
         MessageBoxHelper.ShowOK(String.Join(vbCrLf, errorList), False)
      End If

      ' True only when no error was collected; any errors are shown together in a single message
      ' first.
      Return errorList.Count = 0
   End Function

   ''' <summary>
   ''' Saves the data when the user selects 'Save' from the Main form
   ''' </summary>
   Public Function Main_Save() As Boolean
      With _cfg.Fields
         ' Passes the current ID, which is Nothing for a new record, and on success the returned
         ' value becomes the TaxReturnID used by later refreshes.
         Dim result As ProcResult = RENNONOR.DataLayer.TaxReturn_NonUSDividend.Save(.TaxReturnID,
                        .NonUSDividendYNAnswerIDComboBox.SelectedValue,
                        Nothing, Nothing)
         If result.Success Then
            .TaxReturnID = result.ReturnValue
            IsDirty = False

         Else
            ' Only non-validation failures are logged, but the user sees the error message in
            ' either case.
            If result.IsNotValidation Then
               MainForm.LogScreenProcResultError(result)
            End If
            MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
         End If

         ' The row-version flag is recorded whether the save succeeded or failed.
         _cfg.HasRowVersionValidation = result.HasRowVersionValidation
         Return result.Success
      End With
   End Function

End Class
End Namespace
