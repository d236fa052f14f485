' Binds a tax return's non-US unemployment benefit screen to the data layer. It loads one tax
' return row into the shared SCREENDATA cache and copies its values into the configuration's
' fields and Yes/No combo box. It fills the benefit grid from a separate list fetch, merging in
' any carried-over error rows, and saves the combo selection back. RefreshControls needs
' LoadScreenData to fill the cache before it reads values, and Refresh_Grid shows data only once
' TaxReturnID is set. IsDirty is cleared only after a refresh or save succeeds.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports TELRAREL.Common
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures

Namespace TaxReturn_NonUSUnemploymentBenefit.Editor
    Public Class DataBinder
        ''' <summary>
        ''' Screen configuration whose Fields, SpawnParameters and abort state are read and written
        ''' by every method here.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        Public Property IsDirty As Boolean = False

        Public Sub New(configuration As Configuration)
            _cfg = configuration
            IsDirty = False
        End Sub

#Region " Load Screen Data (CacheItem) "

        ''' <summary>
        ''' With no TaxReturnID the cache is set to Nothing, and RefreshControls then skips every
        ''' field read. A failed fetch or a result that is not exactly one row throws
        ''' ScreenDataException. RefreshControls does not catch it, so it reaches the caller after
        ''' RefreshControls' Finally block has reset the suppress flag.
        ''' </summary>
        Private Sub LoadScreenData()
            With _cfg.Fields
                If .TaxReturnID IsNot Nothing Then
                    Dim cacheItem = RENNONOR.DataLayer.TaxReturn_NonUSUnemploymentBenefit.Get(.TaxReturnID, Nothing)
                    If Not cacheItem.Success Then
                        Throw New TELRAREL.Common.Structures.ScreenDataException(cacheItem, False, False)
                    Else
                        If Not cacheItem.IsSingleRow Then
                            Throw New ScreenDataException(cacheItem, True, False)
                        End If
                    End If
                    SCREENDATA.CacheItem = cacheItem
                Else
                    SCREENDATA.CacheItem = Nothing
                End If
            End With
        End Sub

#End Region

#Region " Refresh Screen Controls (Data Bind) "

        Public Sub RefreshControls()
            With _cfg.Fields
                ' Raised before any field is assigned, so the assignments below run with
                ' IsSuppressEvents set; the Finally block lowers it again on every exit, including
                ' exceptions.
                Settings.WFSV.IsSuppressEvents = True
                Try
                ' Only the first refresh resets the fields and takes TaxReturnID from the spawn
                ' parameters. Later refreshes keep the current TaxReturnID, such as the one
                ' Main_Save stores after saving.
                If Not _cfg.IsInitialised Then
                    'Set default values for any new user inputted search fields here
                    .ClientID = Nothing
                    .HasTaxUnemploymentBenefit = False
                    .IsNotValidNationality = False
                    .TaxReturnID = Nothing
                    .TaxReturnStatusID_IsFinal = False
                    .NonUSUnemploymentBenefitYNAnswerIDComboBox.SelectedValue = Nothing
                    .TaxReturnID = _cfg.SpawnParameters.TaxReturnID
               End If
                LoadScreenData()
                ' If the configuration is already flagged to abort, the refresh returns here,
                ' leaving the fields unbound.
                If _cfg.IsAbortAndClose Then
                    Settings.WFSV.IsSuppressEvents = False
                    Exit Sub
                End If

               ' Each value is read only when TaxReturnID is set, because the cache item is
               ' Nothing otherwise.
               If .TaxReturnID IsNot Nothing Then
                    .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TaxReturn_NonUSUnemploymentBenefit.Fields.CLIENTID, True)
                End If
                If .TaxReturnID IsNot Nothing Then
                  .HasTaxUnemploymentBenefit = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.TaxReturn_NonUSUnemploymentBenefit.Fields.HASTAXUNEMPLOYMENTBENEFIT, True)
                End If
                If .TaxReturnID IsNot Nothing Then
                  .IsNotValidNationality = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.TaxReturn_NonUSUnemploymentBenefit.Fields.ISNOTVALIDNATIONALITY, True)
                End If
                If .TaxReturnID IsNot Nothing Then
                    .TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.TaxReturn_NonUSUnemploymentBenefit.Fields.TAXRETURNSTATUSID_ISFINAL, True)
                End If
               ' The Yes/No answer list is fetched on every refresh, whether or not a tax return
               ' is loaded, so the combo box always has its options; a failed fetch throws.
               SCREENDATA.NonUSUnemploymentBenefitYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
               If Not SCREENDATA.NonUSUnemploymentBenefitYNAnswerIDComboBox_CACHEITEM.Success Then
                 Throw New ScreenDataException(SCREENDATA.NonUSUnemploymentBenefitYNAnswerIDComboBox_CACHEITEM, False, False)
               End If
               ' The combo is initialised with the list before the saved answer ID is assigned, so
               ' the selection refers to an item that is already loaded.
               .NonUSUnemploymentBenefitYNAnswerIDComboBox.Initialize(SCREENDATA.NonUSUnemploymentBenefitYNAnswerIDComboBox_CACHEITEM.Data,DAL.Silos.YNAnswer.Fields.YNANSWERID,DAL.Silos.YNAnswer.Fields.YNANSWERNAME)
                If .TaxReturnID IsNot Nothing Then
                    .NonUSUnemploymentBenefitYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TaxReturn_NonUSUnemploymentBenefit.Fields.NONUSUNEMPLOYMENTBENEFITYNANSWERID, True)
                End If
                Settings.WFSV.IsSuppressEvents = False
                ' Reached only when every step above succeeded, so a thrown exception leaves
                ' IsDirty unchanged.
                IsDirty = False
                Finally
                    Settings.WFSV.IsSuppressEvents = False
                End Try
            End With
        End Sub

#End Region

        ''' <summary>
        ''' Empty; nothing runs when this is called.
        ''' </summary>
        Public Sub SetControlInitialValues()
        End Sub

#Region " Grid Related Subroutines "

   ''' <summary>
   ''' Refreshes the grid from the benefit list for the current TaxReturnID and adds five hidden
   ''' control columns to the data. It merges in any rows held in Grid.ErrorData. Any exception is
   ''' turned into an abort on the configuration, and the Finally block then reports it through
   ''' MainForm.ScreenCriticalError.
   ''' </summary>
   Public Sub Refresh_Grid()
      Try
        With _cfg.Fields
         If .TaxReturnID IsNot Nothing Then

            Grid_DATA.CacheItem = RENNONOR.DataLayer.TaxUnemploymentBenefit_List.Get(.TaxReturnID)
            If Not Grid_DATA.CacheItem.Success Then
               Throw New ScreenDataException(Grid_DATA.CacheItem, False, False)
            End If

            .Grid.ControlPermissions.RuntimePermissionType = PermissionType.Enabled

            Dim dt = Grid_DATA.CacheItem.Data

            'Add hidden control fields
            dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
            dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

            If .Grid.ErrorData IsNot Nothing Then
               'Add Error data into Grid or re-create
               Dim errorList As New List(Of String)
               ' Error rows are matched to grid rows by TaxUnemploymentBenefitID. Example: error
               ' rows with IDs 5, 9 and Nothing, where the grid holds only ID 5. Row 5 is
               ' overwritten, 9 goes into the message list, and the null-ID row is inserted at
               ' index 0. Since 3 error rows exceed 1 listed entry, the error button column is
               ' shown.
               For Each errRow As DataRow In .Grid.ErrorData.Rows
                  Dim seqRef = errRow.Field(Of Integer?)(Fields.Grid_Columns.TaxUnemploymentBenefitID.ColumnName)
                  If seqRef IsNot Nothing Then
                     Dim itemRow = From row As DataRow In dt.Rows Where row.Field(Of Integer?)(Fields.Grid_Columns.TaxUnemploymentBenefitID.ColumnName) = seqRef Select row
                     If Not itemRow.Any Then
                        'Cant find row error corresponds to so add into error list
                        Dim errText = errRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                        ' The listed entry gives the column name, the ID and the part of the error
                        ' text from its first asterisk onward.
                        errorList.Add($"{ Fields.Grid_Columns.TaxUnemploymentBenefitID.ColumnName}: {seqRef}{vbCrLf}{If(errText.Substring(errText.IndexOf("*"c)) & vbCrLf, "")}")
                        Continue For
                     Else
                        'Add error into existing row
                        dt.Rows(dt.Rows.IndexOf(itemRow(0))).ItemArray = errRow.ItemArray
                        Continue For
                     End If
                  Else
                     'Place error at top
                     Dim errRowItem = dt.NewRow
                     errRowItem.ItemArray = errRow.ItemArray
                     dt.Rows.InsertAt(errRowItem, 0)
                     Continue For
                  End If
               Next
               If errorList.Count > 0 Then
                  MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf & vbCrLf}Rows affected:{vbCrLf & vbCrLf}" & String.Join(vbCrLf, errorList.ToArray), False)
               End If
               ' The button is shown when at least one error row was placed on the grid, and
               ' hidden when every error row went to the message instead.
               If (.Grid.ErrorData.Rows.Count > errorList.Count) Then
                  'Report data exists so show button
                  Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Design
               Else
                  'Error list count is the same as the report data count so all rows referenced an existing grid
                  Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Invisible
               End If
               ' Merged error rows mark the grid as having unsaved changes; without error data the
               ' grid starts clean.
               .Grid.IsDirty = True
            Else
               'No report data so hide button
               Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Invisible
               .Grid.IsDirty = False
            End If

            ' Cleared after merging so the same error rows are not merged again on the next
            ' refresh.
            .Grid.ErrorData = Nothing
            .Grid.RefreshGrid(dt, Nothing)

            .Grid.ControlPermissions.DesignPermissionType = PermissionType.Enabled
          Else
            ' With no tax return loaded, nothing is fetched and the grid is hidden.
            .Grid.ControlPermissions.DesignPermissionType = PermissionType.Invisible
          End If
        ' Applies whichever design permission was chosen in the branches above.
        .Grid.ControlPermissions.ApplyPermissionType()

      End With
    Catch ex As ScreenDataException
        ' A ScreenDataException passes its message, parameter text and user message to the abort;
        ' any other exception passes only itself.
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
    Finally
        If _cfg.IsAbortAndClose Then
            MainForm.ScreenCriticalError(_cfg)
        End If
    End Try
    End Sub

   '/// PRE-SAVE (Child rows for Master-Child Grid)
   Public Function Main_PreSave() As Boolean
      Dim fields = _cfg.Fields
      ' Errors collected in this list are shown together in one message box, and the result is
      ' True only when the list is empty.
      Dim ValidationErrors As New List(Of String)
      If ValidationErrors.Count > 0 Then
         MessageBoxHelper.ShowOK(String.Join(vbCrLf, ValidationErrors), False)
      End If
      Return (ValidationErrors.Count = 0)
    End Function

    '/// MAIN SAVE
    Public Function Main_Save() As Boolean
        With _cfg.Fields
            Dim rslt As ProcResult
            ' Sends the current TaxReturnID and the selected Yes/No answer ID; the last two
            ' arguments are passed as Nothing.
            rslt = RENNONOR.DataLayer.TaxReturn_NonUSUnemploymentBenefit.Save(.TaxReturnID, .NonUSUnemploymentBenefitYNAnswerIDComboBox.SelectedValue, Nothing, Nothing)

            If rslt.Success Then
                ' The returned value becomes the TaxReturnID, so the next refresh loads that row.
                .TaxReturnID = rslt.ReturnValue
                IsDirty = False
            Else
                ' Non-validation failures are logged as well as shown; validation failures are
                ' only shown to the user.
                If rslt.IsNotValidation Then
                    MainForm.LogScreenProcResultError(rslt)
                End If
                MessageBoxHelper.ShowOK(rslt.UserErrorMessage(Nothing, Nothing), False)
            End If

            ' Copied whether or not the save succeeded.
            _cfg.HasRowVersionValidation = rslt.HasRowVersionValidation

            Return rslt.Success
        End With
    End Function

#End Region

   End Class

End Namespace
