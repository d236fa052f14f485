' Loads, shows and saves a tax return's non-US employment answers on an editor screen, and fills
' its tax employer grid. RefreshControls resets the fields on first use, calls LoadScreenData to
' fetch the return's single row into SCREENDATA.CacheItem, then copies three flags and three
' yes/no combo selections from that row. Refresh_Grid fetches the employer rows, adds status
' columns and merges back any error rows kept on the grid before rebinding it. Main_PreSave and
' then Main_Save write the combo answers back and keep the returned ID. All of these methods share
' state through _cfg.Fields, SCREENDATA and Grid_DATA.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Extensions
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures

Namespace TaxReturn_NonUSEmployment.Editor

Public Class DataBinder

  ''' <summary>
  ''' Holds the screen's fields, spawn parameters and abort state; every method reads and writes
  ''' through it.
  ''' </summary>
  Private ReadOnly _cfg As Configuration

#Region " Public Properties "

  ''' <summary>
  ''' Cleared after a load and after a successful save, so it only turns True through changes made
  ''' elsewhere.
  ''' </summary>
  Public Property IsDirty As Boolean = False


#End Region

#Region " Constructor "

  Sub New(configuration As Configuration)

    _cfg = configuration

    IsDirty = False

  End Sub


#End Region

#Region " Screen Data Load Routine "

  ''' <summary>
  ''' Throws ScreenDataException when the fetch fails or does not return exactly one row. With no
  ''' TaxReturnID the cache is set to Nothing, so callers must check the ID before reading
  ''' CacheItem.
  ''' </summary>
  Private Sub LoadScreenData()

    With _cfg.Fields

      'Load item for Editor (if applicable)
      If .TaxReturnID IsNot Nothing Then
        Dim item As CacheItem = RENNONOR.DataLayer.TaxReturn_NonUSEmployment.Get(.TaxReturnID, Nothing)
        If item.Success = False Then
          Throw New ScreenDataException(item, False, False)
        End If
        ' The second argument is True only here, which separates a wrong row count from a failed
        ' fetch.
        If item.IsSingleRow = False Then Throw New ScreenDataException(item, True, False)
        SCREENDATA.CacheItem = item
      Else
        SCREENDATA.CacheItem = Nothing
      End If


    End With

  End Sub


#End Region

#region " Controls "

  Public Sub RefreshControls()

    With _cfg.Fields

      ' Events stay suppressed while values are assigned, so setting flags and SelectedValue does
      ' not fire change handlers. Both the abort exit and the normal end turn suppression off
      ' again.
      WFSV.IsSuppressEvents = True

      ' Reset happens only before the configuration is initialised. Later refreshes keep the
      ' current TaxReturnID, including one assigned by Main_Save.
      If _cfg.IsInitialised = False Then
        .HasTaxEmployer = False
        .IsNotValidNationality = False
        .TaxReturnID = Nothing
        .TaxReturnStatusID_IsFinal = False
        .NonUSEmploymentStockOptionFileYNAnswerIDComboBox.SelectedValue = Nothing
        .NonUSEmploymentStockOptionYNAnswerIDComboBox.SelectedValue = Nothing
        .NonUSEmploymentYNAnswerIDComboBox.SelectedValue = Nothing
        ' The ID comes from the spawn parameters. A Nothing value here means a new record: no row
        ' is loaded and no stored values are copied.
        .TaxReturnID = _cfg.SpawnParameters.TaxReturnID
      End If

      '----------------------------------------------------------------------------------------
      'Assign Screen Dropdowns
      '----------------------------------------------------------------------------------------

      'Load screen data
      LoadScreenData()

      'Cancel load if abort and close
      If _cfg.IsAbortAndClose Then
        WFSV.IsSuppressEvents = False
        Return
      End If

      'Initialise fields
      If .TaxReturnID IsNot Nothing Then
        ' Each stored value is read only when an ID exists, because CacheItem is Nothing
        ' otherwise.
        .HasTaxEmployer = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.TaxReturn_NonUSEmployment.Fields.HASTAXEMPLOYER, True)
      End If
      If .TaxReturnID IsNot Nothing Then
        .IsNotValidNationality = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.TaxReturn_NonUSEmployment.Fields.ISNOTVALIDNATIONALITY, True)
      End If
      If .TaxReturnID IsNot Nothing Then
        .TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.TaxReturn_NonUSEmployment.Fields.TAXRETURNSTATUSID_ISFINAL, True)
      End If

      'Load master data lookups for YN Answer
      SCREENDATA.NonUSEmploymentStockOptionFileYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
      ' Each combo gets its own YNAnswer lookup fetch. A failed fetch throws and stops the refresh
      ' before the remaining combos are bound.
      If SCREENDATA.NonUSEmploymentStockOptionFileYNAnswerIDComboBox_CACHEITEM.Success = False Then Throw New ScreenDataException(SCREENDATA.NonUSEmploymentStockOptionFileYNAnswerIDComboBox_CACHEITEM, False, False)
      .NonUSEmploymentStockOptionFileYNAnswerIDComboBox.Initialize(SCREENDATA.NonUSEmploymentStockOptionFileYNAnswerIDComboBox_CACHEITEM.Data, YNAnswer.Fields.YNANSWERID, YNAnswer.Fields.YNANSWERNAME)
      If .TaxReturnID IsNot Nothing Then
        ' Read as Integer?, so a null stored answer sets SelectedValue to Nothing and leaves the
        ' combo empty.
        .NonUSEmploymentStockOptionFileYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxReturn_NonUSEmployment.Fields.NONUSEMPLOYMENTSTOCKOPTIONFILEYNANSWERID, True)
      End If

      'Load master data lookups for YN Answer
      SCREENDATA.NonUSEmploymentStockOptionYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
      If SCREENDATA.NonUSEmploymentStockOptionYNAnswerIDComboBox_CACHEITEM.Success = False Then Throw New ScreenDataException(SCREENDATA.NonUSEmploymentStockOptionYNAnswerIDComboBox_CACHEITEM, False, False)
      .NonUSEmploymentStockOptionYNAnswerIDComboBox.Initialize(SCREENDATA.NonUSEmploymentStockOptionYNAnswerIDComboBox_CACHEITEM.Data, YNAnswer.Fields.YNANSWERID, YNAnswer.Fields.YNANSWERNAME)
      If .TaxReturnID IsNot Nothing Then
        .NonUSEmploymentStockOptionYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxReturn_NonUSEmployment.Fields.NONUSEMPLOYMENTSTOCKOPTIONYNANSWERID, True)
      End If

      'Load master data lookups for YN Answer
      SCREENDATA.NonUSEmploymentYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
      If SCREENDATA.NonUSEmploymentYNAnswerIDComboBox_CACHEITEM.Success = False Then Throw New ScreenDataException(SCREENDATA.NonUSEmploymentYNAnswerIDComboBox_CACHEITEM, False, False)
      .NonUSEmploymentYNAnswerIDComboBox.Initialize(SCREENDATA.NonUSEmploymentYNAnswerIDComboBox_CACHEITEM.Data, YNAnswer.Fields.YNANSWERID, YNAnswer.Fields.YNANSWERNAME)
      If .TaxReturnID IsNot Nothing Then
        .NonUSEmploymentYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxReturn_NonUSEmployment.Fields.NONUSEMPLOYMENTYNANSWERID, True)
      End If

      WFSV.IsSuppressEvents = False

      ' The values just loaded match the stored data, so the screen starts clean.
      IsDirty = False

    End With

  End Sub

  Public Sub SetControlInitialValues()

  End Sub

#End Region


#Region " Grids "

  Public Sub Refresh_Grid()

    With _cfg.Fields

      Try

        'Reload grid data if there is a valid record to work with
        If .TaxReturnID IsNot Nothing Then
          ' Employer rows are fetched only for an existing return. With no ID the grid is hidden
          ' instead.
          Grid_DATA.CacheItem = RENNONOR.DataLayer.TaxEmployer_List.Get(.TaxReturnID)
          If Grid_DATA.CacheItem.Success = False Then Throw New ScreenDataException(Grid_DATA.CacheItem, False, False)
          .Grid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.Show
          'Get DT
          Dim dt As DataTable = Grid_DATA.CacheItem.Data
          'Add grid columns
          dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
          ' The helper columns default to valid True, deleted/changed/error False and empty error
          ' text, so freshly fetched rows start with no error state.
          dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})
          'Restore row errors
          If .Grid.ErrorData IsNot Nothing Then
            Dim rowErrors As List(Of String) = New List(Of String)
            ' Kept error rows are matched to fetched rows by TaxEmployerID. For example, an error
            ' row with ID 42 overwrites fetched row 42. An error row with a null ID, such as an
            ' unsaved new row, is inserted again. If ID 42 is no longer fetched, the row is
            ' reported in a message.
            For Each errRow As DataRow In .Grid.ErrorData.Rows
              'Add Row
              Dim rowUpdateNumber As Integer? = errRow.Field(Of Integer?)(Fields.Grid_Columns.TaxEmployerID.ColumnName)
              If rowUpdateNumber IsNot Nothing Then
                Dim rowFounds = (From row As DataRow In dt.Rows Where row.Field(Of Integer?)(Fields.Grid_Columns.TaxEmployerID.ColumnName) = rowUpdateNumber Select row)
                If rowFounds.Any = False Then
                  'No matched row saved
                  Dim errText As String = errRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                  ' Each unmatched row adds a line such as "TaxEmployerID: 42", followed by the
                  ' error text from its first '*' onward.
                  rowErrors.Add($"{Fields.Grid_Columns.TaxEmployerID.ColumnName}: {rowUpdateNumber}{vbCrLf}{If(errText.Substring(errText.IndexOf("*"c)) & vbCrLf, "")}")
                Else
                  'Update matched row with error content
                  dt.Rows(dt.Rows.IndexOf(rowFounds(0))).ItemArray = errRow.ItemArray
                End If
              Else
                'Add back new row
                Dim rowErr As DataRow = dt.NewRow 'Add back new row
                rowErr.ItemArray = errRow.ItemArray
                ' Restored new rows go to the top, so each one inserted later sits above the
                ' earlier ones.
                dt.Rows.InsertAt(rowErr, 0) 'Insert as first row
              End If
            Next
            'Show errors if row was not correctly restored
            If rowErrors.Count > 0 Then
              MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf}{vbCrLf}Rows affected:{vbCrLf}{vbCrLf}{String.Join(vbCrLf, rowErrors.ToArray)}", False) 'Show if invalid error row exists
            End If
            'Set control dirty flag based on saved error tally
            If (.Grid.ErrorData.Rows.Count > rowErrors.Count) Then
              ' The error button becomes ReadOnly when at least one error row was restored, and is
              ' hidden otherwise. For example, 3 error rows with 1 unmatched gives 3 > 1, so
              ' ReadOnly; 3 error rows with 3 unmatched gives Hide.
              Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
            Else
              Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hide
            End If
            ' Restored error rows hold unsaved values, so the grid is marked dirty whenever error
            ' data existed.
            .Grid.IsDirty = True
          Else
            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hide
            .Grid.IsDirty = False
          End If
          ' Cleared so the next refresh does not apply the same errors again.
          .Grid.ErrorData = Nothing
          .Grid.RefreshGrid(dt, Nothing)
          .Grid.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Show
        Else
          .Grid.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hide
        End If
        ' Applies whichever design permission either branch set.
        .Grid.ControlPermissions.ApplyPermissionType()

      Catch ex As ScreenDataException

        ' A ScreenDataException passes on its message, parameter text and user message; any other
        ' exception is passed on alone.
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception

        _cfg.SetAbortAndClose(ex)

      Finally

        ' Runs after success as well as failure, so an abort flag set before this call also raises
        ' the critical error.
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

      End Try

    End With

  End Sub

#End Region

#Region " Toolstrip Actions "

#Region " Save "

  ''' <summary>
  ''' Returns True only when no validation message was collected. Collected messages are shown
  ''' together, one per line, before returning False.
  ''' </summary>
  Public Function Main_PreSave() As Boolean

    With _cfg.Fields

      Dim errors As New List(Of String)

      If errors.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbCrLf, errors), False) 'Show any validation messages

      Return (errors.Count = 0)

    End With

  End Function

  ''' <summary>
  ''' Passes the ID (Nothing for a new record) and the three combo selections in the order Save
  ''' expects. On success the returned ID is stored, so later saves use it.
  ''' </summary>
  Public Function Main_Save() As Boolean

    With _cfg.Fields

      'Execute save
      Dim result = RENNONOR.DataLayer.TaxReturn_NonUSEmployment.Save(.TaxReturnID, .NonUSEmploymentYNAnswerIDComboBox.SelectedValue, Nothing, .NonUSEmploymentStockOptionFileYNAnswerIDComboBox.SelectedValue, .NonUSEmploymentStockOptionYNAnswerIDComboBox.SelectedValue, Nothing)

      'Handle Error Result
      If result.Success Then
        .TaxReturnID = result.ReturnValue
        IsDirty = False
      Else
        ' Results that are not validation failures are also logged; the user message is shown in
        ' both cases.
        If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
        MessageBoxHelper.ShowOK(result.UserErrorMessage, False)
      End If

      ' Copied whether or not the save succeeded.
      _cfg.HasRowVersionValidation = result.HasRowVersionValidation

      Return result.Success

    End With

  End Function

#End Region

#End Region

End Class

End Namespace
