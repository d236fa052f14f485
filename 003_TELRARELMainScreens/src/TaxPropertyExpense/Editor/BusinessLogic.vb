' Drives a tax property expense editor dialog. It handles keyboard shortcuts, field edits and the
' Save, Cancel and Delete buttons, and turns field values into enabled, disabled or invisible
' permissions on the controls. Every member works through the Configuration given to the
' constructor, reading and writing its Fields, DataBinder and DialogForm. The field handlers form
' a chain: choosing a tax return reloads the property list, and choosing a property reloads the
' expense types and sets the currency. Most edits mark the binder dirty and call
' Main_RefreshControlPermissions, which gates Save on Main_IsValid, while RefreshState applies
' separate locks from a State snapshot.
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports TELRAREL.Common.Helpers

Namespace TaxPropertyExpense.Editor

	Public Class BusinessLogic

#Region " Properties "

		' ===========================================================================
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Holds the snapshot built by the latest RefreshState call. It is exposed read-only through
    ''' CurrentState and replaced wholesale on each refresh, never edited in place.
    ''' </summary>
    Private _currentState As State
    Friend ReadOnly Property CurrentState As State
      Get
        Return _currentState
      End Get
    End Property

		' ===========================================================================
		''' <summary>
		''' Constructor which binds Configuration
		''' </summary>
		Sub New(config As Configuration)
			' Every handler below dereferences this reference, so the Configuration must be
			' supplied before any event is wired to this class.
			_cfg = config
		End Sub

#End Region

#Region " System "

		' ===========================================================================
		Public Sub KeyDown(e As System.Windows.Forms.KeyEventArgs)
      Try

        With _cfg
          ' F7 and F8 both start from the screen's active control and differ only in the Boolean
          ' passed to SelectNextControl, which gives the two directions of movement.
          If e.KeyCode = Keys.F7 Then
            _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
          ElseIf e.KeyCode = Keys.F8 Then
            _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
          ElseIf e.KeyCode = Keys.F12 Then
            ' F12 and F11 only highlight their buttons. Alt+S and Alt+C actually act, but only
            ' when the button's current permission is Enabled, so a hidden or disabled Save or
            ' Cancel cannot be triggered from the keyboard.
            _cfg.Fields.MainSaveButton.Highlight
          ElseIf e.Alt And e.KeyCode = Keys.S Then
            If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
              .Fields.MainSaveButton.Select
              ' The click handler is called directly with Nothing for sender and args. This works
              ' because neither click handler reads its parameters.
              .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
            End If
          ElseIf e.KeyCode = Keys.F11 Then
            _cfg.Fields.MainCancelButton.Highlight
          ElseIf e.Alt And e.KeyCode = Keys.C Then
            If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
              .Fields.MainCancelButton.Select
              .BusinessLogic.CancelButton_Click(Nothing, Nothing)
            End If
          Else
            ' nothing
          End If
        End With

#Region " Exceptions "

		Catch ex As TELRAREL.Common.Structures.ScreenDataException
			' A ScreenDataException carries its parameter text and user message into the abort.
			' Any other exception goes through the plain overload.
			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

		Catch ex As Exception
			_cfg.SetAbortAndClose(ex)

		Finally
			' The Finally block checks the abort flag whether or not this call threw, so a set
			' flag always escalates to ScreenCriticalError.
			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

#End Region

		End Try
		End Sub

#End Region

#Region " Fields "

		' ===========================================================================
		Public Sub TaxReturnID_TextChanged(sender As Object, e As System.EventArgs)
      Try

        With _cfg.Fields
          ' The property selection is cleared before any reload, so a property picked under a
          ' previous tax return does not stay selected after the return changes.
          .TaxPropertyIDComboBox.SelectedValue = Nothing
          If .TaxReturnID.HasValue Then
            ' enable
            .TaxPropertyIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled

            ' init 
            SCREENDATA.TaxPropertyIDComboBox_CACHEITEM = RENNONOR.DataLayer.TaxProperty_SimpleList.Get(Nothing, .TaxReturnID, True, False, Nothing)
            ' A failed lookup becomes a ScreenDataException, which the Catch below turns into an
            ' abort and close.
            If Not SCREENDATA.TaxPropertyIDComboBox_CACHEITEM.Success Then Throw New TELRAREL.Common.Structures.ScreenDataException(SCREENDATA.TaxPropertyIDComboBox_CACHEITEM, False, False)
            ' Events are suppressed while the combo is filled, so loading its items does not run
            ' the change handlers partway through.
            RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
            .TaxPropertyIDComboBox.Initialize(SCREENDATA.TaxPropertyIDComboBox_CACHEITEM.Data, TELRAREL.Common.DAL.Silos.TaxProperty_SimpleList.Fields.TAXPROPERTYID, TELRAREL.Common.DAL.Silos.TaxProperty_SimpleList.Fields.PROPERTYSHORTADDRESS)
            RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False

          Else
            ' disable
            .TaxPropertyIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Disabled
          End If

          If .TaxReturnID.HasValue Then
            ' The final-status flag is read from the tax return itself. GetState later turns it
            ' into the lock that disables most fields and both Save and Delete.
            .TaxReturnStatusID_IsFinal = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID, Nothing).GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.TaxReturn_Simple.Fields.TAXRETURNSTATUSID_ISFINAL, True)
          Else
            ' Without a tax return there is nothing to finalise, so the flag falls back to False
            ' and imposes no lock.
            .TaxReturnStatusID_IsFinal = False
          End If

        End With

#Region " Exceptions "

		Catch ex As TELRAREL.Common.Structures.ScreenDataException
			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

		Catch ex As Exception
			_cfg.SetAbortAndClose(ex)

		Finally
			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

#End Region

		End Try
		End Sub

		' ===========================================================================
		Public Sub ExpenseAmtTextBox_TextChanged(sender As Object, e As System.EventArgs)
      ' The amount, other-text and currency handlers share one pattern. Each marks the record
      ' dirty, then recomputes the Save, Cancel and Delete permissions, so Save appears as soon as
      ' the edit makes the form both dirty and valid.
      Try

        With _cfg.Fields

          ' set
          _cfg.DataBinder.IsDirty = True

          ' do
          Main_RefreshControlPermissions(UserInteractionType.Save)

        End With

#Region " Exceptions "

		Catch ex As TELRAREL.Common.Structures.ScreenDataException
			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

		Catch ex As Exception
			_cfg.SetAbortAndClose(ex)

		Finally
			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

#End Region

		End Try
		End Sub

		' ===========================================================================
		Public Sub OtherExpenseTextTextBox_TextChanged(sender As Object, e As System.EventArgs)
      Try

        With _cfg.Fields

          ' set
          _cfg.DataBinder.IsDirty = True

          ' do
          Main_RefreshControlPermissions(UserInteractionType.Save)

        End With

#Region " Exceptions "

		Catch ex As TELRAREL.Common.Structures.ScreenDataException
			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

		Catch ex As Exception
			_cfg.SetAbortAndClose(ex)

		Finally
			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

#End Region

		End Try
		End Sub

		' ===========================================================================
		Public Sub TaxPropertyIDComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)
      Try

        With _cfg.Fields

          ' parent ID's
          .ExpenseTypeIDComboBox.SelectedValue = Nothing
          ' One selected property drives two things. Its ID filters the expense-type list, and a
          ' second lookup on the same ID supplies the currency that is copied into
          ' CurrencyIDComboBox.
          If .TaxPropertyIDComboBox.SelectedValue.HasValue Then
            ' enable
            .ExpenseTypeIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled

            ' init
            SCREENDATA.ExpenseTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.ExpenseType_ByTaxProperty.Get(.TaxPropertyIDComboBox.SelectedValue)
            ' As with the property list, a failed expense-type query aborts the screen rather than
            ' leaving an empty combo.
            If Not SCREENDATA.ExpenseTypeIDComboBox_CACHEITEM.Success Then Throw New TELRAREL.Common.Structures.ScreenDataException(SCREENDATA.ExpenseTypeIDComboBox_CACHEITEM, False, False)
            RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
            .ExpenseTypeIDComboBox.Initialize(SCREENDATA.ExpenseTypeIDComboBox_CACHEITEM.Data, TELRAREL.Common.DAL.Silos.ExpenseType_ByTaxProperty.Fields.EXPENSETYPEID, TELRAREL.Common.DAL.Silos.ExpenseType_ByTaxProperty.Fields.EXPENSETYPENAME)
            RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False

          Else
            ' disable
            .ExpenseTypeIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Disabled

          End If

          ' Currency ID
          If .TaxPropertyIDComboBox.SelectedValue.HasValue Then
            ' set
            .CurrencyIDComboBox.SelectedValue = RENNONOR.DataLayer.TaxProperty_SimpleList.Get(.TaxPropertyIDComboBox.SelectedValue, Nothing, False, False, Nothing).GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxProperty_SimpleList.Fields.CURRENCYID, True)
          Else
            ' Clearing the property also clears the currency. Main_IsValid then fails on two
            ' counts, so Save turns invisible.
            .CurrencyIDComboBox.SelectedValue = Nothing
          End If

          ' set
          _cfg.DataBinder.IsDirty = True

          ' do
          Main_RefreshControlPermissions(UserInteractionType.Save)

        End With

#Region " Exceptions "

		Catch ex As TELRAREL.Common.Structures.ScreenDataException
			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

		Catch ex As Exception
			_cfg.SetAbortAndClose(ex)

		Finally
			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

#End Region

		End Try
		End Sub

		' ===========================================================================
		Public Sub CurrencyIDComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)
      Try

        With _cfg.Fields

          ' set
          _cfg.DataBinder.IsDirty = True

          ' do
          Main_RefreshControlPermissions(UserInteractionType.Save)

        End With

#Region " Exceptions "

		Catch ex As TELRAREL.Common.Structures.ScreenDataException
			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

		Catch ex As Exception
			_cfg.SetAbortAndClose(ex)

		Finally
			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

#End Region

		End Try
		End Sub

		' ===========================================================================
		Public Sub ExpenseTypeIDComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)
      Try

        With _cfg.Fields

          ' Both branches clear the free text, so any change of expense type, whether to a value
          ' or to none, empties OtherExpenseTextTextBox.
          If Not .ExpenseTypeIDComboBox.SelectedValue.HasValue Then
            .OtherExpenseTextTextBox.Value = Nothing
          End If

          If .ExpenseTypeIDComboBox.SelectedValue.HasValue Then
            .OtherExpenseTextTextBox.Value = Nothing
          End If

          ' set
          _cfg.DataBinder.IsDirty = True

          ' do
          Main_RefreshControlPermissions(UserInteractionType.Save)
          ' RefreshState runs after the permissions update because the "other" flag of the new
          ' type decides whether the free-text box is unlocked.
          RefreshState()

        End With

#Region " Exceptions "

		Catch ex As TELRAREL.Common.Structures.ScreenDataException
			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

		Catch ex As Exception
			_cfg.SetAbortAndClose(ex)

		Finally
			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

#End Region

		End Try
		End Sub

#End Region

#Region " Main Form Methods "

		' ===========================================================================
    Private oIsDirty As Boolean
    ''' <summary>
    ''' Three things are set here. Save is Enabled only when the binder is dirty and Main_IsValid
    ''' passes, and is Invisible otherwise. Cancel's caption becomes "&amp;Cancel" when dirty and is
    ''' reset when clean. Delete is shown only when TaxPropertyExpenseID has a value. Example: a new
    ''' record with an amount typed but no currency is dirty but invalid, so Save is Invisible and
    ''' Delete is Invisible. These values go into ModalPermissionType, a separate layer from the
    ''' StatePermissionType set in RefreshState and the DependencyPermissionType set by the combo
    ''' handlers.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType, Optional gridName As String = Nothing)

      With _cfg.Fields
        Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
        Dim isValid As Boolean = True

        ' validate
        If Not Main_IsValid() Then
          isValid = False
        Else
          isValid = True
        End If

        ' cache    
        If isDirty <> oIsDirty Then
          ' set it
          oIsDirty = isDirty
        End If

        ' functions
        If isDirty And isValid = True Then

          ' save becomes enabled
          .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled

        Else

          ' save becomes disabled
          .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Invisible

        End If
        ' cancel
        If Not isDirty Then

          ' reset the caption
          .MainCancelButton.ResetCaption()

        Else

          ' cancel becomes cancel
          .MainCancelButton.Caption = "&Cancel"

        End If

        ' cancel is always enabled
        .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled

        ' delete
        If .TaxPropertyExpenseID.HasValue Then

          ' delete becomes enabled
          .MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled

        Else
          ' delete becomes disabled
          .MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.Invisible

        End If

      End With
    End Sub

		' ===========================================================================
		Public Function Main_IsValid() As Boolean

      With _cfg.Fields

        ' Exactly four fields are required: amount, property, currency and expense type. The
        ' other-expense text is never checked, even when the chosen type is "other".
        If .ExpenseAmtTextBox.Value Is Nothing Then Return False
        If Not .TaxPropertyIDComboBox.SelectedValue.HasValue Then Return False
        If Not .CurrencyIDComboBox.SelectedValue.HasValue Then Return False
        If Not .ExpenseTypeIDComboBox.SelectedValue.HasValue Then Return False

        Return True

      End With

    End Function

#End Region

#Region " State "
		' ===========================================================================
    Protected Function GetState() As State

      With _cfg.Fields
        ' The constructor arguments are positional, so their order must match State's constructor.
        ' They are, in order: unsaved record, existing record, type missing or not flagged
        ' ISOTHER, proforma data present, and tax return final. The third uses OrElse so that
        ' SelectedDataRow is read only when an expense type is actually selected.
        Return New State(
          Not .TaxPropertyExpenseID.HasValue,
          .TaxPropertyExpenseID.HasValue,
          Not .ExpenseTypeIDComboBox.SelectedValue.HasValue OrElse Not TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(.ExpenseTypeIDComboBox.SelectedDataRow.Field(Of Boolean)(TELRAREL.Common.DAL.Silos.ExpenseType_ByTaxProperty.Fields.ISOTHER), True),
          TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(.HasProformaData, True),
          TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(.TaxReturnStatusID_IsFinal, True)
        )
      End With

    End Function
		' ===========================================================================
		Public Sub RefreshState()

      Try

        With _cfg.Fields

			    ' init
			    _currentState = GetState()

			    ' reset states
			    .MainSaveButton.ControlPermissions.ResetState()
			    ' Each control's state layer is reset first, so a lock from the previous snapshot
			    ' is lifted once its condition no longer holds.
			    .MainDeleteButton.ControlPermissions.ResetState()
			    .ExpenseAmtTextBox.ControlPermissions.ResetState()
			    .OtherExpenseTextTextBox.ControlPermissions.ResetState()
			    .TaxPropertyIDComboBox.ControlPermissions.ResetState()
			    .CurrencyIDComboBox.ControlPermissions.ResetState()
			    .ExpenseTypeIDComboBox.ControlPermissions.ResetState()

			    ' apply states
          If _currentState.TaxReturnStatusID_IsFinal Then .CurrencyIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
          ' Every rule only ever assigns Disabled, so their order does not matter and any true
          ' flag locks the control. Example: with Edit true and all other flags false, the expense
          ' type, other text and property are disabled, while amount and currency stay editable.
          ' Currency is locked only by a final tax return.
          If _currentState.TaxReturnStatusID_IsFinal Then .ExpenseAmtTextBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
          If _currentState.Edit Then .ExpenseTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
          If _currentState.HasProformaData Then .ExpenseTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
          If _currentState.TaxReturnStatusID_IsFinal Then .ExpenseTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
          If _currentState.Edit Then .OtherExpenseTextTextBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
          If _currentState.ExpenseTypeID_IsNotOther Then .OtherExpenseTextTextBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
          If _currentState.HasProformaData Then .OtherExpenseTextTextBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
          If _currentState.TaxReturnStatusID_IsFinal Then .OtherExpenseTextTextBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
          If _currentState.Edit Then .TaxPropertyIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
          If _currentState.HasProformaData Then .TaxPropertyIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
          If _currentState.TaxReturnStatusID_IsFinal Then .TaxPropertyIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
          If _currentState.TaxReturnStatusID_IsFinal Then .MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
          If _currentState.TaxReturnStatusID_IsFinal Then .MainDeleteButton.ControlPermissions.StatePermissionType = PermissionType.Disabled

			    ' apply
			    .ExpenseAmtTextBox.ControlPermissions.ApplyPermissionType()
			    ' Permissions are applied only after all flags are set, so each control settles
			    ' once. The Cancel button is not touched here and keeps whatever
			    ' Main_RefreshControlPermissions gave it.
			    .OtherExpenseTextTextBox.ControlPermissions.ApplyPermissionType()
			    .TaxPropertyIDComboBox.ControlPermissions.ApplyPermissionType()
			    .CurrencyIDComboBox.ControlPermissions.ApplyPermissionType()
			    .ExpenseTypeIDComboBox.ControlPermissions.ApplyPermissionType()
			    .MainSaveButton.ControlPermissions.ApplyPermissionType()
			    .MainDeleteButton.ControlPermissions.ApplyPermissionType()

        End With

#Region " Exceptions "

		Catch ex As TELRAREL.Common.Structures.ScreenDataException
			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

		Catch ex As Exception
			_cfg.SetAbortAndClose(ex)

		Finally
			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

#End Region

		End Try
		End Sub

#End Region

#Region " Main: Buttons "
		' ===========================================================================
		Public Sub MainSaveButton_Click(sender As Object, e As System.EventArgs)
      Dim shouldRefresh As Boolean = True

			' unload
			With _cfg.Fields

				' permission
				If .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled AndAlso _cfg.DataBinder.Main_PreSave() Then

					' save
					Dim isSaveSuccess As Boolean = _cfg.DataBinder.Main_Save()
					' Main_PreSave runs only when Save is currently Enabled, and Main_Save runs
					' only if PreSave passes. After a successful save, IsCloseOnSave sets
					' DialogResult to OK. If the dialog neither closes nor resets on save, it
					' stays open: IsInitialised is cleared and the record's ID is handed to
					' SpawnParameters before Refresh. If both IsCloseOnSave and IsResetOnSave are
					' True, OK is set and the reset block below also runs.
					If isSaveSuccess And shouldRefresh Then

            ' close by result
            If _cfg.IsCloseOnSave Then
              _cfg.DialogForm.DialogResult = DialogResult.OK
            ElseIf Not _cfg.IsResetOnSave Then
              ' save and remain
              _cfg.IsInitialised = False
              _cfg.SpawnParameters.TaxPropertyExpenseID = .TaxPropertyExpenseID

              ' refresh
              _cfg.Refresh()
            End If

					End If

          ' reset
          If isSaveSuccess And shouldRefresh AndAlso _cfg.IsResetOnSave Then

            ' cache
            _cfg.IsInitialised = False

            ' load
            _cfg.Refresh()

          End If

				End If

			End With

		End Sub

		' ===========================================================================
		Public Sub CancelButton_Click(sender As Object, e As System.EventArgs)

			' unload
			With _cfg.Fields

				' simples
				_cfg.DialogForm.DialogResult = DialogResult.Cancel
        ' Cancel closes at once with a Cancel result. It does not check the dirty flag and does
        ' not prompt, so unsaved edits are discarded.
        _cfg.DialogForm.Close()

			End With

		End Sub

		' ===========================================================================
		Public Sub DeleteButton_Click(sender As Object, e As System.EventArgs)
      With _cfg.Fields

        ' AndAlso means Delete is called only after the user answers Yes. DialogResult becomes OK
        ' only if Delete returns True, otherwise the dialog stays as it was.
        If MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?", False) = DialogResult.Yes AndAlso _cfg.DataBinder.Delete() Then
          _cfg.DialogForm.DialogResult = DialogResult.OK
        End If

      End With
    End Sub

#End Region

  End Class

End Namespace
