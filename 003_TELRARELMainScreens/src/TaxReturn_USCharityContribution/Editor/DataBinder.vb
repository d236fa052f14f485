' Loads one tax return's screen record and its contribution list and pushes them into the screen's
' fields and grid. RefreshControls resets the fields on the first load, stores the single-row
' result in SCREENDATA and copies four values from it, with WFSV.IsSuppressEvents True until it
' returns or throws. Refresh_Grid fetches the list into Grid_DATA, adds bookkeeping columns,
' merges rows held in Grid.ErrorData and sets grid permissions. Load failures in RefreshControls
' propagate to the caller, while Refresh_Grid routes them to SetAbortAndClose.
Option Infer Off
Option Explicit On
Option Strict On

Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures


Namespace TaxReturn_USCharityContribution.Editor
Public Class DataBinder
  Private ReadOnly _cfg As Configuration

  ''' <summary>
  ''' Cleared after each completed RefreshControls; Configuration.Refresh reloads the controls while
  ''' it is True, and nothing in this class sets it True.
  ''' </summary>
  Public Property IsDirty As Boolean = False

  Public Sub New(configuration As Configuration)
    _cfg = configuration
    IsDirty = False
  End Sub

  ''' <summary>
  ''' A failed fetch and a successful fetch that is not exactly one row both throw
  ''' ScreenDataException, differing only in the second argument; without an ID the cached item is
  ''' cleared instead.
  ''' </summary>
  Private Sub LoadScreenData()
    With _cfg.Fields
      If .TaxReturnID IsNot Nothing Then
        Dim cacheItem As Common.DAL.Framework.CacheItem = RENNONOR.DataLayer.TaxReturn_USCharityContribution.Get(.TaxReturnID, Nothing)
        If Not cacheItem.Success Then
          Throw New ScreenDataException(cacheItem, False, False)
        ElseIf Not cacheItem.IsSingleRow Then
          Throw New ScreenDataException(cacheItem, True, False)
        Else
          SCREENDATA.CacheItem = cacheItem
        End If
      Else
        SCREENDATA.CacheItem = Nothing
      End If
    End With
  End Sub

  Public Sub RefreshControls()
    With _cfg.Fields
      WFSV.IsSuppressEvents = True
      ' The first load clears values left from any earlier tax return before taking the ID from
      ' the spawn parameters.
      If Not _cfg.IsInitialised Then
        .HasTaxCharityContribution = False
        .IsNotValidNationality = False
        .TaxReturnID = Nothing
        .TaxReturnStatusID_IsFinal = False
        .VersionNo = Nothing

        .TaxReturnID = _cfg.SpawnParameters.TaxReturnID

      End If
      ' On failure, events are unsuppressed before rethrowing, so a failed load does not leave the
      ' screen with events suppressed.
      Try
        LoadScreenData()
      Catch
        WFSV.IsSuppressEvents = False
        Throw
      End Try
      If _cfg.IsAbortAndClose Then
        WFSV.IsSuppressEvents = False
        Exit Sub
      End If
      ' Each value is read only when there is an ID, because LoadScreenData leaves the cached item
      ' Nothing otherwise; without an ID the fields keep their current values.
      If .TaxReturnID IsNot Nothing Then
        .HasTaxCharityContribution = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.TaxReturn_USCharityContribution.Fields.HASTAXCHARITYCONTRIBUTION, True)
      End If
      If .TaxReturnID IsNot Nothing Then
        .IsNotValidNationality = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.TaxReturn_USCharityContribution.Fields.ISNOTVALIDNATIONALITY, True)
      End If
      If .TaxReturnID IsNot Nothing Then
        .TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.TaxReturn_USCharityContribution.Fields.TAXRETURNSTATUSID_ISFINAL, True)
      End If
      If .TaxReturnID IsNot Nothing Then
        .VersionNo = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TaxReturn_USCharityContribution.Fields.VERSIONNO, True)
      End If
      WFSV.IsSuppressEvents = False
      IsDirty = False
    End With
  End Sub

  Public Sub SetControlInitialValues()
  End Sub

  Public Sub Refresh_Grid()
    With _cfg.Fields
      Try
        If .TaxReturnID IsNot Nothing Then
          Grid_DATA.CacheItem = RENNONOR.DataLayer.TaxCharityContribution_List.Get(.TaxReturnID)
          If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem, False, False)
          .Grid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
          Dim dt As DataTable = Grid_DATA.CacheItem.Data
          ' The five added columns carry defaults, so every fetched row starts valid, not deleted,
          ' unchanged, unflagged and with empty error text.
          dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
          dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

          ' Error rows with an ID overwrite the matching fetched row wholesale. If that row is
          ' gone, a message is kept instead, built from the error text starting at its first "*",
          ' so the text needs one or Substring throws and the screen aborts. Error rows without an
          ' ID are new rows and go to the top. With error IDs 5 and 9 against a list holding only
          ' 5, row 5 is replaced and 9 is reported.
          If .Grid.ErrorData IsNot Nothing Then
            Dim rowErrors As New List(Of String)
            For Each errorDataRow As DataRow In .Grid.ErrorData.Rows
              Dim Id As Integer? = errorDataRow.Field(Of Integer?)(Fields.Grid_Columns.TaxCharityContributionID.ColumnName)
              If Id IsNot Nothing Then
                Dim mainRows As IEnumerable(Of DataRow) = From row As DataRow In dt.Rows Where row.Field(Of Integer?)(Fields.Grid_Columns.TaxCharityContributionID.ColumnName) = Id Select row
                If Not mainRows.Any Then
                  Dim errorText As String = errorDataRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                  rowErrors.Add($"{Fields.Grid_Columns.TaxCharityContributionID.ColumnName}: {Id}{vbNewLine}{errorText.Substring(errorText.IndexOf("*"c)) & vbNewLine}")
                Else
                  dt.Rows.Item(dt.Rows.IndexOf(mainRows(0))).ItemArray = errorDataRow.ItemArray
                End If
              Else
                Dim newDataRow As DataRow = dt.NewRow
                newDataRow.ItemArray = errorDataRow.ItemArray
                dt.Rows.InsertAt(newDataRow, 0)
              End If
            Next
            If rowErrors.Count > 0 Then
              MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf & vbCrLf}Rows affected:{vbCrLf & vbCrLf}{String.Join(vbCrLf, rowErrors.ToArray)}", False)
            End If
            ' The error button column is enabled only if at least one error row reached the grid:
            ' in the example above, 2 error rows against 1 reported leaves it Editable, while 1
            ' against 1 denies it.
            If .Grid.ErrorData.Rows.Count > rowErrors.Count Then
              Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Editable
            Else
              Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.AccessDenied
            End If
            ' Merged error rows mark the grid dirty; a plain reload leaves it clean.
            .Grid.IsDirty = True
          Else
            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.AccessDenied
            .Grid.IsDirty = False
          End If
          ' ErrorData is consumed here, so the next refresh shows only fetched data.
          .Grid.ErrorData = Nothing
          .Grid.RefreshGrid(dt, Nothing)
          .Grid.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
        Else
          ' Without an ID no list is fetched and the grid's permission is AccessDenied.
          .Grid.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.AccessDenied
        End If
        .Grid.ControlPermissions.ApplyPermissionType()
      Catch ex As ScreenDataException
        ' Errors are not rethrown; they set the abort flag, and the Finally block reports a
        ' critical error to the main form.
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End With
  End Sub

End Class
End Namespace
