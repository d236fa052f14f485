' Moves data between the US interest editor's fields and the data layer. RefreshControls resets
' the fields on first use and loads the single tax return row into SCREENDATA through
' LoadScreenData. It then copies that row's values into the fields and fills both combo boxes from
' their lookup lists, with events suppressed throughout. Refresh_Grid loads the interest list,
' adds bookkeeping columns and merges in any pending error rows. Its failures set the
' configuration's abort state. Main_Save writes the two combo selections and keeps the returned
' ID, and IsDirty is cleared after a refresh or a successful save.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Helpers
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures

Namespace TaxReturn_USInterest.Editor
Public Class DataBinder

  ''' <summary>
  ''' Shared by every method: supplies the field bindings, the spawn parameters and the
  ''' abort-and-close state.
  ''' </summary>
  Private ReadOnly _cfg As TELRAREL.Main.Screens.TaxReturn_USInterest.Editor.Configuration

  Public Property IsDirty As Boolean = False

  Public Sub New(configuration As TELRAREL.Main.Screens.TaxReturn_USInterest.Editor.Configuration)
    Me._cfg = configuration
    Me.IsDirty = False
  End Sub


  ''' <summary>
  ''' With a TaxReturnID, fetches the row and throws ScreenDataException if the fetch fails or does
  ''' not return a single row. Without one, it clears SCREENDATA.CacheItem, which is why every later
  ''' read of the cache is guarded by TaxReturnID.HasValue.
  ''' </summary>
  Private Sub LoadScreenData()

    With Me._cfg.Fields

      If .TaxReturnID.HasValue Then
        Dim cacheItem As CacheItem = RENNONOR.DataLayer.TaxReturn_USInterest.Get(TaxReturnID:=.TaxReturnID)

        If cacheItem.Success = False Then
          Throw New ScreenDataException(cacheItem)
        ElseIf cacheItem.IsSingleRow = False Then
          Throw New ScreenDataException(cacheItem, isSingleRowFail:=True)
        End If

        SCREENDATA.CacheItem = cacheItem
      Else
        SCREENDATA.CacheItem = Nothing
      End If

    End With

  End Sub

  Public Sub RefreshControls()

    With Me._cfg.Fields

      ' Suppressing events stops the field and SelectedValue assignments below from firing change
      ' handlers partway through loading.
      Settings.WFSV.IsSuppressEvents = True

      ' On the first run every field is blanked before TaxReturnID is taken from the spawn
      ' parameters, so the assignment at the end of this block must stay last.
      If Me._cfg.IsInitialised = False Then
        .ClientID = Nothing
        .HasTaxInterest_US = False
        .IsNotValidNationality = False
        .TaxReturnID = Nothing
        .TaxReturnStatusID_IsFinal = False
        .VersionNo = Nothing
        .USInterestForm1099AnswerTypeIDComboBox.SelectedValue = Nothing
        .USInterestYNAnswerIDComboBox.SelectedValue = Nothing
        .TaxReturnID = Me._cfg.SpawnParameters.TaxReturnID
      End If

      Me.LoadScreenData()

      ' Events are switched back on before the early exit so the screen is not left suppressed.
      If Me._cfg.IsAbortAndClose Then 'exit early
        Settings.WFSV.IsSuppressEvents = False
        Exit Sub
      End If

      ' allowNulls lets a database null come through, so a null CLIENTID leaves ClientID as
      ' Nothing.
      If .TaxReturnID.HasValue Then .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of System.Nullable(Of Integer))(TELRAREL.Common.DAL.Silos.TaxReturn_USInterest.Fields.CLIENTID, allowNulls:=True)

      If .TaxReturnID.HasValue Then .HasTaxInterest_US = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.TaxReturn_USInterest.Fields.HASTAXINTEREST_US, allowNulls:=True)

      If .TaxReturnID.HasValue Then .IsNotValidNationality = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.TaxReturn_USInterest.Fields.ISNOTVALIDNATIONALITY, allowNulls:=True)

      If .TaxReturnID.HasValue Then .TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.TaxReturn_USInterest.Fields.TAXRETURNSTATUSID_ISFINAL, allowNulls:=True)

      If .TaxReturnID.HasValue Then .VersionNo = SCREENDATA.CacheItem.GetSingleValue(Of System.Nullable(Of Integer))(TELRAREL.Common.DAL.Silos.TaxReturn_USInterest.Fields.VERSIONNO, allowNulls:=True)

      SCREENDATA.USInterestForm1099AnswerTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.Form1099AnswerType.Get(Form1099AnswerTypeID:=Nothing)

      If SCREENDATA.USInterestForm1099AnswerTypeIDComboBox_CACHEITEM.Success = False Then
        Throw New ScreenDataException(SCREENDATA.USInterestForm1099AnswerTypeIDComboBox_CACHEITEM)
      End If

      ' The combo must be initialised with its lookup rows before SelectedValue is assigned below,
      ' or there would be no item to select.
      .USInterestForm1099AnswerTypeIDComboBox.Initialize(SCREENDATA.USInterestForm1099AnswerTypeIDComboBox_CACHEITEM.Data, TELRAREL.Common.DAL.Silos.Form1099AnswerType.Fields.FORM1099ANSWERTYPEID, TELRAREL.Common.DAL.Silos.Form1099AnswerType.Fields.FORM1099ANSWERNAME)

      If .TaxReturnID.HasValue Then .USInterestForm1099AnswerTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of System.Nullable(Of Integer))(TELRAREL.Common.DAL.Silos.TaxReturn_USInterest.Fields.USINTERESTFORM1099ANSWERTYPEID, allowNulls:=True)

      SCREENDATA.USInterestYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(YNANSWERID:=Nothing)

      If SCREENDATA.USInterestYNAnswerIDComboBox_CACHEITEM.Success = False Then
        Throw New ScreenDataException(SCREENDATA.USInterestYNAnswerIDComboBox_CACHEITEM)
      End If

      .USInterestYNAnswerIDComboBox.Initialize(SCREENDATA.USInterestYNAnswerIDComboBox_CACHEITEM.Data, TELRAREL.Common.DAL.Silos.YNAnswer.Fields.YNANSWERID, TELRAREL.Common.DAL.Silos.YNAnswer.Fields.YNANSWERNAME)

      If .TaxReturnID.HasValue Then .USInterestYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of System.Nullable(Of Integer))(TELRAREL.Common.DAL.Silos.TaxReturn_USInterest.Fields.USINTERESTYNANSWERID, allowNulls:=True)

      Settings.WFSV.IsSuppressEvents = False

      ' Loading the controls is not a user edit, so the dirty flag is reset last.
      Me.IsDirty = False

    End With

  End Sub

  Public Sub SetControlInitialValues()

  End Sub

  Public Sub Refresh_Grid()

    With Me._cfg.Fields

      Try

        If .TaxReturnID.HasValue Then

          ' The list is fetched only for a known tax return. Without an ID the grid is given no
          ' access further down.
          Grid_DATA.CacheItem = RENNONOR.DataLayer.TaxInterest_USList.Get(.TaxReturnID)

          If Grid_DATA.CacheItem.Success = False Then
            Throw New ScreenDataException(Grid_DATA.CacheItem)
          End If

          .Grid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.FullAccess

          Dim dt As System.Data.DataTable = Grid_DATA.CacheItem.Data

          ' The five bookkeeping columns get defaults, so each fetched row starts valid, not
          ' deleted, unchanged and without error text.
          dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
          dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

          ' ErrorData holds rows that failed an earlier save. Merging them back keeps the user's
          ' edits and their error messages visible.
          If .Grid.ErrorData Is Nothing = False Then
            Dim rowErrorOutput As New List(Of String) 'Declare list of text which will try and hold the error text related to a grid row which can no longer be found within the target grid DataTable dt

            For Each dr As DataRow In .Grid.ErrorData.Rows
              Dim TaxInterestID As Integer? = dr.Field(Of System.Nullable(Of Integer))(Fields.Grid_Columns.TaxInterestID.ColumnName)

              ' A row with a TaxInterestID already existed in the database. A row without one is
              ' new and unsaved, so it is inserted rather than matched.
              If TaxInterestID.HasValue Then
                Dim foundRow = From row As DataRow In dt.Rows
                               Where row.Field(Of System.Nullable(Of Integer))(Fields.Grid_Columns.TaxInterestID.ColumnName) = TaxInterestID
                               Select row

                ' No match means the row has gone from the fresh list. Its error text, from the
                ' first '*' onward, is collected for a message box instead.
                If foundRow.Any = False Then
                  Dim errorText As String = dr.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                  rowErrorOutput.Add($"{Fields.Grid_Columns.TaxInterestID.ColumnName}: {TaxInterestID}{vbNewLine}{String.Concat(errorText.Substring(errorText.IndexOf("*"c)), vbNewLine)}")
                Else
                  Dim existingGridRow As DataRow = foundRow(0)
                  Dim existingGridRowIDCode As Integer = dt.Rows.IndexOf(existingGridRow)
                  ' Replacing the whole ItemArray overwrites the fetched values with the error
                  ' row's values and flags, relying on both tables sharing the same column order.
                  dt.Rows(existingGridRowIDCode).ItemArray = dr.ItemArray
                End If
              Else
                Dim errorRow As DataRow = dt.NewRow
                errorRow.ItemArray = dr.ItemArray
                ' Unsaved error rows are inserted at index 0, so they appear at the top of the
                ' grid.
                dt.Rows.InsertAt(errorRow, 0)
              End If
            Next

            If rowErrorOutput.Count > 0 Then
              MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine}{vbNewLine}Rows affected:{vbNewLine}{vbNewLine}{String.Join(vbNewLine, rowErrorOutput.ToArray)}", False)
            End If

            ' The error button column is shown only if at least one error row reached the grid.
            ' For example, 3 error rows with 1 unmatched gives 3 > 1, so ViewOnly. 2 error rows
            ' with both unmatched gives NoAccess.
            If .Grid.ErrorData.Rows.Count > rowErrorOutput.Count Then
              Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ViewOnly
            Else
              Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.NoAccess
            End If

            ' The merged error rows carry unsaved edits, so the grid is marked dirty.
            .Grid.IsDirty = True
          Else
            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.NoAccess
            .Grid.IsDirty = False
          End If

          ' ErrorData is cleared so the next refresh does not merge the same rows again.
          .Grid.ErrorData = Nothing
          .Grid.RefreshGrid(dt, Nothing)

          .Grid.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.FullAccess
        Else
          .Grid.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.NoAccess
        End If

        .Grid.ControlPermissions.ApplyPermissionType()
      Catch ae As ScreenDataException
        Me._cfg.SetAbortAndClose(ae, ae.Message, ae.ParameterText, ae.UserErrorMessage, Nothing)
      Catch ex As Exception
        Me._cfg.SetAbortAndClose(ex)
      Finally
        If Me._cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(DirectCast(Me._cfg, RalnoRo.WinForms.Base.Configuration))
      End Try

    End With

  End Sub

  ''' <summary>
  ''' Shows any collected error messages in one box and returns True only when the list is empty.
  ''' </summary>
  Public Function Main_PreSave() As Boolean

    With Me._cfg.Fields

      Dim errors As New List(Of String)

      If errors.Count > 0 Then
        MessageBoxHelper.ShowOK(String.Join(vbNewLine, errors), False)
      End If

      Return errors.Count = 0

    End With

  End Function

  Public Function Main_Save() As Boolean

    With Me._cfg.Fields

      ' Only the tax return ID and the two combo selections are sent. The other fields loaded by
      ' RefreshControls are not written back.
      Dim result As ProcResult = RENNONOR.DataLayer.TaxReturn_USInterest.Save(TaxReturnID:=.TaxReturnID, USInterestYNAnswerID:=.USInterestYNAnswerIDComboBox.SelectedValue, USInterestForm1099AnswerTypeID:=.USInterestForm1099AnswerTypeIDComboBox.SelectedValue)

      If result.Success Then
        ' The returned value becomes the current TaxReturnID, so later loads and saves use the ID
        ' the database reports.
        .TaxReturnID = result.ReturnValue
        Me.IsDirty = False
      Else
        ' Only failures flagged as not being validation failures are logged. Every failure's user
        ' message is shown.
        If result.IsNotValidation Then
          MainForm.LogScreenProcResultError(result)
        End If
        MessageBoxHelper.ShowOK(result.UserErrorMessage(), False)
      End If

      ' The row version flag is copied from the result whether or not the save succeeded.
      Me._cfg.HasRowVersionValidation = result.HasRowVersionValidation

      Return result.Success

    End With

  End Function

End Class
End Namespace
