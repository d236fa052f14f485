' Loads one tax return's non-US interest record and the yes/no answer list into the editor's
' fields. It also fills the interest grid, merging back any error rows, and saves the chosen
' answer. RefreshControls resets the fields when the configuration is not initialised, then calls
' LoadScreenData to cache the single record in SCREENDATA, and copies values out of that cache
' while events are suppressed. Refresh_Grid loads the grid on its own and turns any failure into
' abort-and-close. Main_Save writes the answer and keeps the returned ID as TaxReturnID, which
' later refreshes use.
Option Explicit On
Option Infer Off
Option Strict On
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Misc
Imports TELRAREL.Common.General
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports UI = Telerik.WinControls.UI
Imports WFC = RalnoRo.WinForms.Controls
Imports WFCP = RalnoRo.WinForms.Controls.Panels
Imports WFSV = RalnoRo.WinForms.Settings.WFSV


Namespace TaxReturn_NonUSInterest.Editor


Public Class DataBinder


#Region " Controles "

  Private ReadOnly _cfg As Configuration
  ''' <summary>
  ''' Cleared at the end of RefreshControls and after a successful save; the grid keeps its own
  ''' dirty flag.
  ''' </summary>
  Public Property IsDirty As Boolean = False

  Public Sub New(configuration As Configuration)
    _cfg = configuration
    ' _IsDirty is the backing field of the auto-property IsDirty.
    _IsDirty = False
  End Sub

#End Region


#Region " Mapping Functions "

  ''' <summary>
  ''' With no TaxReturnID the cache is set to Nothing, so callers must read SCREENDATA.CacheItem
  ''' only when an ID exists. A failed query, or a result that is not exactly one row, throws
  ''' ScreenDataException to the caller.
  ''' </summary>
  Private Sub LoadScreenData()

    With _cfg.Fields

        If .TaxReturnID IsNot Nothing Then

          Dim ci As CacheItem = RENNONOR.DataLayer.TaxReturn_NonUSInterest.Get(.TaxReturnID, Nothing)

          If Not ci.Success Then
            Throw New ScreenDataException(ci)
          Else
            If Not ci.IsSingleRow Then
              Throw New ScreenDataException(ci, True)
            End If
          End If

          SCREENDATA.CacheItem = ci

        Else
          SCREENDATA.CacheItem = Nothing
        End If

    End With

  End Sub

  Public Sub RefreshControls()

    With _cfg.Fields
      ' Suppressing events lets fields and the combo be set without firing their change handlers;
      ' both normal exits turn suppression off again.
      WFSV.IsSuppressEvents = True
      ' Only before initialisation are the fields cleared and TaxReturnID taken from the spawn
      ' parameters. Later calls keep the current TaxReturnID, such as one assigned by Main_Save,
      ' so the same record is reloaded.
      If Not _cfg.IsInitialised Then
        .ClientID = Nothing
        .HasTaxInterest_NonUS = False
        .IsNotValidNationality = False
        .TaxReturnID = Nothing
        .TaxReturnStatusID_IsFinal = False
        .NonUSInterestYNAnswerIDComboBox.SelectedValue = Nothing
        .TaxReturnID = _cfg.SpawnParameters.TaxReturnID
      End If

      LoadScreenData()

      If _cfg.IsAbortAndClose Then
        WFSV.IsSuppressEvents = False
        Exit Sub
      End If

      ' Each read is guarded by TaxReturnID because the cache is Nothing without it; a new return
      ' keeps the reset values.
      If .TaxReturnID IsNot Nothing Then
        .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn_NonUSInterest.Fields.CLIENTID)
      End If
      If .TaxReturnID IsNot Nothing Then
        .HasTaxInterest_NonUS = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxReturn_NonUSInterest.Fields.HASTAXINTEREST_NONUS)
      End If
      If .TaxReturnID IsNot Nothing Then
        .IsNotValidNationality = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxReturn_NonUSInterest.Fields.ISNOTVALIDNATIONALITY)
      End If
      If .TaxReturnID IsNot Nothing Then
        .TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxReturn_NonUSInterest.Fields.TAXRETURNSTATUSID_ISFINAL)
      End If
      ' The answer list is loaded on every refresh, even without a TaxReturnID. The combo must be
      ' initialised before its SelectedValue is set below, so the stored ID can match an item.
      SCREENDATA.NonUSInterestYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(Nothing, Nothing, True, Nothing)
      If Not SCREENDATA.NonUSInterestYNAnswerIDComboBox_CACHEITEM.Success Then
        Throw New ScreenDataException(SCREENDATA.NonUSInterestYNAnswerIDComboBox_CACHEITEM)
      Else
        .NonUSInterestYNAnswerIDComboBox.Initialize(SCREENDATA.NonUSInterestYNAnswerIDComboBox_CACHEITEM.Data, Silos.YNAnswer.Fields.YNANSWERID, Silos.YNAnswer.Fields.YNANSWERNAME)
      End If

      If .TaxReturnID IsNot Nothing Then
        .NonUSInterestYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn_NonUSInterest.Fields.NONUSINTERESTYNANSWERID)
      End If

      WFSV.IsSuppressEvents = False
      ' Values just loaded count as unchanged, so the flag is cleared only after all fields are
      ' set.
      Me.IsDirty = False

    End With

  End Sub

  Public Sub SetControlInitialValues()
  End Sub

  ''' <summary>
  ''' Any exception becomes an abort-and-close on the configuration. The Finally block then reports
  ''' a critical screen error whenever abort is set, even if it was set before this call.
  ''' </summary>
  Public Sub Refresh_Grid()
    With _cfg.Fields
      Try
        If .TaxReturnID IsNot Nothing Then
          Grid_DATA.CacheItem = RENNONOR.DataLayer.TaxInterest_NonUSList.Get(.TaxReturnID)
          If Not Grid_DATA.CacheItem.Success Then
            Throw New ScreenDataException(Grid_DATA.CacheItem)
          End If
          .Grid.ControlPermissions.RuntimePermissionType = PermissionType.Full
          Dim d As DataTable = Grid_DATA.CacheItem.Data
          ' Five tracking columns are added, so each loaded row starts as valid, not deleted,
          ' unchanged, without error and with empty error text.
          d.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
          d.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          d.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          d.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          d.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

          If .Grid.ErrorData IsNot Nothing Then
            Dim LostErrorRows As New List(Of String)
            For Each ErrorRow As DataRow In .Grid.ErrorData.Rows
              ' Error rows with a TaxInterestID overwrite the loaded row with the same ID. Rows
              ' without an ID are inserted at the top. For example, with error rows 5 and 9 and
              ' only 5 loaded, row 5 takes the error values and 9 is reported as lost.
              If ErrorRow.Field(Of Integer?)(Fields.Grid_Columns.TaxInterestID.ColumnName) IsNot Nothing Then
                Dim MatchedRows As IEnumerable(Of DataRow) = From row As DataRow In d.Rows Where row.Field(Of Integer?)(Fields.Grid_Columns.TaxInterestID.ColumnName) = ErrorRow.Field(Of Integer?)(Fields.Grid_Columns.TaxInterestID.ColumnName)
                If MatchedRows.Count = 0 Then
                  Dim ErrorText As String = ErrorRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                  ' Only the error text from its first asterisk onward is shown, under the row's
                  ' TaxInterestID.
                  LostErrorRows.Add($"{Fields.Grid_Columns.TaxInterestID.ColumnName}: {ErrorRow.Field(Of Integer?)(Fields.Grid_Columns.TaxInterestID.ColumnName)}{vbNewLine}{(ErrorText.Substring(ErrorText.IndexOf("*"c)) & vbNewLine)}")
                Else
                  d.Rows(d.Rows.IndexOf(MatchedRows(0))).ItemArray = ErrorRow.ItemArray
                End If
              Else
                Dim DataRow As DataRow = d.NewRow()
                DataRow.ItemArray = ErrorRow.ItemArray
                d.Rows.InsertAt(DataRow, 0)
              End If
            Next
            If LostErrorRows.Count > 0 Then
              MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine & vbNewLine}" &
                                    $"Rows affected:{vbNewLine & vbNewLine}" &
                                    $"{String.Join(vbNewLine, LostErrorRows.ToArray)}")
            End If
            ' The error button is enabled only if some error row reached the grid: 3 error rows
            ' with 1 lost enables it, and 2 rows with 2 lost disables it.
            If .Grid.ErrorData.Rows.Count > LostErrorRows.Count Then
              Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            Else
              Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Disabled
            End If
            ' Merged error rows are kept as pending changes by marking the grid dirty.
            .Grid.IsDirty = True
          Else
            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Disabled
            .Grid.IsDirty = False
          End If
          ' Cleared so the same error rows are not merged again on the next refresh.
          .Grid.ErrorData = Nothing
          .Grid.RefreshGrid(d)
          .Grid.ControlPermissions.DesignPermissionType = PermissionType.Full
        Else
          ' Without a TaxReturnID there is nothing to list, so the grid is disabled.
          .Grid.ControlPermissions.DesignPermissionType = PermissionType.Disabled
        End If
        .Grid.ControlPermissions.ApplyPermissionType()
      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try
    End With
  End Sub

  ''' <summary>
  ''' Returns True only when no validation message was collected; any messages are shown together
  ''' first.
  ''' </summary>
  Public Function Main_PreSave() As Boolean
    With _cfg.Fields
      Dim ValidationMessages As New List(Of String)

      If ValidationMessages.Count > 0 Then
        MessageBoxHelper.ShowOK(String.Join(ControlChars.NewLine, ValidationMessages))
      End If

      Return ValidationMessages.Count = 0
    End With
  End Function

  Public Function Main_Save() As Boolean
    With _cfg.Fields
      Dim cr As ProcResult = RENNONOR.DataLayer.TaxReturn_NonUSInterest.Save(.TaxReturnID, .NonUSInterestYNAnswerIDComboBox.SelectedValue,
                                                                         Nothing,
                                                                         Nothing)

      If cr.Success Then
        ' The returned value becomes TaxReturnID, so a newly created return gets its ID for later
        ' refreshes.
        .TaxReturnID = cr.ReturnValue
        Me.IsDirty = False
      Else
        ' Only failures that are not validation failures are logged; every failure shows its user
        ' message.
        If cr.IsNotValidation Then
          MainForm.LogScreenProcResultError(cr)
        End If
        MessageBoxHelper.ShowOK(cr.UserErrorMessage())
      End If
      ' The row-version flag is copied whether or not the save succeeded.
      _cfg.HasRowVersionValidation = cr.HasRowVersionValidation

      Return cr.Success
    End With
  End Function

#End Region

End Class

End Namespace
