' Handles the tax return detail screen's saves, cancel, delete and workflow actions. Each handler
' checks state on _cfg.Fields, calls the data binder or a RENNONOR.DataLayer procedure, then
' reloads the screen with _cfg.Refresh. The workflow functions share one pattern: an optional
' Yes/No prompt, a state-changing procedure, then TaxReturn_CalcTotals so totals match the new
' state, and in some cases a complexity refresh. A failed ProcResult is logged only when
' IsNotValidation is set, and its message is then shown; failures before the last step return
' False early after a refresh, while a failure on the last step falls through to the shared
' refresh.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Helpers
Imports TELRAREL.Common
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Namespace TaxReturn.Details
Partial Public Class BusinessLogic ' TaxReturn.Details

    ''' <summary>
    ''' Saves the main record only when the button has Write permission and Main_PreSave returns
    ''' True; AndAlso short-circuits, so PreSave never runs without write permission. A failed save
    ''' skips both the totals recalculation and the refresh, so the form is not reloaded. After a
    ''' successful save the screen refreshes twice, because CalcTotals calls _cfg.Refresh itself and
    ''' the refresh below runs as well.
    ''' </summary>
    Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
        Const ALWAYS_REFRESH_AFTER_SAVE As Boolean = True

        Dim recalcTotals As Boolean = False

        If (_cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Write AndAlso _
            _cfg.DataBinder.Main_PreSave) Then
            Dim saveSuccess As Boolean = _cfg.DataBinder.Main_Save
            If saveSuccess Then
                recalcTotals = True
            End If
            ' recalcTotals is True only when Main_Save succeeded, so totals are recalculated only
            ' against data that was actually stored.
            If recalcTotals Then
                _cfg.BusinessLogic.CalcTotals()
            End If
            If saveSuccess And ALWAYS_REFRESH_AFTER_SAVE Then
                _cfg.Refresh()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Follows the same permission and PreSave gate as the main save, but recalculates no totals;
    ''' the screen is refreshed only when Filing_Save returns True.
    ''' </summary>
    Public Sub FilingSaveButton_Click(sender As Object, e As EventArgs)
        Const ALWAYS_REFRESH_AFTER_SAVE As Boolean = True

        If (_cfg.Fields.FilingSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Write AndAlso _
            _cfg.DataBinder.Filing_PreSave) Then
            Dim saveSuccess As Boolean = _cfg.DataBinder.Filing_Save
            If saveSuccess And ALWAYS_REFRESH_AFTER_SAVE Then
                _cfg.Refresh()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Saves the complexity grid and picks how much to reload from the Save result. If Save returns
    ''' True, the whole screen is refreshed. Otherwise only the grid is reloaded and any stored
    ''' error message is shown in a box. Example: if three rows fail, SaveErrorMessage becomes "3
    ''' record(s) could not be saved...", and that text is shown after the grid reload.
    ''' </summary>
    Public Sub TaxReturnComplexitySaveButton_Click(sender As Object, e As EventArgs)
        Dim doSave As Boolean = True
        Dim continueOnError As Boolean = True
        Dim doProjectComplexityRefresh As Boolean = False

        With _cfg.Fields

            If (.TaxReturnComplexitySaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Write) Then

                If doSave Then
                    If continueOnError Then
                        ' continueOnError starts True, so Save runs exactly once, and its result
                        ' then chooses the refresh path below.
                        continueOnError = _cfg.DataBinder.TaxReturnComplexityGrid_Save()
                    End If

                    ' A partial success means some rows were stored, so project complexity is
                    ' recomputed even when Save returned False.
                    If .TaxReturnComplexityGrid.IsPartialSuccess Then
                        doProjectComplexityRefresh = True
                    End If

                    ' The message is set or cleared on every save, so a message from an earlier
                    ' failed save does not remain after a clean one.
                    If .TaxReturnComplexityGrid.HasError Then
                        .TaxReturnComplexityGrid.SaveErrorMessage = $"{ .TaxReturnComplexityGrid.ErrorCount } record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes."
                    Else
                        .TaxReturnComplexityGrid.SaveErrorMessage = Nothing
                    End If
                End If

                ' Runs before the final refresh, so the screen reloads after the complexity data
                ' has been recomputed.
                If doProjectComplexityRefresh Then
                    _cfg.BusinessLogic.ProjectComplexity_Refresh()
                End If


                ' With doSave always True here, the choice rests only on the Save result: full
                ' refresh on success, grid-only reload on failure.
                If doSave And continueOnError Then
                    _cfg.Refresh()
                ElseIf doSave Then
                    _cfg.DataBinder.Refresh_TaxReturnComplexityGrid()
                    ' HasError is read again after the grid reload, so the box appears only if
                    ' errors remain once the grid is refreshed.
                    If .TaxReturnComplexityGrid.HasError Then
                        MessageBoxHelper.ShowOK(.TaxReturnComplexityGrid.SaveErrorMessage, False)
                    End If
                End If

            End If

        End With
    End Sub

    ''' <summary>
    ''' A record that was never saved has no TaxReturnID and nothing to reload. The dirty flag is
    ''' therefore cleared, permissions are recomputed for a cancel press, and the screen is closed.
    ''' </summary>
    Public Sub CancelButton_Click(sender As Object, e As EventArgs)
        With _cfg.Fields
            If Not .TaxReturnID.HasValue Then
                _cfg.DataBinder.IsDirty = False
                Main_RefreshControlPermissions(UserInteractionType.CancelButtonPress, Nothing)
                MainForm.CloseScreen(_cfg)
                Exit Sub
            End If

            ' For an existing record, the grid's counts are reset and the screen is reloaded,
            ' which replaces the on-screen edits with the stored values.
            .TaxReturnComplexityGrid.ResetCounts()
            _cfg.Refresh()
        End With
    End Sub

    ''' <summary>
    ''' Deletes only after a Yes answer. The screen closes only when Delete returns True; on No or a
    ''' failed delete, the screen stays open unchanged.
    ''' </summary>
    Public Sub DeleteButton_Click(sender As Object, e As EventArgs)
        With _cfg.Fields
            Dim result As DialogResult = MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?", False)
            If result = DialogResult.Yes Then
                If _cfg.DataBinder.Delete() Then
                    MainForm.CloseScreen(_cfg)
                End If
            End If
        End With
    End Sub

    Friend Sub TaxReturnComplexityGrid_Leave(sender As Object, e As EventArgs)
        With _cfg.Fields
            ' Removes the current row only when the grid fails validation and that row is the
            ' new-row placeholder. CurrentRow(False) is checked for Nothing before IsNewRow is
            ' read.
            If Not TaxReturnComplexityGrid_IsValid() AndAlso .TaxReturnComplexityGrid.CurrentRow(False) IsNot Nothing AndAlso .TaxReturnComplexityGrid.CurrentRow(False).IsNewRow Then
                .TaxReturnComplexityGrid.DeleteCurrentRow()
            End If

        End With
    End Sub


    ''' <summary>
    ''' Colours two status text boxes from their traffic light IDs. Each box is first reset to the
    ''' default foreground and the background from TrafficLightBGColour(12), then given colours from
    ''' its ID when that ID has a value. ApplyPermissionType is called after the colour changes, so
    ''' it runs with the new ReadOnlyBackColor already set.
    ''' </summary>
    Friend Sub ApplyTrafficLight()
        With _cfg.Fields
            .CCHExportStatusNameTextBox.ForeColor = Nothing
            .CCHExportStatusNameTextBox.ReadOnlyBackColor = TrafficLightHelper.TrafficLightBGColour(12)
            If .CCHExportTrafficLightID.HasValue Then
                .CCHExportStatusNameTextBox.ForeColor = TrafficLightHelper.TrafficLightFGColour(.CCHExportTrafficLightID.Value)
                .CCHExportStatusNameTextBox.ReadOnlyBackColor = TrafficLightHelper.TrafficLightBGColour(.CCHExportTrafficLightID.Value)
            End If
            .CCHExportStatusNameTextBox.ControlPermissions.ApplyPermissionType()

            .TaxReturnStatusNameTextBox.ForeColor = Nothing
            .TaxReturnStatusNameTextBox.ReadOnlyBackColor = TrafficLightHelper.TrafficLightBGColour(12)
            If .TrafficLightID.HasValue Then
                .TaxReturnStatusNameTextBox.ForeColor = TrafficLightHelper.TrafficLightFGColour(.TrafficLightID.Value)
                .TaxReturnStatusNameTextBox.ReadOnlyBackColor = TrafficLightHelper.TrafficLightBGColour(.TrafficLightID.Value)
            End If
            .TaxReturnStatusNameTextBox.ControlPermissions.ApplyPermissionType()
        End With
    End Sub

    ''' <summary>
    ''' Requires a TaxReturnID and returns False at once without one. The screen is refreshed
    ''' whether or not the procedure succeeded, and the result reports only that procedure's
    ''' success.
    ''' </summary>
    Friend Function CalcTotals() As Boolean
        With _cfg.Fields
            If Not .TaxReturnID.HasValue Then
                MessageBoxHelper.ShowOK("TaxReturnID Is Nothing", False)
                Return False
            End If

            Dim allowContinue As Boolean = True
            Dim callResult As ProcResult

            callResult = RENNONOR.DataLayer.TaxReturn_CalcTotals.Execute(.TaxReturnID, Nothing, False, Nothing)
            If Not callResult.Success Then
                allowContinue = False
                ' Only non-validation failures are logged; validation failures are shown to the
                ' user without logging.
                If callResult.IsNotValidation Then MainForm.LogScreenProcResultError(callResult)
                MessageBoxHelper.ShowOK(callResult.UserErrorMessage(Nothing, Nothing), False)
            End If

            _cfg.Refresh()
            Return allowContinue

        End With

    End Function

    ''' <summary>
    ''' Sends the desired flag from IsCancelled, which must have a value because .Value is read.
    ''' Both procedures run even if the first fails, so a failure in either returns False. The
    ''' screen refreshes once at the end.
    ''' </summary>
    Friend Function Cancel() As Boolean
        With _cfg.Fields
            Dim doContinue As Boolean = True
            Dim callResult As ProcResult

            callResult = RENNONOR.DataLayer.TaxReturn_Cancel.Execute(.TaxReturnID, .IsCancelled.Value, Nothing)
            If Not callResult.Success Then
                doContinue = False
                If callResult.IsNotValidation Then MainForm.LogScreenProcResultError(callResult)
                MessageBoxHelper.ShowOK(callResult.UserErrorMessage(Nothing, Nothing), False)
            End If

            ' Totals are recalculated even after a failed cancel call, so the reloaded screen
            ' shows totals for whatever state was stored.
            callResult = RENNONOR.DataLayer.TaxReturn_CalcTotals.Execute(.TaxReturnID, Nothing, False, Nothing)
            If Not callResult.Success Then
                doContinue = False
                If callResult.IsNotValidation Then MainForm.LogScreenProcResultError(callResult)
                MessageBoxHelper.ShowOK(callResult.UserErrorMessage(Nothing, Nothing), False)
            End If

            _cfg.Refresh()

            Return doContinue

        End With

    End Function

    ''' <summary>
    ''' Mirrors Cancel with IsComplete.Value as the flag, after first requiring a TaxReturnID. A
    ''' failure in either procedure returns False, with one refresh at the end.
    ''' </summary>
    Friend Function Complete() As Boolean
        With _cfg.Fields
            If Not .TaxReturnID.HasValue Then
                MessageBoxHelper.ShowOK("TaxReturnID Is Nothing", False)
                Return False
            End If

            Dim allowContinue As Boolean = True
            Dim callResult As ProcResult

            callResult = RENNONOR.DataLayer.TaxReturn_Complete.Execute(.TaxReturnID, .IsComplete.Value, Nothing)
            If Not callResult.Success Then
                allowContinue = False
                If callResult.IsNotValidation Then MainForm.LogScreenProcResultError(callResult)
                MessageBoxHelper.ShowOK(callResult.UserErrorMessage(Nothing, Nothing), False)
            End If

            callResult = RENNONOR.DataLayer.TaxReturn_CalcTotals.Execute(.TaxReturnID, Nothing, False, Nothing)
            If Not callResult.Success Then
                allowContinue = False
                If callResult.IsNotValidation Then MainForm.LogScreenProcResultError(callResult)
                MessageBoxHelper.ShowOK(callResult.UserErrorMessage(Nothing, Nothing), False)
            End If

            _cfg.Refresh()

            Return allowContinue

        End With

    End Function

    ''' <summary>
    ''' Submits the return in three steps: confirm, recalculate totals, refresh complexity. A No
    ''' answer returns False before anything is changed. If confirm or totals fail, the method
    ''' refreshes and returns at once. A complexity failure still reaches the shared refresh but
    ''' suppresses the success notice.
    ''' </summary>
    Friend Function Confirm() As Boolean
        With _cfg.Fields
            If Not .TaxReturnID.HasValue Then
                MessageBoxHelper.ShowOK("TaxReturnID Is Nothing", False)
                Return False
            End If

            Dim msg As String = "Are you sure you want to Submit this TDO?"
            If Not String.IsNullOrEmpty(msg) Then
                Dim result As DialogResult = MessageBoxHelper.ShowYesNo(msg, False)
                If result = DialogResult.No Then Return False
            End If

            Dim allowContinue As Boolean = True
            Dim callResult As ProcResult

            ' False is passed where ReOpen passes True to the same procedure.
            callResult = RENNONOR.DataLayer.TaxReturn_Confirm.Execute(.TaxReturnID, False, Nothing, Nothing)
            If Not callResult.Success Then
                allowContinue = False
                If callResult.IsNotValidation Then MainForm.LogScreenProcResultError(callResult)
                MessageBoxHelper.ShowOK(callResult.UserErrorMessage(Nothing, Nothing), False)
                _cfg.Refresh()
                Return False
            End If

            callResult = RENNONOR.DataLayer.TaxReturn_CalcTotals.Execute(.TaxReturnID, Nothing, False, Nothing)
            If Not callResult.Success Then
                allowContinue = False
                If callResult.IsNotValidation Then MainForm.LogScreenProcResultError(callResult)
                MessageBoxHelper.ShowOK(callResult.UserErrorMessage(Nothing, Nothing), False)
                _cfg.Refresh()
                Return False
            End If

            callResult = RENNONOR.DataLayer.TaxReturnComplexity_Refresh.Execute(.TaxReturnID, Nothing, Nothing)
            If Not callResult.Success Then
                allowContinue = False
                If callResult.IsNotValidation Then MainForm.LogScreenProcResultError(callResult)
                MessageBoxHelper.ShowOK(callResult.UserErrorMessage(Nothing, Nothing), False)
            End If

            _cfg.Refresh()

            ' The notice is shown only when all three procedures succeeded.
            If allowContinue Then
                MessageBoxHelper.ShowOK("A Data Submission report file will be uploaded to this TDO shortly.", False)
            End If
            Return allowContinue

        End With
    End Function

    ''' <summary>
    ''' Requires the client to have been exported already (IsClientSentToCCH) and returns False
    ''' otherwise. The prompt names the client reference and the return ID from the text box. The
    ''' return is marked first, then the client, both tagged with the current user's ID, and then
    ''' totals are recalculated. Failures in the first two steps refresh and return early.
    ''' </summary>
    Friend Function MarkAsReadyToSendToCCH() As Boolean

        With _cfg.Fields
            If Not .IsClientSentToCCH Then
                MessageBoxHelper.ShowOK("This Client has not yet been exported to CCH", False)
                Return False
            End If

            Dim msg As String = $"Are you sure you want to export these TDO details to CCH?{vbCrLf & vbCrLf}The associated Client with Client ID '{ .ClientRef }' will be updated.{vbCrLf & vbCrLf}The associated Tax Return with Return ID '{ .CCHReturnIDTextBox.Value }' will be updated."
            If Not String.IsNullOrEmpty(msg) Then
                Dim result As DialogResult = MessageBoxHelper.ShowYesNo(msg, False)
                If result = DialogResult.No Then Return False
            End If

            Dim allowContinue As Boolean = True
            Dim callResult As ProcResult

            callResult = RENNONOR.DataLayer.TaxReturn_ReadyToSendToCCH.Execute(.TaxReturnID, Nothing, WFSV.CurrentUser.UserID)
            If Not callResult.Success Then
                allowContinue = False
                If callResult.IsNotValidation Then MainForm.LogScreenProcResultError(callResult)
                MessageBoxHelper.ShowOK(callResult.UserErrorMessage(Nothing, Nothing), False)
                _cfg.Refresh()
                Return False
            End If

            ' Reached only after the return-level call succeeded, so the client is never marked
            ' while the return call is failing.
            callResult = RENNONOR.DataLayer.Client_ReadyToSendToCCH.Execute(.ClientID, WFSV.CurrentUser.UserID)
            If Not callResult.Success Then
                allowContinue = False
                If callResult.IsNotValidation Then MainForm.LogScreenProcResultError(callResult)
                MessageBoxHelper.ShowOK(callResult.UserErrorMessage(Nothing, Nothing), False)
                _cfg.Refresh()
                Return False
            End If

            callResult = RENNONOR.DataLayer.TaxReturn_CalcTotals.Execute(.TaxReturnID, Nothing, False, Nothing)
            If Not callResult.Success Then
                allowContinue = False
                If callResult.IsNotValidation Then MainForm.LogScreenProcResultError(callResult)
                MessageBoxHelper.ShowOK(callResult.UserErrorMessage(Nothing, Nothing), False)
            End If

            _cfg.Refresh()

            ' The queued-export notice appears only when all three calls succeeded.
            If allowContinue Then
                MessageBoxHelper.ShowOK("The TDO Submission Export has been queued for execution. You will receive an email notification on completion.", False)
            End If

            Return allowContinue

        End With

    End Function

    ''' <summary>
    ''' Recomputes complexity through the stored procedure, then runs
    ''' TaxReturnComplexity_PostRefresh from _cfg.CustomMethods. The post-refresh step is skipped if
    ''' the procedure fails. A post-refresh failure returns False, and its message is shown only
    ''' when HasMessage is set. The grid save handler calls this after a partial success.
    ''' </summary>
    Friend Function ProjectComplexity_Refresh() As Boolean
        With _cfg.Fields
            If Not .TaxReturnID.HasValue Then
                MessageBoxHelper.ShowOK("TaxReturnID Is Nothing", False)
                Return False
            End If

            Dim allowContinue As Boolean = True
            Dim callResult As ProcResult

            callResult = RENNONOR.DataLayer.TaxReturnComplexity_Refresh.Execute(.TaxReturnID, Nothing, Nothing)
            If Not callResult.Success Then
                allowContinue = False
                If callResult.IsNotValidation Then MainForm.LogScreenProcResultError(callResult)
                MessageBoxHelper.ShowOK(callResult.UserErrorMessage(Nothing, Nothing), False)
                _cfg.Refresh()
                Return False
            End If

            Dim postRefreshResult As ICustomMethodResult = _cfg.CustomMethods.TaxReturnComplexity_PostRefresh(Nothing, Nothing)
            If Not postRefreshResult.Success Then
                allowContinue = False
                If postRefreshResult.HasMessage Then
                    MessageBoxHelper.ShowOK(postRefreshResult.UserMessage, False)
                End If
            End If

            _cfg.Refresh()
            Return allowContinue
        End With
    End Function

    ''' <summary>
    ''' Reverses a submission by calling TaxReturn_Confirm with True, then recalculates totals and
    ''' refreshes complexity. The early-return rules match Confirm, but no success notice is shown.
    ''' </summary>
    Friend Function ReOpen() As Boolean
        With _cfg.Fields
            Dim msg As String = "Are you sure you wan to Re-Open this TDO?"
            If Not String.IsNullOrEmpty(msg) Then
                Dim result As DialogResult = MessageBoxHelper.ShowYesNo(msg, False)
                If result = DialogResult.No Then Return False
            End If

            Dim allowContinue As Boolean = True
            Dim callResult As ProcResult

            callResult = RENNONOR.DataLayer.TaxReturn_Confirm.Execute(.TaxReturnID, True, Nothing, Nothing)
            If Not callResult.Success Then
                allowContinue = False
                If callResult.IsNotValidation Then MainForm.LogScreenProcResultError(callResult)
                MessageBoxHelper.ShowOK(callResult.UserErrorMessage(Nothing, Nothing), False)
                _cfg.Refresh()
                Return False
            End If

            callResult = RENNONOR.DataLayer.TaxReturn_CalcTotals.Execute(.TaxReturnID, Nothing, False, Nothing)
            If Not callResult.Success Then
                allowContinue = False
                If callResult.IsNotValidation Then MainForm.LogScreenProcResultError(callResult)
                MessageBoxHelper.ShowOK(callResult.UserErrorMessage(Nothing, Nothing), False)
                _cfg.Refresh()
                Return False
            End If

            callResult = RENNONOR.DataLayer.TaxReturnComplexity_Refresh.Execute(.TaxReturnID, Nothing, Nothing)
            If Not callResult.Success Then
                allowContinue = False
                If callResult.IsNotValidation Then MainForm.LogScreenProcResultError(callResult)
                MessageBoxHelper.ShowOK(callResult.UserErrorMessage(Nothing, Nothing), False)
            End If

            _cfg.Refresh()

            Return allowContinue

        End With
    End Function

    ''' <summary>
    ''' After a Yes answer, resets the export status using only the TaxReturnID, then recalculates
    ''' totals. A reset failure refreshes and returns at once; a totals failure still reaches the
    ''' final refresh and returns False.
    ''' </summary>
    Friend Function ResetCCHExportStatus() As Boolean

        With _cfg.Fields
            Dim msg As String = "Are you sure you want to reset the CCH Status?"
            If Not String.IsNullOrEmpty(msg) Then
                Dim result As DialogResult = MessageBoxHelper.ShowYesNo(msg, False)
                If result = DialogResult.No Then Return False
            End If

            Dim allowContinue As Boolean = True
            Dim callResult As ProcResult

            callResult = RENNONOR.DataLayer.TaxReturn_ResetCCHExport.Execute(.TaxReturnID)
            If Not callResult.Success Then
                allowContinue = False
                If callResult.IsNotValidation Then MainForm.LogScreenProcResultError(callResult)
                MessageBoxHelper.ShowOK(callResult.UserErrorMessage(Nothing, Nothing), False)
                _cfg.Refresh()
                Return False
            End If

            callResult = RENNONOR.DataLayer.TaxReturn_CalcTotals.Execute(.TaxReturnID, Nothing, False, Nothing)
            If Not callResult.Success Then
                allowContinue = False
                If callResult.IsNotValidation Then MainForm.LogScreenProcResultError(callResult)
                MessageBoxHelper.ShowOK(callResult.UserErrorMessage(Nothing, Nothing), False)
            End If

            _cfg.Refresh()

            Return allowContinue

        End With
    End Function

End Class
End Namespace
