' Connects the tax return details screen's controls to their handlers. The constructor takes one
' Configuration, reads its Fields (the controls) and its BusinessLogic (the handler object), and
' subscribes a BusinessLogic method to each control event. After construction the Controller holds
' no state of its own. All reaction to tabs, buttons, grids and edited fields happens inside
' BusinessLogic; this class only decides which event reaches which method. Each AddHandler adds a
' subscription rather than replacing one, so building a second Controller over the same
' Configuration would make every handler run twice per event.
Imports RalnoRo

Namespace TaxReturn.Details
Public Class Controller
    ''' <summary>
    ''' Each subscription is a delegate bound to the BusinessLogic instance, so the controls in
    ''' Fields keep that instance reachable while they live. Nothing here refers back to the
    ''' Controller, so it does not need to be kept after construction.
    ''' </summary>
    Sub New(ByVal config As Configuration)
        ' Fields and BusinessLogic must both be set before New runs, because every line below
        ' dereferences them straight away and would throw on Nothing.
        With config
            AddHandler .Fields.Tabs.TabChanged, AddressOf .BusinessLogic.TabChanged
            ' The main, filing and complexity areas each have their own save button wired to a
            ' separate save handler, so saving one area runs different logic from saving another.
            AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
            AddHandler .Fields.FilingSaveButton.Click, AddressOf .BusinessLogic.FilingSaveButton_Click
            AddHandler .Fields.TaxReturnComplexitySaveButton.Click, AddressOf .BusinessLogic.TaxReturnComplexitySaveButton_Click
            ' All three cancel buttons share the one CancelButton_Click handler. The sender
            ' argument is the only thing that tells it which area's button was pressed, so cancel
            ' behavior that differs by area would have to read sender or split the handler.
            AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
            AddHandler .Fields.FilingCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
            AddHandler .Fields.TaxReturnComplexityCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
            AddHandler .Fields.DeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click
            AddHandler .Fields.ConfirmButton.Click, AddressOf .BusinessLogic.ConfirmButton_Click
            AddHandler .Fields.CompleteButton.Click, AddressOf .BusinessLogic.CompleteButton_Click
            ' CancelTaxReturnButton is a different control from the three area cancel buttons and
            ' goes to its own handler, not to CancelButton_Click.
            AddHandler .Fields.CancelTaxReturnButton.Click, AddressOf .BusinessLogic.CancelTaxReturnButton_Click
            ' Visual Basic resolves identifiers without regard to case, so these all-capitals
            ' targets bind to the BusinessLogic methods whatever casing those methods are declared
            ' with.
            AddHandler .Fields.EditTaxReturnFileButton.Click, AddressOf .BusinessLogic.EDITTAXRETURNFILEBUTTON_Click
            AddHandler .Fields.ViewChangeLogButton.Click, AddressOf .BusinessLogic.VIEWCHANGELOGBUTTON_Click
            AddHandler .Fields.ViewProjectButton.Click, AddressOf .BusinessLogic.VIEWPROJECTBUTTON_Click
            AddHandler .Fields.ExportFrontloadChecklistButton.Click, AddressOf .BusinessLogic.ExportFrontloadChecklistButton_Click
            ' Marking as ready to send and resetting the export status are wired to two
            ' independent handlers, so each has its own code path in BusinessLogic.
            AddHandler .Fields.Main_MarkAsReadyToSendToCCHButton.Click, AddressOf .BusinessLogic.Main_MarkAsReadyToSendToCCHButton_Click
            AddHandler .Fields.Main_EditClientButton.Click, AddressOf .BusinessLogic.MAIN_EDITCLIENTBUTTON_Click
            AddHandler .Fields.Main_ResetCCHExportStatusButton.Click, AddressOf .BusinessLogic.Main_ResetCCHExportStatusButton_Click
            AddHandler .Fields.TaxReturnComplexity_TaxReturnComplexity_RefreshButton.Click, AddressOf .BusinessLogic.TaxReturnComplexity_TaxReturnComplexity_RefreshButton_Click
            ' The complexity grid gets three separate subscriptions: GridChanged, Leave (raised
            ' when focus moves off the control) and RowClick. They reach BusinessLogic as
            ' unrelated calls, so any work shared between them has to be coordinated there.
            AddHandler .Fields.TaxReturnComplexityGrid.GridChanged, AddressOf .BusinessLogic.TaxReturnComplexityGrid_GridChanged
            AddHandler .Fields.TaxReturnComplexityGrid.Leave, AddressOf .BusinessLogic.TaxReturnComplexityGrid_Leave
            AddHandler .Fields.TaxReturnComplexityGrid.RowClick, AddressOf .BusinessLogic.TaxReturnComplexityGrid_RowClick
            ' Neither grid subscription filters by row or column, so the handlers receive every
            ' button click and row double-click the grid raises.
            AddHandler .Fields.TaxReturn_WinScreenGrid.ButtonClick, AddressOf .BusinessLogic.TaxReturn_WinScreenGrid_ButtonClick
            AddHandler .Fields.TaxReturn_WinScreenGrid.RowDoubleClick, AddressOf .BusinessLogic.TaxReturn_WinScreenGrid_RowDoubleClick
            AddHandler .Fields.TaxReturn_WinScreen_QuestionIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.TaxReturn_WinScreen_QuestionIDFilterComboBox_SelectedValueChanged
            ' From here on each editable field is wired to its own change handler. Text boxes use
            ' TextChanged, combo boxes use SelectedValueChanged and check boxes use
            ' ToggleStateChanged. TextChanged is raised on every change to the text, so these
            ' handlers run once per keystroke while the user types.
            AddHandler .Fields.CCHReturnVersionTextBox.TextChanged, AddressOf .BusinessLogic.CCHReturnVersionTextBox_TextChanged
            AddHandler .Fields.FFEligibilityReviewStatusIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.FFEligibilityReviewStatusIDComboBox_SelectedValueChanged
            AddHandler .Fields.FrontLoaderUIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.FrontLoaderUIDComboBox_SelectedValueChanged
            AddHandler .Fields.FrontLoadReviewStatusIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.FrontLoadReviewStatusIDComboBox_SelectedValueChanged
            AddHandler .Fields.MissingInfoNotesTextBox.TextChanged, AddressOf .BusinessLogic.MissingInfoNotesTextBox_TextChanged
            AddHandler .Fields.TaxReturnNotesTextBox.TextChanged, AddressOf .BusinessLogic.TaxReturnNotesTextBox_TextChanged
            ' Most items come as a pair, a ...QtyTextBox and a ...YNAnswerIDComboBox, each with
            ' its own handler. The pairing exists only in the names; nothing here links the two
            ' subscriptions.
            AddHandler .Fields.CapitalGainQtyTextBox.TextChanged, AddressOf .BusinessLogic.CapitalGainQtyTextBox_TextChanged
            AddHandler .Fields.CapitalGainYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CapitalGainYNAnswerIDComboBox_SelectedValueChanged
            AddHandler .Fields.ChildTaxCreditNotesTextBox.TextChanged, AddressOf .BusinessLogic.ChildTaxCreditNotesTextBox_TextChanged
            AddHandler .Fields.ChildTaxCreditStatusIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ChildTaxCreditStatusIDComboBox_SelectedValueChanged
            AddHandler .Fields.FBARQtyTextBox.TextChanged, AddressOf .BusinessLogic.FBARQtyTextBox_TextChanged
            AddHandler .Fields.FBARYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.FBARYNAnswerIDComboBox_SelectedValueChanged
            AddHandler .Fields.FilingNotesTextBox.TextChanged, AddressOf .BusinessLogic.FilingNotesTextBox_TextChanged
            AddHandler .Fields.FilingStatusIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.FilingStatusIDComboBox_SelectedValueChanged
            AddHandler .Fields.ForeignTaxNotesTextBox.TextChanged, AddressOf .BusinessLogic.ForeignTaxNotesTextBox_TextChanged
            AddHandler .Fields.ForeignTaxStatusIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ForeignTaxStatusIDComboBox_SelectedValueChanged
            AddHandler .Fields.Form3520QtyTextBox.TextChanged, AddressOf .BusinessLogic.Form3520QtyTextBox_TextChanged
            AddHandler .Fields.Form3520YNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.Form3520YNAnswerIDComboBox_SelectedValueChanged
            AddHandler .Fields.Form5471QtyTextBox.TextChanged, AddressOf .BusinessLogic.Form5471QtyTextBox_TextChanged
            AddHandler .Fields.Form5471YNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.Form5471YNAnswerIDComboBox_SelectedValueChanged
            AddHandler .Fields.Form8621QtyTextBox.TextChanged, AddressOf .BusinessLogic.Form8621QtyTextBox_TextChanged
            AddHandler .Fields.Form8621YNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.Form8621YNAnswerIDComboBox_SelectedValueChanged
            AddHandler .Fields.Form8858QtyTextBox.TextChanged, AddressOf .BusinessLogic.Form8858QtyTextBox_TextChanged
            AddHandler .Fields.Form8858YNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.Form8858YNAnswerIDComboBox_SelectedValueChanged
            AddHandler .Fields.Form8865QtyTextBox.TextChanged, AddressOf .BusinessLogic.Form8865QtyTextBox_TextChanged
            AddHandler .Fields.Form8865YNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.Form8865YNAnswerIDComboBox_SelectedValueChanged
            AddHandler .Fields.Form8938QtyTextBox.TextChanged, AddressOf .BusinessLogic.Form8938QtyTextBox_TextChanged
            AddHandler .Fields.Form8938YNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.Form8938YNAnswerIDComboBox_SelectedValueChanged
            AddHandler .Fields.FTCPaymentTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.FTCPaymentTypeIDComboBox_SelectedValueChanged
            ' Each handler's signature must be compatible with the event it is attached to, so
            ' changing a control's type or event means checking the matching BusinessLogic method.
            AddHandler .Fields.IsStreamlineProcessCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsStreamlineProcessCheckBox_ToggleStateChanged
            AddHandler .Fields.IsTreatyResourcingCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsTreatyResourcingCheckBox_ToggleStateChanged
            AddHandler .Fields.OtherParticularsNotesTextBox.TextChanged, AddressOf .BusinessLogic.OtherParticularsNotesTextBox_TextChanged
            AddHandler .Fields.ProjectTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProjectTypeIDComboBox_SelectedValueChanged
            AddHandler .Fields.RentalPropertyQtyTextBox.TextChanged, AddressOf .BusinessLogic.RentalPropertyQtyTextBox_TextChanged
            AddHandler .Fields.RentalPropertyYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.RentalPropertyYNAnswerIDComboBox_SelectedValueChanged
            AddHandler .Fields.ResidenceNotesTextBox.TextChanged, AddressOf .BusinessLogic.ResidenceNotesTextBox_TextChanged
            AddHandler .Fields.ResidenceStatusIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ResidenceStatusIDComboBox_SelectedValueChanged
            AddHandler .Fields.SelfEmploymentQtyTextBox.TextChanged, AddressOf .BusinessLogic.SelfEmploymentQtyTextBox_TextChanged
            AddHandler .Fields.SelfEmploymentYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.SelfEmploymentYNAnswerIDComboBox_SelectedValueChanged
            ' The spouse combo boxes are subscribed the same way as every other field, regardless
            ' of any other field's value. Any dependency on filing status has to be checked inside
            ' their handlers.
            AddHandler .Fields.SpouseForeignTaxStatusIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.SpouseForeignTaxStatusIDComboBox_SelectedValueChanged
            AddHandler .Fields.SpouseResidenceStatusIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.SpouseResidenceStatusIDComboBox_SelectedValueChanged
        End With
    End Sub
End Class
End Namespace
