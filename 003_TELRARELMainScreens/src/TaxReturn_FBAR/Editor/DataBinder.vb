' Loads an FBAR tax return and its list of FBAR rows from the data layer and pushes their values
' into the screen's fields and grid. RefreshControls sets up the field state on the first run,
' calls LoadScreenData to cache the single return row in SCREENDATA, and then reads flags from
' that cache while events are suppressed. Refresh_Grid separately loads the list rows into
' Grid_DATA, adds helper columns, merges in any error rows left from an earlier save, and sets the
' grid and error-button permissions. Failures in the grid path go through SetAbortAndClose and end
' in MainForm.ScreenCriticalError.
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.FMS
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Windows
Imports RalnoRo.WinForms.Controls.Specialised
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Enumerations

Namespace TaxReturn_FBAR.Editor
  Public Class DataBinder

    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Reset to False after each RefreshControls that reaches its end; the abort and exception
    ''' paths leave it unchanged.
    ''' </summary>
    Public Property IsDirty As Boolean = False

    Public Sub New(configuration As Configuration)
      _cfg = configuration
      IsDirty = False
    End Sub

    ''' <summary>
    ''' Throws ScreenDataException when the fetch fails or does not return exactly one row. With no
    ''' TaxReturnID the cache is cleared, and RefreshControls then skips its reads.
    ''' </summary>
    Private Sub LoadScreenData()
      With _cfg.Fields
        If .TaxReturnID IsNot Nothing Then
          Dim screenItem = RENNONOR.DataLayer.TaxReturn_FBAR.Get(.TaxReturnID, Nothing)
          If screenItem.Success = False Then Throw New ScreenDataException(screenItem, False, False)
          If screenItem.IsSingleRow = False Then Throw New ScreenDataException(screenItem, True, False)
          SCREENDATA.CacheItem = screenItem
        Else
          SCREENDATA.CacheItem = Nothing
        End If
      End With
    End Sub

    Public Sub RefreshControls()

      With _cfg.Fields
        WFSV.IsSuppressEvents = True

        ' Flags are reset and the ID is taken from the spawn parameters only on the first run, so
        ' later refreshes keep the current ID.
        If _cfg.IsInitialised = False Then
          .IsNotValidNationality = False
          .TaxReturnID = Nothing
          .TaxReturnStatusID_IsFinal = False
          .TaxReturnID = _cfg.SpawnParameters.TaxReturnID
        End If

        ' Events are switched back on before rethrowing, so a failed load does not leave the
        ' screen with events suppressed.
        Try
          LoadScreenData()
        Catch
          WFSV.IsSuppressEvents = False
          Throw
        End Try

        If _cfg.IsAbortAndClose Then
          WFSV.IsSuppressEvents = False
          Return
        End If


        ' This guard matters because CacheItem is Nothing whenever TaxReturnID is Nothing.
        If .TaxReturnID IsNot Nothing Then
          .IsNotValidNationality = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.TaxReturn_FBAR.Fields.ISNOTVALIDNATIONALITY, True)
        End If
        If .TaxReturnID IsNot Nothing Then
          .TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.TaxReturn_FBAR.Fields.TAXRETURNSTATUSID_ISFINAL, True)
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

            'Load grid data from server
            Grid_DATA.CacheItem = RENNONOR.DataLayer.TaxFBAR_List.Get(.TaxReturnID)
            If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem, False, False)

            'Set the controls permission type
            .Grid.ControlPermissions.RuntimePermissionType = PermissionType.Read_Write

            Dim gridTable As DataTable = Grid_DATA.CacheItem.Data
            'Add extra fields needed by grid
            gridTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
            gridTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            gridTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            gridTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            gridTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

            ' ErrorData holds rows carried over from an earlier attempt, and they are merged over
            ' the fresh server rows.
            If .Grid.ErrorData IsNot Nothing Then
              Dim missingErrorRows As New List(Of String)


              For Each row As DataRow In .Grid.ErrorData.Rows
                Dim val_ID As Integer? = row.Field(Of Integer?)(Fields.Grid_Columns.TaxFBARID.ColumnName)

                If val_ID IsNot Nothing Then
                  Dim frows As IEnumerable(Of DataRow) = From row1 As DataRow In gridTable.Rows Where row1.Field(Of Integer?)(Fields.Grid_Columns.TaxFBARID.ColumnName) = val_ID Select row1

                  If Not frows.Any Then
                    Dim err As String = row.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                    ' Keeps only the error text from its first asterisk onward.
                    missingErrorRows.Add($"{Fields.Grid_Columns.TaxFBARID.ColumnName}: {val_ID}" & vbCrLf & String.Concat(err.Substring(err.IndexOf("*"c)), vbCrLf) & "")
                  Else
                    ' An existing row is overwritten by position through ItemArray, so the error
                    ' rows must have the same column layout as gridTable.
                    gridTable.Rows(gridTable.Rows.IndexOf(frows(0))).ItemArray = row.ItemArray
                  End If
                Else
                  ' A row with no ID has no server counterpart, so it is added at the top of the
                  ' grid.
                  Dim insertRow As DataRow = gridTable.NewRow()
                  insertRow.ItemArray = row.ItemArray
                  gridTable.Rows.InsertAt(insertRow, 0)
                End If
              Next

              If missingErrorRows.Count > 0 Then
                MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf & vbCrLf}Rows affected:{vbCrLf & vbCrLf}{String.Join(vbCrLf, missingErrorRows.ToArray)}", False)
              End If

              ' With 3 error rows and 1 missing, 3 > 1 and the error button shows as read-only. If
              ' all 3 are missing, 3 > 3 is false and the button is hidden.
              If .Grid.ErrorData.Rows.Count > missingErrorRows.Count Then
                Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Read_Only
              Else
                Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Invisible
              End If

              ' The merged rows still hold edits that have not been saved.
              .Grid.IsDirty = True

            Else
              Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Invisible
              .Grid.IsDirty = False
            End If
            ' Cleared here so the next refresh does not merge the same errors again.
            .Grid.ErrorData = Nothing


            .Grid.RefreshGrid(gridTable, Nothing)

            'Set the controls permission type
            .Grid.ControlPermissions.DesignPermissionType = PermissionType.Read_Write
          Else
            .Grid.ControlPermissions.DesignPermissionType = PermissionType.Invisible
          End If

          'Apply the permissionType designed above
          .Grid.ControlPermissions.ApplyPermissionType()

        Catch ex As ScreenDataException
          _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
        Catch ex As Exception
          _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
        Finally
          ' This also fires when the abort flag was already set before this call.
          If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try

      End With
    End Sub
  End Class
End Namespace
