' Recomputes which controls on the tax return details screen are shown, Hidden or Invisible, using
' a state snapshot from GetState. RefreshState runs in three ordered phases over the controls held
' in _cfg.Fields. First every tab, field and action button has its permission state reset. Then
' rule lines assign a StatePermissionType from flags on the snapshot. Finally ApplyPermissionType
' pushes each control's resulting state to the screen, and when a rule hides the selected tab the
' tab set is asked to select its default tab. Failures go to _cfg.SetAbortAndClose, and the
' Finally block escalates to MainForm.ScreenCriticalError whenever the abort flag is set.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Screens.CacheManager
Imports RalnoRo.WinForms.Screens.NavigationRoutines
Imports TELRAREL.Common
Imports TELRAREL.Common.Files.Managers
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Use_Statements

Namespace TaxReturn.Details
Partial Public Class BusinessLogic


    ''' <summary>
    ''' Rebuilds the permission state from scratch on every call. Because each control is reset
    ''' before the rules run, a control hidden by an earlier refresh returns to its reset state once
    ''' none of its conditions hold. Rules only ever assign Hidden or Invisible, never a visible
    ''' type, so a control whose conditions are all false keeps whatever ResetState restored. When
    ''' several rules target the same control, the last matching assignment wins. That only changes
    ''' the outcome for controls that can receive both Hidden and Invisible.
    ''' </summary>
    Public Sub RefreshState()
        Try
            ' Returns without touching any control while a tab filter refresh is running, so no
            ' snapshot is taken and nothing is reset. The Exit Sub still passes through the
            ' Finally block, so an abort flag that was already set is still escalated.
            If _cfg.IsScreenTabFilterRefreshInProgress Then Exit Sub


            With _cfg.Fields

                ' Takes the snapshot once and stores it in _currentState, and every rule below
                ' reads this one object rather than asking for state again per rule.
                _currentState = GetState()

                ' All five tabs are reset unconditionally, so the tab rules later in the method
                ' start from the restored state whichever tab is selected.
                .MainTab.ControlPermissions.ResetState()
                .FilingTab.ControlPermissions.ResetState()
                .TaxReturnComplexityTab.ControlPermissions.ResetState()
                .CCHExportErrorTab.ControlPermissions.ResetState()
                .TaxReturn_WinScreenTab.ControlPermissions.ResetState()

                ' Tab - MainTab''''''''''''''''''''''''''''''''''''''''

                If .Tabs.SelectedTab = .MainTab.Name Then .MainTab.ControlPermissions.ResetState()

                ' Save buttons are reset only for the tab that is currently selected. The save
                ' buttons of the other tabs are neither reset here nor applied at the end, so
                ' their state is left as it was. The selected-tab reset just above repeats the
                ' unconditional reset done at the start of the block.
                If .Tabs.SelectedTab = .MainTab.Name Then .MainSaveButton.ControlPermissions.ResetState()

                ' Tab - Filing'''''''''''''''''''''''''''''''''''''''

                If .Tabs.SelectedTab = .FilingTab.Name Then .FilingTab.ControlPermissions.ResetState()

                ' The Filing save button follows the same rule and is reset only while the Filing
                ' tab is the selected one.
                If .Tabs.SelectedTab = .FilingTab.Name Then .FilingSaveButton.ControlPermissions.ResetState()

                ' Tab - Tax Return Complexity'''''''''''''''''''''''''''''''''''

                If .Tabs.SelectedTab = .TaxReturnComplexityTab.Name Then .TaxReturnComplexityTab.ControlPermissions.ResetState()

                ' The complexity tab follows the same pattern, and its save button is reset only
                ' when this tab is selected.
                If .Tabs.SelectedTab = .TaxReturnComplexityTab.Name Then .TaxReturnComplexitySaveButton.ControlPermissions.ResetState()

                ' Tab - CCH Export Error''''''''''''''''''''''''''''''''''''''

                If .Tabs.SelectedTab = .CCHExportErrorTab.Name Then .CCHExportErrorTab.ControlPermissions.ResetState()

                ' Tab - Win Screen''''''''''''''''''''''''''''''''''''''''

                If .Tabs.SelectedTab = .TaxReturn_WinScreenTab.Name Then .TaxReturn_WinScreenTab.ControlPermissions.ResetState()

                ' Fields'''''''''''''''''''''''''''''''''''''''''''''''''''''''

                .CCHReturnVersionTextBox.ControlPermissions.ResetState()

                ' Each field that has a visibility rule below is reset first, so a field made
                ' Invisible by an earlier state, such as a quantity box whose answer was not Yes,
                ' comes back once its condition clears.
                .FFEligibilityReviewStatusIDComboBox.ControlPermissions.ResetState()

                .FrontLoaderUIDComboBox.ControlPermissions.ResetState()

                .FrontLoadReviewStatusIDComboBox.ControlPermissions.ResetState()

                .MissingInfoNotesTextBox.ControlPermissions.ResetState()

                .TaxReturnNotesTextBox.ControlPermissions.ResetState()

                .CapitalGainQtyTextBox.ControlPermissions.ResetState()

                .FBARQtyTextBox.ControlPermissions.ResetState()

                .Form3520QtyTextBox.ControlPermissions.ResetState()

                .Form5471QtyTextBox.ControlPermissions.ResetState()

                .Form8621QtyTextBox.ControlPermissions.ResetState()

                .Form8858QtyTextBox.ControlPermissions.ResetState()

                .Form8865QtyTextBox.ControlPermissions.ResetState()

                .Form8938QtyTextBox.ControlPermissions.ResetState()

                .RentalPropertyQtyTextBox.ControlPermissions.ResetState()

                .SelfEmploymentQtyTextBox.ControlPermissions.ResetState()

                .SpouseForeignTaxStatusIDComboBox.ControlPermissions.ResetState()

                .SpouseResidenceStatusIDComboBox.ControlPermissions.ResetState()

                ' Action Buttons''''''''''''''''''''''''''''''''''''''''''

                .DeleteButton.ControlPermissions.ResetState()

                ' Action buttons are reset here and decided by the per-action rules near the end.
                ' The reset must come before those rules, otherwise a Hidden left over from a
                ' previous call would survive.
                .ConfirmButton.ControlPermissions.ResetState()

                .CompleteButton.ControlPermissions.ResetState()

                .CancelTaxReturnButton.ControlPermissions.ResetState()

                .EditTaxReturnFileButton.ControlPermissions.ResetState()

                .ViewChangeLogButton.ControlPermissions.ResetState()

                .ViewProjectButton.ControlPermissions.ResetState()

                .ExportFrontloadChecklistButton.ControlPermissions.ResetState()

                .Main_MarkAsReadyToSendToCCHButton.ControlPermissions.ResetState()

                .Main_ResetCCHExportStatusButton.ControlPermissions.ResetState()

                .TaxReturnComplexity_TaxReturnComplexity_RefreshButton.ControlPermissions.ResetState()

                ' Rules - CCHReturnVersionTextBox'''''''''''''''''''''''''''''''''''''''''''

                If _currentState.IsNotValidNationality Then .CCHReturnVersionTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.Invisible

                ' The version text box becomes Invisible when any one of four flags is true:
                ' invalid nationality, cancelled, open or proforma pending. The separate If lines
                ' act as a logical OR because each one writes the same value.
                If _currentState.TaxReturnStatusID_IsCancelled Then .CCHReturnVersionTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.Invisible

                If _currentState.TaxReturnStatusID_IsOpen Then .CCHReturnVersionTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.Invisible

                If _currentState.TaxReturnStatusID_IsProformaPending Then .CCHReturnVersionTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.Invisible

                ' Rules - FFEligibilityReviewStatusIDComboBox'''''''''''''''''''''''''''''''''''''''''''

                If _currentState.IsNotValidNationality Then .FFEligibilityReviewStatusIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Invisible

                ' The same four conditions are repeated for each of the six fields in this group,
                ' so adding a status to the rule means editing every group.
                If _currentState.TaxReturnStatusID_IsCancelled Then .FFEligibilityReviewStatusIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Invisible

                If _currentState.TaxReturnStatusID_IsOpen Then .FFEligibilityReviewStatusIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Invisible

                If _currentState.TaxReturnStatusID_IsProformaPending Then .FFEligibilityReviewStatusIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Invisible

                ' Rules - FrontLoaderUIDComboBox'''''''''''''''''''''''''''''''''''''''''''

                If _currentState.IsNotValidNationality Then .FrontLoaderUIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Invisible

                ' Front loader selection uses the identical four-condition rule.
                If _currentState.TaxReturnStatusID_IsCancelled Then .FrontLoaderUIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Invisible

                If _currentState.TaxReturnStatusID_IsOpen Then .FrontLoaderUIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Invisible

                If _currentState.TaxReturnStatusID_IsProformaPending Then .FrontLoaderUIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Invisible

                ' Rules - FrontLoadReviewStatusIDComboBox'''''''''''''''''''''''''''''''''''''''''''

                If _currentState.IsNotValidNationality Then .FrontLoadReviewStatusIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Invisible

                ' The front load review status box uses the same four conditions.
                If _currentState.TaxReturnStatusID_IsCancelled Then .FrontLoadReviewStatusIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Invisible

                If _currentState.TaxReturnStatusID_IsOpen Then .FrontLoadReviewStatusIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Invisible

                If _currentState.TaxReturnStatusID_IsProformaPending Then .FrontLoadReviewStatusIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Invisible

                ' Rules - MissingInfoNotesTextBox''''''''''''''''''''''''''''''''''

                If _currentState.IsNotValidNationality Then .MissingInfoNotesTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.Invisible

                ' Missing info notes follow the same four-condition rule as the other fields in
                ' this group.
                If _currentState.TaxReturnStatusID_IsCancelled Then .MissingInfoNotesTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.Invisible

                If _currentState.TaxReturnStatusID_IsOpen Then .MissingInfoNotesTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.Invisible

                If _currentState.TaxReturnStatusID_IsProformaPending Then .MissingInfoNotesTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.Invisible

                ' Rules - TaxReturnNotesTextBox''''''''''''''''''''''''''''''''''

                If _currentState.IsNotValidNationality Then .TaxReturnNotesTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.Invisible

                ' Tax return notes are the last field sharing the four-condition rule. The
                ' quantity boxes after it each depend on a single answer flag instead.
                If _currentState.TaxReturnStatusID_IsCancelled Then .TaxReturnNotesTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.Invisible

                If _currentState.TaxReturnStatusID_IsOpen Then .TaxReturnNotesTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.Invisible

                If _currentState.TaxReturnStatusID_IsProformaPending Then .TaxReturnNotesTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.Invisible

                ' Rules - CapitalGainQtyTextBox''''''''''''''''''''''''''''''''''''''

                If _currentState.CapitalGainYNAnswerID_IsNotYes Then .CapitalGainQtyTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.Invisible

                ' Rules - FBARQtyTextBox''''''''''''''''''''''''''''''''''''''

                If _currentState.FBARYNAnswerID_IsNotYes Then .FBARQtyTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.Invisible

                ' Rules - Form3520QtyTextBox''''''''''''''''''''''''''''''''''''''

                If _currentState.Form3520YNAnswerID_IsNotYes Then .Form3520QtyTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.Invisible

                ' Rules - Form5471QtyTextBox''''''''''''''''''''''''''''''''''''''

                If _currentState.Form5471YNAnswerID_IsNotYes Then .Form5471QtyTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.Invisible

                ' Rules - Form8621QtyTextBox''''''''''''''''''''''''''''''''''''''

                If _currentState.Form8621YNAnswerID_IsNotYes Then .Form8621QtyTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.Invisible

                ' Rules - Form8858QtyTextBox''''''''''''''''''''''''''''''''''''''

                If _currentState.Form8858YNAnswerID_IsNotYes Then .Form8858QtyTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.Invisible

                ' Rules - Form8865QtyTextBox''''''''''''''''''''''''''''''''''''''

                If _currentState.Form8865YNAnswerID_IsNotYes Then .Form8865QtyTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.Invisible

                ' Rules - Form8938QtyTextBox''''''''''''''''''''''''''''''''''''''

                If _currentState.Form8938YNAnswerID_IsNotYes Then .Form8938QtyTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.Invisible

                ' Rules - RentalPropertyQtyTextBox''''''''''''''''''''''''''''''''''''''

                If _currentState.RentalPropertyYNAnswerID_IsNotYes Then .RentalPropertyQtyTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.Invisible

                ' Rules - SelfEmploymentQtyTextBox''''''''''''''''''''''''''''''''''''''

                If _currentState.SelfEmploymentYNAnswerID_IsNotYes Then .SelfEmploymentQtyTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.Invisible

                ' Rules - SpouseForeignTaxStatusIDComboBox'''''''''''''''''''''''''''''''''''''''''''

                If _currentState.FilingStatusIDComboBox_IsNotMarriedFilingJointly Then .SpouseForeignTaxStatusIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Invisible

                ' Rules - SpouseResidenceStatusIDComboBox'''''''''''''''''''''''''''''''''''''''''''

                If _currentState.FilingStatusIDComboBox_IsNotMarriedFilingJointly Then .SpouseResidenceStatusIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Invisible

                ' Tabs - per action''''''''''''''''''''''''

                If _currentState.Add Then

                    ' In Add mode the Filing tab is Hidden. The same Add flag also hides the
                    ' complexity, export error and win screen tabs in the blocks that follow, so
                    ' MainTab is the only tab the Add flag leaves untouched.
                    .FilingTab.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

                    ' If the selected tab is the one just hidden, SelectDefaultTab moves the
                    ' selection. The False argument is passed as is, and its meaning is defined by
                    ' the tab set.
                    If .Tabs.SelectedTab = .FilingTab.Name Then .Tabs.SelectDefaultTab(False)

                    ' This check reads SelectedTab again after SelectDefaultTab, so the save
                    ' button is hidden only when the selection did not move away. If the default
                    ' tab was selected, the Filing save button is left untouched.
                    If .Tabs.SelectedTab = .FilingTab.Name Then .FilingSaveButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

                End If


                If _currentState.Add Then

                    ' Add mode hides the complexity tab as well, using the same three-step pattern
                    ' as the Filing tab.
                    .TaxReturnComplexityTab.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

                    ' The selection is moved only when the complexity tab is the one currently
                    ' selected.
                    If .Tabs.SelectedTab = .TaxReturnComplexityTab.Name Then .Tabs.SelectDefaultTab(False)

                    ' As with the Filing tab, the save button rule fires only when the selection
                    ' is still on this tab after the default tab request.
                    If .Tabs.SelectedTab = .TaxReturnComplexityTab.Name Then .TaxReturnComplexitySaveButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

                End If


                If _currentState.Add Then

                    ' The export error tab has no save button, so its Add block only hides the tab
                    ' and moves the selection.
                    .CCHExportErrorTab.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

                    ' Moving the selection here keeps the export error tab from staying selected
                    ' while Hidden.
                    If .Tabs.SelectedTab = .CCHExportErrorTab.Name Then .Tabs.SelectDefaultTab(False)

                End If


                If _currentState.Add Then

                    ' The win screen tab is handled the same way, with no save button to hide.
                    .TaxReturn_WinScreenTab.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

                    ' This is the last Add-mode tab rule; after it, every tab except MainTab is
                    ' Hidden for an Add snapshot.
                    If .Tabs.SelectedTab = .TaxReturn_WinScreenTab.Name Then .Tabs.SelectDefaultTab(False)

                End If


                If _currentState.CCHExportStatusID_HasNoError Then

                    ' The export error tab is also Hidden when the export status reports no error.
                    ' This rule and the Add rule write the same value, so their order has no
                    ' effect on the result.
                    .CCHExportErrorTab.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

                    ' The selection is moved here as well, so a snapshot without an export error
                    ' never ends with the export error tab selected.
                    If .Tabs.SelectedTab = .CCHExportErrorTab.Name Then .Tabs.SelectDefaultTab(False)

                End If


                If _currentState.IsNotValidNationality Then

                    ' An invalid nationality makes the main tab Invisible rather than Hidden.
                    ' Unlike the Hidden tab blocks, no default-tab selection is requested, so the
                    ' selection may stay on the main tab.
                    .MainTab.ControlPermissions.StatePermissionType = Security.PermissionType.Invisible

                    ' The main save button follows the tab only when the main tab is selected.
                    ' With another tab selected it keeps its earlier state.
                    If .Tabs.SelectedTab = .MainTab.Name Then .MainSaveButton.ControlPermissions.StatePermissionType = Security.PermissionType.Invisible

                End If


                If _currentState.TaxReturnStatusID_IsCancelled Then

                    ' A cancelled return hides the complexity tab, moving the selection away from
                    ' it when needed.
                    .TaxReturnComplexityTab.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

                    ' The selection moves only if the complexity tab was the selected tab when
                    ' this rule ran.
                    If .Tabs.SelectedTab = .TaxReturnComplexityTab.Name Then .Tabs.SelectDefaultTab(False)

                    If .Tabs.SelectedTab = .TaxReturnComplexityTab.Name Then .TaxReturnComplexitySaveButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

                End If


                If _currentState.TaxReturnStatusID_IsCancelled Then

                    ' A cancelled return also makes the main tab Invisible, matching the
                    ' invalid-nationality rule above.
                    .MainTab.ControlPermissions.StatePermissionType = Security.PermissionType.Invisible

                    If .Tabs.SelectedTab = .MainTab.Name Then .MainSaveButton.ControlPermissions.StatePermissionType = Security.PermissionType.Invisible

                End If


                If _currentState.TaxReturnStatusID_IsComplete Then

                    ' A complete return makes the complexity tab Invisible instead of Hidden. The
                    ' Rejected block below writes Hidden later, so a snapshot with both Complete
                    ' and Rejected true ends with Hidden, because the last assignment wins.
                    .TaxReturnComplexityTab.ControlPermissions.StatePermissionType = Security.PermissionType.Invisible

                    ' No SelectDefaultTab call comes before this line. When the complexity tab is
                    ' selected, its save button is therefore always made Invisible along with it.
                    If .Tabs.SelectedTab = .TaxReturnComplexityTab.Name Then .TaxReturnComplexitySaveButton.ControlPermissions.StatePermissionType = Security.PermissionType.Invisible

                End If


                If _currentState.TaxReturnStatusID_IsOpen Then

                    ' An open return hides the Filing tab. Through the next two blocks it also
                    ' hides the complexity tab and makes the main tab Invisible.
                    .FilingTab.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

                    If .Tabs.SelectedTab = .FilingTab.Name Then .Tabs.SelectDefaultTab(False)

                    ' The Filing save button is hidden only if the default tab request left the
                    ' selection on Filing.
                    If .Tabs.SelectedTab = .FilingTab.Name Then .FilingSaveButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

                End If


                If _currentState.TaxReturnStatusID_IsOpen Then

                    ' The open status hides the complexity tab with the same select-then-hide
                    ' pattern.
                    .TaxReturnComplexityTab.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

                    If .Tabs.SelectedTab = .TaxReturnComplexityTab.Name Then .Tabs.SelectDefaultTab(False)

                    ' The save button rule reads SelectedTab again, so it is skipped when the
                    ' selection has just moved.
                    If .Tabs.SelectedTab = .TaxReturnComplexityTab.Name Then .TaxReturnComplexitySaveButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

                End If


                If _currentState.TaxReturnStatusID_IsOpen Then

                    ' Open, like cancelled and invalid nationality, sets the main tab to
                    ' Invisible. Every main tab rule writes Invisible, so their order does not
                    ' matter.
                    .MainTab.ControlPermissions.StatePermissionType = Security.PermissionType.Invisible

                    If .Tabs.SelectedTab = .MainTab.Name Then .MainSaveButton.ControlPermissions.StatePermissionType = Security.PermissionType.Invisible

                End If


                If _currentState.TaxReturnStatusID_IsProformaPending Then

                    ' Proforma pending repeats the three rules of the open status: the Filing and
                    ' complexity tabs become Hidden and the main tab becomes Invisible.
                    .FilingTab.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

                    If .Tabs.SelectedTab = .FilingTab.Name Then .Tabs.SelectDefaultTab(False)

                    If .Tabs.SelectedTab = .FilingTab.Name Then .FilingSaveButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

                End If


                If _currentState.TaxReturnStatusID_IsProformaPending Then

                    ' The complexity tab is Hidden for proforma pending, just as for open.
                    .TaxReturnComplexityTab.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

                    If .Tabs.SelectedTab = .TaxReturnComplexityTab.Name Then .Tabs.SelectDefaultTab(False)

                    If .Tabs.SelectedTab = .TaxReturnComplexityTab.Name Then .TaxReturnComplexitySaveButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

                End If


                If _currentState.TaxReturnStatusID_IsProformaPending Then

                    ' The main tab is made Invisible for proforma pending, the fourth condition
                    ' that does so.
                    .MainTab.ControlPermissions.StatePermissionType = Security.PermissionType.Invisible

                    If .Tabs.SelectedTab = .MainTab.Name Then .MainSaveButton.ControlPermissions.StatePermissionType = Security.PermissionType.Invisible

                End If


                If _currentState.TaxReturnStatusID_IsRejected Then

                    ' Rejected hides the complexity tab. As the last rule touching that tab, it
                    ' decides the final value whenever it applies, overriding the Invisible set
                    ' for a complete return.
                    .TaxReturnComplexityTab.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

                    If .Tabs.SelectedTab = .TaxReturnComplexityTab.Name Then .Tabs.SelectDefaultTab(False)

                    ' The save button is hidden only when the selection is still on the complexity
                    ' tab after the default tab request.
                    If .Tabs.SelectedTab = .TaxReturnComplexityTab.Name Then .TaxReturnComplexitySaveButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

                End If


                ' Actions - per action'''''''''''''''''''''''''''''''''''''''

                If _currentState.Add Then .DeleteButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

                ' The delete button is Hidden when any of its flags is true: Add mode, four export
                ' status flags or six return status flags. Cancelled, open and proforma pending
                ' are not among them, so for those statuses the button keeps its reset state
                ' unless another flag applies.
                If _currentState.CCHExportStatusID_IsExportFailed Then .DeleteButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

                If _currentState.CCHExportStatusID_IsExportSuccess Then .DeleteButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

                If _currentState.CCHExportStatusID_IsExportWithWarning Then .DeleteButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

                If _currentState.CCHExportStatusID_IsReadyToSendToCCH Then .DeleteButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

                If _currentState.TaxReturnStatusID_IsComplete Then .DeleteButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

                If _currentState.TaxReturnStatusID_IsFFEligibilityReview Then .DeleteButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

                If _currentState.TaxReturnStatusID_IsFrontLoadReviewPassed Then .DeleteButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

                If _currentState.TaxReturnStatusID_IsFrontLoadReviewRequired Then .DeleteButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

                If _currentState.TaxReturnStatusID_IsInFrontLoadReview Then .DeleteButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

                If _currentState.TaxReturnStatusID_IsRejected Then .DeleteButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

                ' The confirm button has its own list of eleven hiding flags. It includes Add, the
                ' same four export status flags as the delete button, and the cancelled, complete,
                ' passed, in-review and rejected statuses.
                If _currentState.Add Then .ConfirmButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

                If _currentState.CCHExportStatusID_IsExportFailed Then .ConfirmButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

                If _currentState.CCHExportStatusID_IsExportSuccess Then .ConfirmButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

                If _currentState.CCHExportStatusID_IsExportWithWarning Then .ConfirmButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

                If _currentState.CCHExportStatusID_IsReadyToSendToCCH Then .ConfirmButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

                ' The confirm button is also hidden when the snapshot reports no marital status.
                ' No other rule in this method uses that flag.
                If _currentState.HasNoMaritalStatus Then .ConfirmButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

                If _currentState.TaxReturnStatusID_IsCancelled Then .ConfirmButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

                If _currentState.TaxReturnStatusID_IsComplete Then .ConfirmButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

                If _currentState.TaxReturnStatusID_IsFrontLoadReviewPassed Then .ConfirmButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

                If _currentState.TaxReturnStatusID_IsInFrontLoadReview Then .ConfirmButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

                If _currentState.TaxReturnStatusID_IsRejected Then .ConfirmButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

                ' The complete button is hidden by Add and by seven status flags. Complete is not
                ' one of them, so on a completed return the button keeps its reset state unless
                ' another flag applies.
                If _currentState.Add Then .CompleteButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

                If _currentState.TaxReturnStatusID_IsCancelled Then .CompleteButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

                If _currentState.TaxReturnStatusID_IsFFEligibilityReview Then .CompleteButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

                If _currentState.TaxReturnStatusID_IsFrontLoadReviewRequired Then .CompleteButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

                If _currentState.TaxReturnStatusID_IsInFrontLoadReview Then .CompleteButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

                If _currentState.TaxReturnStatusID_IsOpen Then .CompleteButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

                If _currentState.TaxReturnStatusID_IsProformaPending Then .CompleteButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

                If _currentState.TaxReturnStatusID_IsRejected Then .CompleteButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

                ' The cancel button has only two hiding conditions: Add mode and a completed
                ' return.
                If _currentState.Add Then .CancelTaxReturnButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

                If _currentState.TaxReturnStatusID_IsComplete Then .CancelTaxReturnButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

                ' The edit file, change log and project buttons depend only on the Add flag.
                If _currentState.Add Then .EditTaxReturnFileButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

                If _currentState.Add Then .ViewChangeLogButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

                If _currentState.Add Then .ViewProjectButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

                If _currentState.Add Then .ExportFrontloadChecklistButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

                ' The checklist export button is hidden in Add mode and for cancelled, open and
                ' proforma pending returns.
                If _currentState.TaxReturnStatusID_IsCancelled Then .ExportFrontloadChecklistButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

                If _currentState.TaxReturnStatusID_IsOpen Then .ExportFrontloadChecklistButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

                If _currentState.TaxReturnStatusID_IsProformaPending Then .ExportFrontloadChecklistButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

                ' Mark as ready to send has nine hiding conditions: Add, three export status
                ' flags, invalid nationality and four return statuses. ExportFailed is not among
                ' them, so a failed export leaves the button in its reset state when no other flag
                ' applies.
                If _currentState.Add Then .Main_MarkAsReadyToSendToCCHButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

                If _currentState.CCHExportStatusID_IsExportSuccess Then .Main_MarkAsReadyToSendToCCHButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

                If _currentState.CCHExportStatusID_IsExportWithWarning Then .Main_MarkAsReadyToSendToCCHButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

                If _currentState.CCHExportStatusID_IsReadyToSendToCCH Then .Main_MarkAsReadyToSendToCCHButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

                If _currentState.IsNotValidNationality Then .Main_MarkAsReadyToSendToCCHButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

                If _currentState.TaxReturnStatusID_IsCancelled Then .Main_MarkAsReadyToSendToCCHButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

                If _currentState.TaxReturnStatusID_IsComplete Then .Main_MarkAsReadyToSendToCCHButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

                If _currentState.TaxReturnStatusID_IsOpen Then .Main_MarkAsReadyToSendToCCHButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

                If _currentState.TaxReturnStatusID_IsProformaPending Then .Main_MarkAsReadyToSendToCCHButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

                If _currentState.IsNotValidNationality Then .Main_ResetCCHExportStatusButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

                ' The reset export status button is hidden through the negated all-export-success
                ' flag. It is also hidden for invalid nationality and for the cancelled, complete,
                ' open and proforma pending statuses, so it can appear only when every export
                ' succeeded.
                If _currentState.NotCCHExportStatusID_IsAllExportSuccess Then .Main_ResetCCHExportStatusButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

                If _currentState.TaxReturnStatusID_IsCancelled Then .Main_ResetCCHExportStatusButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

                If _currentState.TaxReturnStatusID_IsComplete Then .Main_ResetCCHExportStatusButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

                If _currentState.TaxReturnStatusID_IsOpen Then .Main_ResetCCHExportStatusButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

                If _currentState.TaxReturnStatusID_IsProformaPending Then .Main_ResetCCHExportStatusButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

                ' The complexity refresh button has a single rule: it is hidden on a completed
                ' return.
                If _currentState.TaxReturnStatusID_IsComplete Then .TaxReturnComplexity_TaxReturnComplexity_RefreshButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

                ' Set all

                .CCHReturnVersionTextBox.ControlPermissions.ApplyPermissionType()

                ' The apply phase must follow every rule above, because ApplyPermissionType pushes
                ' the state chosen so far to the control. A rule moved below its control's apply
                ' line would not be reflected by this call's apply.
                .FFEligibilityReviewStatusIDComboBox.ControlPermissions.ApplyPermissionType()

                .FrontLoaderUIDComboBox.ControlPermissions.ApplyPermissionType()

                .FrontLoadReviewStatusIDComboBox.ControlPermissions.ApplyPermissionType()

                .MissingInfoNotesTextBox.ControlPermissions.ApplyPermissionType()

                .TaxReturnNotesTextBox.ControlPermissions.ApplyPermissionType()

                .CapitalGainQtyTextBox.ControlPermissions.ApplyPermissionType()

                .FBARQtyTextBox.ControlPermissions.ApplyPermissionType()

                .Form3520QtyTextBox.ControlPermissions.ApplyPermissionType()

                .Form5471QtyTextBox.ControlPermissions.ApplyPermissionType()

                .Form8621QtyTextBox.ControlPermissions.ApplyPermissionType()

                .Form8858QtyTextBox.ControlPermissions.ApplyPermissionType()

                .Form8865QtyTextBox.ControlPermissions.ApplyPermissionType()

                .Form8938QtyTextBox.ControlPermissions.ApplyPermissionType()

                .RentalPropertyQtyTextBox.ControlPermissions.ApplyPermissionType()

                .SelfEmploymentQtyTextBox.ControlPermissions.ApplyPermissionType()

                .SpouseForeignTaxStatusIDComboBox.ControlPermissions.ApplyPermissionType()

                .SpouseResidenceStatusIDComboBox.ControlPermissions.ApplyPermissionType()

                ' Action buttons are applied in the same order in which they were reset, each one
                ' once.
                .DeleteButton.ControlPermissions.ApplyPermissionType()

                .ConfirmButton.ControlPermissions.ApplyPermissionType()

                .CompleteButton.ControlPermissions.ApplyPermissionType()

                .CancelTaxReturnButton.ControlPermissions.ApplyPermissionType()

                .EditTaxReturnFileButton.ControlPermissions.ApplyPermissionType()

                .ViewChangeLogButton.ControlPermissions.ApplyPermissionType()

                .ViewProjectButton.ControlPermissions.ApplyPermissionType()

                .ExportFrontloadChecklistButton.ControlPermissions.ApplyPermissionType()

                .Main_MarkAsReadyToSendToCCHButton.ControlPermissions.ApplyPermissionType()

                .Main_ResetCCHExportStatusButton.ControlPermissions.ApplyPermissionType()

                ' This is the last field or button applied before the tab passes.
                .TaxReturnComplexity_TaxReturnComplexity_RefreshButton.ControlPermissions.ApplyPermissionType()


                ' Tabs - All

                .MainTab.ControlPermissions.ApplyPermissionType()

                ' All tabs are applied after their rules, including any tab that SelectDefaultTab
                ' may have switched to.
                .FilingTab.ControlPermissions.ApplyPermissionType()

                .TaxReturnComplexityTab.ControlPermissions.ApplyPermissionType()

                .CCHExportErrorTab.ControlPermissions.ApplyPermissionType()

                .TaxReturn_WinScreenTab.ControlPermissions.ApplyPermissionType()

                ' Tabs - Current

                If .Tabs.SelectedTab = .MainTab.Name Then .MainTab.ControlPermissions.ApplyPermissionType()

                ' The selected tab is applied a second time here, followed by its save button.
                ' This is the only place where save buttons receive their computed state.
                If .Tabs.SelectedTab = .MainTab.Name Then .MainSaveButton.ControlPermissions.ApplyPermissionType()

                If .Tabs.SelectedTab = .FilingTab.Name Then .FilingTab.ControlPermissions.ApplyPermissionType()

                If .Tabs.SelectedTab = .FilingTab.Name Then .FilingSaveButton.ControlPermissions.ApplyPermissionType()

                If .Tabs.SelectedTab = .TaxReturnComplexityTab.Name Then .TaxReturnComplexityTab.ControlPermissions.ApplyPermissionType()

                If .Tabs.SelectedTab = .TaxReturnComplexityTab.Name Then .TaxReturnComplexitySaveButton.ControlPermissions.ApplyPermissionType()

                If .Tabs.SelectedTab = .CCHExportErrorTab.Name Then .CCHExportErrorTab.ControlPermissions.ApplyPermissionType()

                ' SelectedTab is read fresh on each of these lines, so after a SelectDefaultTab
                ' call the tab chosen by default is the one that gets the extra apply.
                If .Tabs.SelectedTab = .TaxReturn_WinScreenTab.Name Then .TaxReturn_WinScreenTab.ControlPermissions.ApplyPermissionType()


            End With


        Catch ex As ScreenDataException
            ' A ScreenDataException carries its own message, parameter text and user error
            ' message. All of them are forwarded to SetAbortAndClose, together with the location
            ' arguments and the method name.
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, , "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn\TaxReturn.Details\BusinessLogic.vb", "RefreshState")
        Catch ex As Exception
            ' Any other exception is forwarded with the optional text arguments left empty, so
            ' only the exception object and the location are supplied.
            _cfg.SetAbortAndClose(ex,,,, , "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn\TaxReturn.Details\BusinessLogic.vb", "RefreshState")
        Finally
            ' Runs on every exit path, including the early Exit Sub and both catch branches. It
            ' escalates to MainForm.ScreenCriticalError whenever _cfg reports the abort flag,
            ' whether that flag was set by these handlers or before the call.
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try


    End Sub


End Class
End Namespace
