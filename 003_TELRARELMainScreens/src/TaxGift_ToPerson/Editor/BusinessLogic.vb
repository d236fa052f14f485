' Drives an editor dialog for a single gift-to-person record tied to a tax return. Handlers react
' to keyboard shortcuts and field edits, and button handlers save, cancel or delete the record.
' Each edit marks the data binder dirty and reruns Main_RefreshControlPermissions, which uses
' Main_IsValid to decide whether Save is shown. RefreshState uses GetState to turn facts about the
' tax return and the relationship into read-only settings on each control. Lookup results are
' written back onto the shared Fields object, where GetState and Main_IsValid later read them. The
' event handlers and RefreshState catch errors into the configuration's abort flag and then pass
' the screen to MainForm.ScreenCriticalError.
Namespace TaxGift_ToPerson.Editor
    ''' <summary>
    ''' Holds no screen data of its own; every read and write goes through the Configuration passed
    ''' in, whose Fields, DataBinder and DialogForm are shared with the rest of the screen.
    ''' </summary>
    Public Class BusinessLogic

#Region "Component Instantiation"

        ''' <summary>
        ''' Set once in the constructor and never replaced; every handler reaches the controls,
        ''' binder and dialog through it.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Snapshot of the flags built by GetState; it is replaced as a whole on each RefreshState
        ''' call.
        ''' </summary>
        Private _currentState As State

        ''' <summary>
        ''' Exposes the last snapshot to the rest of the assembly without letting callers replace
        ''' it; before the first RefreshState call it holds the type's default value.
        ''' </summary>
        Friend ReadOnly Property CurrentState As State
            Get
                Return _currentState
            End Get
        End Property

        ''' <summary>
        ''' Only stores the configuration. No state or permission is computed here, so this class
        ''' sets nothing on the controls until RefreshState and Main_RefreshControlPermissions are
        ''' called.
        ''' </summary>
        Public Sub New(config As Configuration)
            _cfg = config

        End Sub

#End Region

        Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
#Region "Class Constants"


#End Region

#Region "Main Ctrl Vars"


#End Region

#Region "Error Handling"


#End Region

            Try

                With _cfg

                    ' The checks form one If/ElseIf chain, so only the first matching key is acted
                    ' on. F7 moves focus backwards from the active control and F8 moves it
                    ' forwards, through the direction flag passed to SelectNextControl.
                    If e.KeyCode = System.Windows.Forms.Keys.F7 Then

                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)

                    ElseIf e.KeyCode = System.Windows.Forms.Keys.F8 Then

                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)

                    ElseIf e.KeyCode = System.Windows.Forms.Keys.F12 Then
                        ' F12 and F11 only highlight their buttons; they neither select nor click
                        ' them.
                        _cfg.Fields.MainSaveButton.Highlight()

                    ElseIf e.Alt And e.KeyCode = System.Windows.Forms.Keys.S Then
                        ' Alt+S acts only when Save's current permission is Full, so a hidden or
                        ' read-only Save cannot be triggered from the keyboard. Focus moves to the
                        ' button before the click handler runs, and that handler checks the same
                        ' permission again.
                        If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Full Then
                            .Fields.MainSaveButton.Select()
                            .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)

                        End If
                    ElseIf e.KeyCode = System.Windows.Forms.Keys.F11 Then
                        _cfg.Fields.MainCancelButton.Highlight()

                    ElseIf e.Alt And e.KeyCode = System.Windows.Forms.Keys.C Then
                        ' Alt+C mirrors Alt+S for the cancel button: it selects the button and
                        ' then closes the dialog through CancelButton_Click.
                        If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Full Then
                            .Fields.MainCancelButton.Select()
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)

                        End If
                    End If

                End With

            Catch ex As TELRAREL.Common.Structures.ScreenDataException
                ' A screen data error brings its own message, parameter text and user message into
                ' the abort record. The location and method-name arguments identify where it was
                ' raised.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, ,
                                       "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxGift_ToPerson\TaxGift_ToPerson.Editor\BusinessLogic.vb",
                                       "KeyDown")
            Catch ex As Exception
                ' Any other exception is recorded with only the exception and its location; the
                ' descriptive arguments keep their defaults.
                _cfg.SetAbortAndClose(ex, ,,,,
                                       "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxGift_ToPerson\TaxGift_ToPerson.Editor\BusinessLogic.vb",
                                       "KeyDown")
            Finally
                ' This runs whether or not an exception occurred, so an abort flag that was
                ' already raised on the configuration also leads to the critical-error path.
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Copies three facts about the chosen tax return onto Fields for GetState to read later.
        ''' The handler refreshes neither state nor permissions itself, so the new values take
        ''' effect at the next RefreshState call.
        ''' </summary>
        Public Sub TaxReturnID_TextChanged(sender As Object, e As System.EventArgs)
#Region "Class Constants"


#End Region

#Region "Main Ctrl Vars"


#End Region

            Try
#Region "Error Handling"


                ' Local alias for the configuration's Fields, used by the rest of the handler.
                Dim _fields As Fields = _cfg.Fields

#End Region


                ' Each of the three values repeats the HasValue test and fetches the record again.
                ' With no tax return chosen, both flags fall back to False and the version to
                ' Nothing. GetState then sees a return that is not final, with no spouse exclusion
                ' and no version 1.
                If _fields.TaxReturnID.HasValue Then
                    Dim rec_TaxReturn_Simple = DataLayer.TaxReturn_Simple.Get(_fields.TaxReturnID)
                    ' In RefreshState, InclSpouse_IsNo makes TSJTypeIDComboBox read-only.
                    _fields.InclSpouse_IsNo = rec_TaxReturn_Simple.GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.TaxReturn_Simple.Fields.INCLSPOUSE_ISNO, True)
                Else
                    _fields.InclSpouse_IsNo = False
                End If

                If _fields.TaxReturnID.HasValue Then
                    Dim rec_TaxReturn_Simple = DataLayer.TaxReturn_Simple.Get(_fields.TaxReturnID)
                    ' A final status is the flag that, in RefreshState, locks every editable field
                    ' and both Save and Delete.
                    _fields.TaxReturnStatusID_IsFinal = rec_TaxReturn_Simple.GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.TaxReturn_Simple.Fields.TAXRETURNSTATUSID_ISFINAL, True)
                Else
                    _fields.TaxReturnStatusID_IsFinal = False
                End If

                If _fields.TaxReturnID.HasValue Then
                    Dim rec_TaxReturn_Simple = DataLayer.TaxReturn_Simple.Get(_fields.TaxReturnID)
                    ' Read as a nullable integer so that a missing version stays Nothing. GetState
                    ' compares it with 1; for example, version 1 makes TSJTypeIDComboBox
                    ' read-only, and version 2 leaves it to the other rules.
                    _fields.VersionNo = rec_TaxReturn_Simple.GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxReturn_Simple.Fields.VERSIONNO, True)
                Else
                    _fields.VersionNo = Nothing
                End If


            Catch ex As TELRAREL.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, ,
                                       "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxGift_ToPerson\TaxGift_ToPerson.Editor\BusinessLogic.vb",
                                       "TaxReturnID_TextChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, ,,,,
                                       "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxGift_ToPerson\TaxGift_ToPerson.Editor\BusinessLogic.vb",
                                       "TaxReturnID_TextChanged")
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Any change counts as an edit. Nothing compares the value with the one that was loaded,
        ''' so changing a value and then changing it back still leaves the binder dirty.
        ''' </summary>
        Public Sub CurrencyIDComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)
#Region "Class Constants"


#End Region

#Region "Main Ctrl Vars"


#End Region

            Try
#Region "Error Handling"


                Dim _fields As Fields = _cfg.Fields

#End Region

                ' The binder must be marked dirty before permissions are refreshed, because
                ' Main_RefreshControlPermissions reads IsDirty and shows Save only when it is True
                ' and Main_IsValid passes. For example, once the currency is picked and every
                ' other required field is set, Save becomes Full.
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions()


            Catch ex As TELRAREL.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, ,
                                       "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxGift_ToPerson\TaxGift_ToPerson.Editor\BusinessLogic.vb",
                                       "CurrencyIDComboBox_SelectedValueChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, ,,,,
                                       "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxGift_ToPerson\TaxGift_ToPerson.Editor\BusinessLogic.vb",
                                       "CurrencyIDComboBox_SelectedValueChanged")
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' This fires on each text change, so Save's visibility follows the amount as it is typed.
        ''' An amount of Nothing keeps Main_IsValid False.
        ''' </summary>
        Public Sub GiftAmtTextBox_TextChanged(sender As Object, e As System.EventArgs)
#Region "Class Constants"


#End Region

#Region "Main Ctrl Vars"


#End Region

            Try
#Region "Error Handling"


                Dim _fields As Fields = _cfg.Fields

#End Region

                ' The same dirty-then-recheck order as the currency handler applies here.
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions()


            Catch ex As TELRAREL.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, ,
                                       "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxGift_ToPerson\TaxGift_ToPerson.Editor\BusinessLogic.vb",
                                       "GiftAmtTextBox_TextChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, ,,,,
                                       "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxGift_ToPerson\TaxGift_ToPerson.Editor\BusinessLogic.vb",
                                       "GiftAmtTextBox_TextChanged")
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Main_IsValid requires the date picker to hold a value, so clearing the date hides Save
        ''' again even though the binder stays dirty.
        ''' </summary>
        Public Sub GiftDateDatePicker_ValueChanged(sender As Object, e As System.EventArgs)
#Region "Class Constants"


#End Region

#Region "Main Ctrl Vars"


#End Region

            Try
#Region "Error Handling"


                Dim _fields As Fields = _cfg.Fields

#End Region

                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions()


            Catch ex As TELRAREL.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, ,
                                       "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxGift_ToPerson\TaxGift_ToPerson.Editor\BusinessLogic.vb",
                                       "GiftDateDatePicker_ValueChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, ,,,,
                                       "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxGift_ToPerson\TaxGift_ToPerson.Editor\BusinessLogic.vb",
                                       "GiftDateDatePicker_ValueChanged")
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' The description is required by Main_IsValid; while it is Nothing, Save stays hidden
        ''' however many other edits are made.
        ''' </summary>
        Public Sub GiftDescTextBox_TextChanged(sender As Object, e As System.EventArgs)
#Region "Class Constants"


#End Region

#Region "Main Ctrl Vars"


#End Region

            Try
#Region "Error Handling"


                Dim _fields As Fields = _cfg.Fields

#End Region

                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions()


            Catch ex As TELRAREL.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, ,
                                       "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxGift_ToPerson\TaxGift_ToPerson.Editor\BusinessLogic.vb",
                                       "GiftDescTextBox_TextChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, ,,,,
                                       "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxGift_ToPerson\TaxGift_ToPerson.Editor\BusinessLogic.vb",
                                       "GiftDescTextBox_TextChanged")
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' The reason text is the one edited text field that Main_IsValid never checks. It affects
        ''' Save only through the dirty flag.
        ''' </summary>
        Public Sub GiftReasonTextTextBox_TextChanged(sender As Object, e As System.EventArgs)
#Region "Class Constants"


#End Region

#Region "Main Ctrl Vars"


#End Region

            Try
#Region "Error Handling"


                Dim _fields As Fields = _cfg.Fields

#End Region

                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions()


            Catch ex As TELRAREL.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, ,
                                       "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxGift_ToPerson\TaxGift_ToPerson.Editor\BusinessLogic.vb",
                                       "GiftReasonTextTextBox_TextChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, ,,,,
                                       "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxGift_ToPerson\TaxGift_ToPerson.Editor\BusinessLogic.vb",
                                       "GiftReasonTextTextBox_TextChanged")
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' The to-from text is required by Main_IsValid, just like the description.
        ''' </summary>
        Public Sub GiftToFromTextTextBox_TextChanged(sender As Object, e As System.EventArgs)
#Region "Class Constants"


#End Region

#Region "Main Ctrl Vars"


#End Region

            Try
#Region "Error Handling"


                Dim _fields As Fields = _cfg.Fields

#End Region

                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions()


            Catch ex As TELRAREL.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, ,
                                       "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxGift_ToPerson\TaxGift_ToPerson.Editor\BusinessLogic.vb",
                                       "GiftToFromTextTextBox_TextChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, ,,,,
                                       "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxGift_ToPerson\TaxGift_ToPerson.Editor\BusinessLogic.vb",
                                       "GiftToFromTextTextBox_TextChanged")
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' This text is required only while TaxRelationshipID_IsOther is True. Otherwise its edits
        ''' affect Save only through the dirty flag.
        ''' </summary>
        Public Sub OtherRelationshipTextTextBox_TextChanged(sender As Object, e As System.EventArgs)
#Region "Class Constants"


#End Region

#Region "Main Ctrl Vars"


#End Region

            Try
#Region "Error Handling"


                Dim _fields As Fields = _cfg.Fields

#End Region

                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions()


            Catch ex As TELRAREL.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, ,
                                       "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxGift_ToPerson\TaxGift_ToPerson.Editor\BusinessLogic.vb",
                                       "OtherRelationshipTextTextBox_TextChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, ,,,,
                                       "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxGift_ToPerson\TaxGift_ToPerson.Editor\BusinessLogic.vb",
                                       "OtherRelationshipTextTextBox_TextChanged")
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Reacts to a new relationship choice. It clears the dependent text, looks up whether the
        ''' choice is an "other" relationship, updates the label, then refreshes both permission
        ''' layers.
        ''' </summary>
        Public Sub TaxRelationshipIDComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)
#Region "Class Constants"


#End Region

#Region "Main Ctrl Vars"


#End Region

            Try
#Region "Error Handling"


                Dim _fields As Fields = _cfg.Fields

#End Region


                ' Taken together, the two checks clear the other-relationship text on every
                ' selection change, whether a relationship was chosen or cleared. Text typed for
                ' an earlier choice therefore never carries over.
                If Not _fields.TaxRelationshipIDComboBox.SelectedValue.HasValue Then
                    _fields.OtherRelationshipTextTextBox.Value = Nothing
                End If

                If _fields.TaxRelationshipIDComboBox.SelectedValue.HasValue Then
                    _fields.OtherRelationshipTextTextBox.Value = Nothing
                End If

                If _fields.TaxRelationshipIDComboBox.SelectedValue.HasValue Then
                    ' The lookup must finish before the label update and the permission refresh
                    ' below, because both read TaxRelationshipID_IsOther. Main_IsValid also uses
                    ' this flag to demand the other-relationship text.
                    Dim rec_TaxRelationship = DataLayer.TaxRelationship.Get(_fields.TaxRelationshipIDComboBox.SelectedValue, False)
                    _fields.TaxRelationshipID_IsOther = rec_TaxRelationship.GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.TaxRelationship.Fields.ISOTHER, True)
                Else
                    _fields.TaxRelationshipID_IsOther = False
                End If
                ' Called directly so the label's required marker follows the new flag at once.
                ' Example: choosing a relationship whose ISOTHER is True clears the text, sets the
                ' flag and adds the asterisk. Main_IsValid then stays False, which keeps Save
                ' hidden until the text is typed.
                TaxRelationshipID_IsOther_TextChanged(sender, e)

                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions()

                ' Runs last, after the dirty flag and modal permissions are settled. It recomputes
                ' whether the other-relationship box is read-only for the new selection.
                RefreshState()

            Catch ex As TELRAREL.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, ,
                                       "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxGift_ToPerson\TaxGift_ToPerson.Editor\BusinessLogic.vb",
                                       "TaxRelationshipIDComboBox_SelectedValueChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, ,,,,
                                       "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxGift_ToPerson\TaxGift_ToPerson.Editor\BusinessLogic.vb",
                                       "TaxRelationshipIDComboBox_SelectedValueChanged")
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Main_IsValid requires a TSJ type whether or not RefreshState has made this combo
        ''' read-only.
        ''' </summary>
        Public Sub TSJTypeIDComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)
#Region "Class Constants"


#End Region

#Region "Main Ctrl Vars"


#End Region

            Try
#Region "Error Handling"


                Dim _fields As Fields = _cfg.Fields

#End Region

                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions()


            Catch ex As TELRAREL.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, ,
                                       "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxGift_ToPerson\TaxGift_ToPerson.Editor\BusinessLogic.vb",
                                       "TSJTypeIDComboBox_SelectedValueChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, ,,,,
                                       "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxGift_ToPerson\TaxGift_ToPerson.Editor\BusinessLogic.vb",
                                       "TSJTypeIDComboBox_SelectedValueChanged")
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Marks the other-relationship label with an asterisk while that text is required,
        ''' matching the conditional check in Main_IsValid.
        ''' </summary>
        Public Sub TaxRelationshipID_IsOther_TextChanged(sender As Object, e As System.EventArgs)
#Region "Class Constants"


#End Region

#Region "Main Ctrl Vars"


#End Region

            Try
#Region "Error Handling"


                Dim _fields As Fields = _cfg.Fields

#End Region

                If _fields.TaxRelationshipID_IsOther Then
                    _fields.OtherRelationshipTextTextBox_Label.Caption = "Other Relationship: *"
                Else
                    _fields.OtherRelationshipTextTextBox_Label.Caption = "Other Relationship: "
                End If

            Catch ex As TELRAREL.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, ,
                                       "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxGift_ToPerson\TaxGift_ToPerson.Editor\BusinessLogic.vb",
                                       "TaxRelationshipID_IsOther_TextChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, ,,,,
                                       "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxGift_ToPerson\TaxGift_ToPerson.Editor\BusinessLogic.vb",
                                       "TaxRelationshipID_IsOther_TextChanged")
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Sets the modal permission layer of the three main buttons from the dirty flag,
        ''' Main_IsValid and whether a record ID exists. The method has no try/catch, so an
        ''' exception propagates to the calling handler, which records it and aborts the screen.
        ''' </summary>
        Public Sub Main_RefreshControlPermissions(
            Optional ByVal userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType = Nothing,
            Optional gridName As String = Nothing)
#Region "Class Constants"


#End Region

#Region "Main Ctrl Vars"

            ' A Static local keeps its value between calls on this instance. It starts as False
            ' and is set to the current dirty flag whenever the two differ.
            Static _priorIsDirty As Boolean

            Dim _isValid As Boolean = True

#End Region

#Region "Error Handling"


                Dim _fields As Fields = _cfg.Fields

#End Region

            ' Read once, so every decision below sees the same value.
            Dim _isDirty As Boolean = _cfg.DataBinder.IsDirty

            'MAIN SAVE BUTTON Permissions
            '----------------------------
            If Not Me.Main_IsValid() Then
                _isValid = False
            End If

            If _isDirty <> _priorIsDirty Then
                _priorIsDirty = _isDirty
            End If

            ' Save needs both conditions. An unchanged, freshly loaded record keeps Save hidden
            ' even when valid, and a dirty but incomplete one hides it too. For example, dirty
            ' True with the gift date missing gives Hidden.
            If _isDirty AndAlso _isValid Then
                _fields.MainSaveButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Full
            Else
                _fields.MainSaveButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
            End If

            'MAIN CANCEL BUTTON Permissions
            '----------------------------

            If Not _isDirty Then
                ' With no pending edits, the cancel button returns to its default caption. Once
                ' the binder is dirty the button reads Cancel, and the ampersand makes C its
                ' access key, matching the Alt+C shortcut in KeyDown.
                _fields.MainCancelButton.ResetCaption()
            Else
                _fields.MainCancelButton.Caption = "&Cancel"
            End If
            ' Cancel gets Full at this layer whether or not the screen is dirty or valid.
            _fields.MainCancelButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Full


            'MAIN DELETE BUTTON Permissions
            '--------------------------------
            If _fields.TaxGiftID.HasValue Then
                ' Delete is offered only for a record that already has an ID; a new, unsaved gift
                ' gets Hidden.
                _fields.MainDeleteButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Full
            Else
                _fields.MainDeleteButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
            End If

        End Sub

        ''' <summary>
        ''' Checks the required fields in order and returns False at the first missing one, so no
        ''' later check runs. True comes back only when every check passes. Example: with a tax
        ''' return and a currency set but the amount Nothing, it returns False at the third check.
        ''' </summary>
        Public Function Main_IsValid() As Boolean
#Region "Class Constants"


#End Region

#Region "Main Ctrl Vars"


#End Region

#Region "Error Handling"


                Dim _fields As Fields = _cfg.Fields

#End Region

            'If there is no TaxReturnID assigned.
            If Not _fields.TaxReturnID.HasValue Then Return False
            'If there is no CurrencyIDComboBox assigned.
            If Not _fields.CurrencyIDComboBox.SelectedValue.HasValue Then Return False
            'If there is no GiftAmtTextBox assigned.
            If _fields.GiftAmtTextBox.Value Is Nothing Then Return False
            'If there is no GiftDateDatePicker assigned.
            If Not _fields.GiftDateDatePicker.Value.HasValue Then Return False
            'If there is no GiftDescTextBox assigned.
            If _fields.GiftDescTextBox.Value Is Nothing Then Return False
            'If there is no GiftToFromTextTextBox assigned.
            If _fields.GiftToFromTextTextBox.Value Is Nothing Then Return False
            'If the TaxRelationship.IsOther is true then do the following
            '   If there is no OtherRelationshipTextTextBox assigned.
            If _fields.TaxRelationshipID_IsOther Then
                ' When IsOther is False this check is skipped, so an other-relationship box
                ' holding Nothing does not block saving.
                If _fields.OtherRelationshipTextTextBox.Value Is Nothing Then Return False
            End If
            'If there is no TaxRelationshipIDComboBox assigned.
            If Not _fields.TaxRelationshipIDComboBox.SelectedValue.HasValue Then Return False
            'If there is no TSJTypeIDComboBox assigned.
            If Not _fields.TSJTypeIDComboBox.SelectedValue.HasValue Then Return False

            'Was not able to find any invalid conditions. Assume the screen is in valid state.
            Return True
        End Function

        ''' <summary>
        ''' Turns the current Fields into the six booleans that State carries, passed in the order
        ''' State's constructor takes them.
        ''' </summary>
        Protected Function GetState() As State
#Region "Class Constants"


#End Region

#Region "Main Ctrl Vars"


#End Region

#Region "Error Handling"



            Dim _fields As Fields = _cfg.Fields

#End Region

            ' isNoTaxGiftID and isTaxGiftID are always opposites; both are handed to State.
            Dim isNoTaxGiftID As Boolean = Not _fields.TaxGiftID.HasValue
            Dim isTaxGiftID As Boolean = _fields.TaxGiftID.HasValue
            ' Each raw field is compared with a literal through ExactMatch, so the stored booleans
            ' reflect only a match with True, or with 1 for the version.
            Dim inclSpouse_IsNo As Boolean = ExactMatch(_fields.InclSpouse_IsNo, True)
            ' True when no relationship is selected, or when the ISOTHER column of the selected
            ' row does not match True. It reads the combo's data row directly rather than
            ' TaxRelationshipID_IsOther. For example, no selection gives True, and RefreshState
            ' then makes the other-relationship box read-only.
            Dim taxRelationshipID_IsNotOther As Boolean = Not _fields.TaxRelationshipIDComboBox.SelectedValue.HasValue OrElse Not ExactMatch(_fields.TaxRelationshipIDComboBox.SelectedDataRow.Field(Of Boolean)(TELRAREL.Common.DAL.Silos.TaxRelationship.Fields.ISOTHER), True)
            Dim taxReturnStatusID_IsFinal As Boolean = ExactMatch(_fields.TaxReturnStatusID_IsFinal, True)
            Dim versionNoEquals1 As Boolean = ExactMatch(_fields.VersionNo, 1)


            ' The argument order must match State's constructor. Swapping two of the booleans
            ' would still compile but would apply the wrong rule.
            Return New State(isNoTaxGiftID, isTaxGiftID, inclSpouse_IsNo, taxRelationshipID_IsNotOther, taxReturnStatusID_IsFinal, versionNoEquals1)
        End Function

        ''' <summary>
        ''' Recomputes the state snapshot and rebuilds the state permission layer of eleven controls
        ''' in three passes: reset all of them, set Read wherever a rule holds, then apply all of
        ''' them. Rules only ever lower a control to Read, so several rules on one control combine
        ''' as an OR and their order does not matter.
        ''' </summary>
        Public Sub RefreshState()
#Region "Class Constants"


#End Region

#Region "Main Ctrl Vars"


#End Region

            Try
#Region "Error Handling"



                Dim _fields As Fields = _cfg.Fields

#End Region


                ' The snapshot is taken before any permission is touched and is also kept for
                ' readers of CurrentState.
                _currentState = GetState()

                'RESET permissions for all controls that have a state setting
                '------------------------------------------------------------
                _fields.MainSaveButton.ControlPermissions.ResetState()
                ' Every control that the rules below may change is reset first, Save included, so
                ' each call starts from the same baseline before any rule is applied.
                _fields.MainDeleteButton.ControlPermissions.ResetState()
                _fields.CurrencyIDComboBox.ControlPermissions.ResetState()
                _fields.GiftAmtTextBox.ControlPermissions.ResetState()
                _fields.GiftDateDatePicker.ControlPermissions.ResetState()
                _fields.GiftDescTextBox.ControlPermissions.ResetState()
                _fields.GiftReasonTextTextBox.ControlPermissions.ResetState()
                _fields.GiftToFromTextTextBox.ControlPermissions.ResetState()
                _fields.OtherRelationshipTextTextBox.ControlPermissions.ResetState()
                _fields.TaxRelationshipIDComboBox.ControlPermissions.ResetState()
                _fields.TSJTypeIDComboBox.ControlPermissions.ResetState()

                'SET state for each control
                '---------------------------

                If _currentState.TaxReturnStatusID_IsFinal Then _fields.CurrencyIDComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Read
                ' A final tax return makes all the gift fields read-only. Each rule is a separate
                ' If, so a Read set by one rule is never undone by another.
                If _currentState.TaxReturnStatusID_IsFinal Then _fields.GiftAmtTextBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Read
                If _currentState.TaxReturnStatusID_IsFinal Then _fields.GiftDateDatePicker.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Read
                If _currentState.TaxReturnStatusID_IsFinal Then _fields.GiftDescTextBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Read
                If _currentState.TaxReturnStatusID_IsFinal Then _fields.GiftReasonTextTextBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Read
                If _currentState.TaxReturnStatusID_IsFinal Then _fields.GiftToFromTextTextBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Read


                ' The other-relationship box becomes read-only when no "other" relationship is
                ' chosen or when the return is final. For example, a relationship with IsOther
                ' True on a non-final return leaves the box untouched by both rules.
                If _currentState.TaxRelationshipID_IsNotOther Then _fields.OtherRelationshipTextTextBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Read


                If _currentState.TaxReturnStatusID_IsFinal Then _fields.OtherRelationshipTextTextBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Read

                If _currentState.TaxReturnStatusID_IsFinal Then _fields.TaxRelationshipIDComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Read

                ' The TSJ type becomes read-only if any of three conditions holds: the spouse is
                ' excluded, the return is final, or the version is 1. For example, version 2 on a
                ' non-final return with the spouse included leaves it editable.
                If _currentState.InclSpouse_IsNo Then _fields.TSJTypeIDComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Read
                If _currentState.TaxReturnStatusID_IsFinal Then _fields.TSJTypeIDComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Read
                If _currentState.VersionNoEquals1 Then _fields.TSJTypeIDComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Read


                'SET all buttons here
                '--------------------
                If _currentState.TaxReturnStatusID_IsFinal Then
                    ' A final return also locks Save and Delete at the state layer. Cancel has no
                    ' state rule and is neither reset nor applied here.
                    _fields.MainSaveButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Read
                    _fields.MainDeleteButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Read
                End If

                ' Permissions are applied only after every rule is set, so each control is updated
                ' once per refresh with its combined state. This list matches the reset list
                ' above.
                _fields.CurrencyIDComboBox.ControlPermissions.ApplyPermissionType()
                _fields.GiftAmtTextBox.ControlPermissions.ApplyPermissionType()
                _fields.GiftDateDatePicker.ControlPermissions.ApplyPermissionType()
                _fields.GiftDescTextBox.ControlPermissions.ApplyPermissionType()
                _fields.GiftReasonTextTextBox.ControlPermissions.ApplyPermissionType()
                _fields.GiftToFromTextTextBox.ControlPermissions.ApplyPermissionType()
                _fields.OtherRelationshipTextTextBox.ControlPermissions.ApplyPermissionType()
                _fields.TaxRelationshipIDComboBox.ControlPermissions.ApplyPermissionType()
                _fields.TSJTypeIDComboBox.ControlPermissions.ApplyPermissionType()
                _fields.MainSaveButton.ControlPermissions.ApplyPermissionType()
                _fields.MainDeleteButton.ControlPermissions.ApplyPermissionType()


            Catch ex As TELRAREL.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, ,
                                       "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxGift_ToPerson\TaxGift_ToPerson.Editor\BusinessLogic.vb",
                                       "RefreshState")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, ,,,,
                                       "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxGift_ToPerson\TaxGift_ToPerson.Editor\BusinessLogic.vb",
                                       "RefreshState")
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Saves only when Save's current permission is Full and the binder's pre-save step agrees;
        ''' AndAlso skips Main_PreSave when the permission check fails. After a successful save, the
        ''' dialog either closes with OK, reloads the saved record, or resets.
        ''' </summary>
        Public Sub MainSaveButton_Click(sender As Object, e As System.EventArgs)
#Region "Class Constants"


#End Region

#Region "Main Ctrl Vars"

            ' Always True here, so the branches after the save depend only on success and on the
            ' two configuration flags.
            Dim loadParent As Boolean = True

#End Region

#Region "Error Handling"


                Dim _fields As Fields = _cfg.Fields

#End Region

            If _fields.MainSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Full AndAlso _cfg.DataBinder.Main_PreSave() Then
                ' No try/catch wraps the save, so an exception from the binder propagates to the
                ' caller. When the save is reached through KeyDown, it is caught there.
                Dim successful As Boolean = _cfg.DataBinder.Main_Save()

                If successful And loadParent Then
                    ' Setting DialogResult closes a dialog that was shown modally and returns OK
                    ' to the form that opened it.
                    If _cfg.IsCloseOnSave Then
                        _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.OK

                    ElseIf Not _cfg.IsResetOnSave Then
                        ' Clearing IsInitialised and passing the current TaxGiftID in the spawn
                        ' parameters makes the refresh reload the record that was just saved.
                        _cfg.IsInitialised = False
                        _cfg.SpawnParameters.TaxGiftID = _fields.TaxGiftID
                        _cfg.Refresh()

                    End If
                End If

                ' This block is separate from the one above, so with IsResetOnSave True the screen
                ' reinitialises without carrying the ID forward. Trace: with IsCloseOnSave False
                ' and IsResetOnSave True, the ElseIf above is skipped and only this block runs.
                ' With both flags True, the result is set to OK and this refresh still runs.
                If successful And loadParent AndAlso _cfg.IsResetOnSave Then
                    _cfg.IsInitialised = False
                    _cfg.Refresh()
                End If


            End If

        End Sub

        ''' <summary>
        ''' Discards edits without asking, even when the binder is dirty, and closes the dialog with
        ''' Cancel as its result.
        ''' </summary>
        Public Sub CancelButton_Click(sender As Object, e As System.EventArgs)
#Region "Class Constants"


#End Region

#Region "Main Ctrl Vars"


#End Region

#Region "Error Handling"


                Dim _fields As Fields = _cfg.Fields

#End Region

            _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.Cancel
            _cfg.DialogForm.Close()

        End Sub

        ''' <summary>
        ''' Deletes only after a Yes answer, and sets OK only when the binder's Delete returns True.
        ''' A No answer or a failed delete leaves the dialog open, with no result set here.
        ''' </summary>
        Public Sub DeleteButton_Click(sender As Object, e As System.EventArgs)
#Region "Class Constants"


#End Region

#Region "Main Ctrl Vars"


#End Region

#Region "Error Handling"


                Dim _fields As Fields = _cfg.Fields

#End Region

            Dim resp As System.Windows.Forms.DialogResult = RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?", False)
            If resp = System.Windows.Forms.DialogResult.Yes Then
                ' Setting DialogResult to OK closes a modally shown dialog, so the opener sees the
                ' same result as after a save that closes the dialog.
                If _cfg.DataBinder.Delete() Then
                    _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.OK
                End If
            End If

        End Sub

    End Class
End Namespace
