' Loads one fragment-field record into the editor's controls and saves edits back through the data
' layer. RefreshControls drives loading. On the first pass it clears the controls and takes the
' record ID from the spawn parameters. LoadScreenData then fetches the row into the module-level
' CacheItem, and each control is filled from it only while an ID is set. On save, Main_PreSave
' runs before Main_Save, and a successful save stores the returned ID.
Imports RalnoRo.WinForms
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures

Namespace DBFragmentField.Editor
    Public Class DataBinder
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Cleared on construction, after every refresh and after a successful save. Nothing in
        ''' this class sets it to True.
        ''' </summary>
        Public Property IsDirty As Boolean = False

        Public Sub New(configuration As Configuration)
            _cfg = configuration
            IsDirty = False
        End Sub

        ''' <summary>
        ''' A failed fetch or a result that is not a single row raises ScreenDataException, and the
        ''' two cases differ in the second argument. With no ID, CacheItem is cleared so a new
        ''' record starts empty.
        ''' </summary>
        Private Sub LoadScreenData()
            With _cfg.Fields
                If .FragmentFieldID IsNot Nothing Then
                    Dim fragmentFieldCacheItem = RENNONOR.DataLayer.DBFragmentField.Get(.FragmentFieldID, Nothing, Nothing)
                    If fragmentFieldCacheItem.Success = False Then Throw New ScreenDataException(fragmentFieldCacheItem, False, False)
                    If fragmentFieldCacheItem.IsSingleRow = False Then Throw New ScreenDataException(fragmentFieldCacheItem, True, False)
                    CacheItem = fragmentFieldCacheItem
                Else
                    CacheItem = Nothing
                End If
            End With
        End Sub

        Public Sub RefreshControls()
            With _cfg.Fields

                ' Events are suppressed while controls are filled in code. The Finally lowers the
                ' flag again even when a load throws or the abort check exits early.
                Settings.WFSV.IsSuppressEvents = True
                Try
                ' Only the first pass blanks the controls and takes the ID from the spawn
                ' parameters. Later refreshes keep the current ID, such as one set by Main_Save.
                If _cfg.IsInitialised = False Then
                    .FragmentFieldID = Nothing
                    .SortOrder = Nothing
                    .BusinessLogicTextTextBox.Value = Nothing
                    .FragmentFieldFullNameTextBox.Value = Nothing
                    .IsCompleteCheckBox.IsChecked = False
                    .ScreenControlIDComboBox.SelectedValue = Nothing
                    .WorkSheetNameTextBox.Value = Nothing
                    .FragmentFieldID = _cfg.SpawnParameters.FragmentFieldID
                End If
                LoadScreenData()
                ' When the configuration is marked to abort and close, stop before any control
                ' reads from CacheItem.
                If _cfg.IsAbortAndClose Then Settings.WFSV.IsSuppressEvents = False : Exit Sub
                If .FragmentFieldID IsNot Nothing Then
                    .SortOrder = CacheItem.GetSingleValue(Of Integer?)(Silos.DBFragmentField.Fields.SORTORDER, True)
                End If
                If .FragmentFieldID IsNot Nothing Then
                    .BusinessLogicTextTextBox.Value = CacheItem.GetSingleValue(Of String)(Silos.DBFragmentField.Fields.BUSINESSLOGICTEXT, True)
                End If
                If .FragmentFieldID IsNot Nothing Then
                    .FragmentFieldFullNameTextBox.Value = CacheItem.GetSingleValue(Of String)(Silos.DBFragmentField.Fields.FRAGMENTFIELDFULLNAME, True)
                End If
                ' With no ID, the check box is reset only on the first pass, so refreshing an
                ' unsaved record keeps what the user ticked.
                If .FragmentFieldID IsNot Nothing Then
                    .IsCompleteCheckBox.IsChecked = CacheItem.GetSingleValue(Of Boolean)(Silos.DBFragmentField.Fields.ISCOMPLETE, True)
                ElseIf _cfg.IsInitialised = False Then
                    .IsCompleteCheckBox.IsChecked = False
                End If
                ' The combo list is fetched on every refresh and loaded before SelectedValue is
                ' set, so the selection matches the current list. Items are keyed by ID and show
                ' the full name.
                ScreenControlIDComboBox_CACHEITEM = RENNONOR.DataLayer.DBScreenControl.Get()
                If ScreenControlIDComboBox_CACHEITEM.Success = False Then Throw New ScreenDataException(ScreenControlIDComboBox_CACHEITEM, False, False)
                .ScreenControlIDComboBox.Initialize(ScreenControlIDComboBox_CACHEITEM.Data, Silos.DBScreenControl.Fields.SCREENCONTROLID, Silos.DBScreenControl.Fields.CONTROLFULLNAME)
                If .FragmentFieldID IsNot Nothing Then
                    .ScreenControlIDComboBox.SelectedValue = CacheItem.GetSingleValue(Of Integer?)(Silos.DBFragmentField.Fields.SCREENCONTROLID, True)
                End If
                If .FragmentFieldID IsNot Nothing Then
                    .WorkSheetNameTextBox.Value = CacheItem.GetSingleValue(Of String)(Silos.DBFragmentField.Fields.WORKSHEETNAME, True)
                End If
                Finally
                Settings.WFSV.IsSuppressEvents = False
                End Try

                IsDirty = False
            End With
        End Sub

        Public Sub SetControlInitialValues()
        End Sub

        Public Function GetScreenSubTitle() As String
            Return CStr(_cfg.Fields.FragmentFieldFullNameTextBox.Value)
        End Function

#Region "Save, Cancel and Close Buttons"

        ''' <summary>
        ''' Collected messages are shown together, one per line, and saving is allowed only when the
        ''' list is empty.
        ''' </summary>
        Public Function Main_PreSave() As Boolean
            With _cfg.Fields
                Dim ValidationErrorList As New List(Of String)

                If ValidationErrorList.Count > 0 Then
                    Helpers.MessageBoxHelper.ShowOK(String.Join(vbNewLine, ValidationErrorList), False)
                End If

                Return ValidationErrorList.Count = 0
            End With
        End Function

        Public Function Main_Save() As Boolean
            With _cfg.Fields
                ' FragmentFieldID is Nothing for a record not yet saved. The full name and
                ' worksheet name are display-only and are not sent.
                Dim pr As ProcResult = RENNONOR.DataLayer.DBFragmentField.Save(
                        CStr(.BusinessLogicTextTextBox.Value), .FragmentFieldID, .IsCompleteCheckBox.IsChecked.Value, .ScreenControlIDComboBox.SelectedValue, .SortOrder)
                If pr.Success Then
                    .FragmentFieldID = pr.ReturnValue
                    IsDirty = False
                Else
                    ' Only non-validation failures are logged, but the user sees a message either
                    ' way.
                    If pr.IsNotValidation Then MainForm.LogScreenProcResultError(pr)
                    Helpers.MessageBoxHelper.ShowOK(pr.UserErrorMessage(Nothing, Nothing), False)
                End If
                ' Copied whether or not the save succeeded.
                _cfg.HasRowVersionValidation = pr.HasRowVersionValidation
                Return pr.Success
            End With
        End Function

#End Region

    End Class
End Namespace
