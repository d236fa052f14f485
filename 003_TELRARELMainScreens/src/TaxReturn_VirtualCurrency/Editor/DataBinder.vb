' Moves data between the data layer and the editor's controls for one tax return's virtual
' currency details. RefreshControls resets the fields on an uninitialised configuration.
' LoadScreenData then fetches the return into the shared SCREENDATA cache, and the cached values
' and the yes/no list are copied onto the controls. Main_PreSave gates the save, and Main_Save
' writes the notes and the selected answer back. IsDirty is cleared after each refresh and each
' successful save.
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos.TaxReturn_VirtualCurrency
Imports TELRAREL.Common.DAL.Silos.YNAnswer
Imports TELRAREL.Common.Structures
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Controls.Bases
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.GridViews
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Helpers
Imports Telerik.WinControls.UI
Imports TaxReturnFields = TELRAREL.Common.DAL.Silos.TaxReturn_VirtualCurrency.Fields
Imports YNAnswerFields = TELRAREL.Common.DAL.Silos.YNAnswer.Fields

Namespace TaxReturn_VirtualCurrency.Editor
Public Class DataBinder

    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Cleared here, by RefreshControls and by a successful save; nothing in this class sets it to
    ''' True.
    ''' </summary>
    Public Property IsDirty As Boolean = False

    Sub New(configuration As Configuration)
        _cfg = configuration
        IsDirty = False
    End Sub

    ''' <summary>
    ''' Loads the return into SCREENDATA.CacheItem, or clears it when no TaxReturnID is set. A
    ''' failed fetch, or one that does not give a single row, raises ScreenDataException instead of
    ''' leaving a partial cache.
    ''' </summary>
    Private Sub LoadScreenData()
        With _cfg.Fields
            If .TaxReturnID.HasValue Then
                Dim CacheItem = RENNONOR.DataLayer.TaxReturn_VirtualCurrency.Get(.TaxReturnID)
                If Not CacheItem.Success Then
                    Throw New ScreenDataException(CacheItem)
                End If

                If Not CacheItem.IsSingleRow Then
                    Throw New ScreenDataException(CacheItem, True)
                End If

                SCREENDATA.CacheItem = CacheItem
            Else
                SCREENDATA.CacheItem = Nothing
            End If

        End With
    End Sub

    Public Sub RefreshControls()
        With _cfg.Fields
            ' Raised for the whole population and lowered on both exit paths below, so the early
            ' return cannot leave it set.
            WFSV.IsSuppressEvents = True

            ' Only before initialisation are the fields cleared and the return ID taken from the
            ' spawn parameters; later refreshes keep the current TaxReturnID, such as one assigned
            ' by Main_Save.
            If Not _cfg.IsInitialised Then
                .ClientID = Nothing
                .IsNotValidNationality = False
                .TaxReturnID = Nothing
                .TaxReturnStatusID_IsFinal = False
                .VirtualCurrencyNotesTextBox.Value = Nothing
                .VirtualCurrencyYNAnswerIDComboBox.SelectedValue = Nothing

                .TaxReturnID = _cfg.SpawnParameters.TaxReturnID
            End If

            LoadScreenData()
            If _cfg.IsAbortAndClose Then
                WFSV.IsSuppressEvents = False
                Exit Sub
            End If

            ' Each value is read only when a return is loaded, because SCREENDATA.CacheItem is
            ' Nothing otherwise.
            If .TaxReturnID.HasValue Then .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TaxReturnFields.CLIENTID)
            If .TaxReturnID.HasValue Then .IsNotValidNationality = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TaxReturnFields.ISNOTVALIDNATIONALITY)
            If .TaxReturnID.HasValue Then .TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TaxReturnFields.TAXRETURNSTATUSID_ISFINAL)
            If .TaxReturnID.HasValue Then .VirtualCurrencyNotesTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(TaxReturnFields.VIRTUALCURRENCYNOTES)
            SCREENDATA.VirtualCurrencyYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get()
            If Not SCREENDATA.VirtualCurrencyYNAnswerIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.VirtualCurrencyYNAnswerIDComboBox_CACHEITEM)


            ' The list is bound before the selection is applied, so the saved answer ID has an
            ' item to match.
            .VirtualCurrencyYNAnswerIDComboBox.Initialize(SCREENDATA.VirtualCurrencyYNAnswerIDComboBox_CACHEITEM.Data, YNAnswerFields.YNANSWERID, YNAnswerFields.YNANSWERNAME)
            If .TaxReturnID.HasValue Then .VirtualCurrencyYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TaxReturnFields.VIRTUALCURRENCYYNANSWERID)

            WFSV.IsSuppressEvents = False
            IsDirty = False

        End With
    End Sub

    Public Sub SetControlInitialValues()

    End Sub

    Public Function Main_PreSave() As Boolean
        With _cfg.Fields

            Dim ErrorMessages As New List(Of String)

            ' Messages are shown together, one per line, and the save proceeds only when the list
            ' is empty.
            If ErrorMessages.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbCrLf, ErrorMessages))
            Return ErrorMessages.Count = 0
        End With
    End Function

    Public Function Main_Save() As Boolean
        With _cfg.Fields
            ' When no return is loaded, TaxReturnID is passed as Nothing and replaced by the ID
            ' the save hands back, so later saves and refreshes target that row.
            Dim procResult = RENNONOR.DataLayer.TaxReturn_VirtualCurrency.Save(.TaxReturnID, CStr(.VirtualCurrencyNotesTextBox.Value), .VirtualCurrencyYNAnswerIDComboBox.SelectedValue)
            If procResult.Success Then
                .TaxReturnID = procResult.ReturnValue
                IsDirty = False
            Else
                If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)
                MessageBoxHelper.ShowOK(procResult.UserErrorMessage())
            End If
            _cfg.HasRowVersionValidation = procResult.HasRowVersionValidation

            Return procResult.Success
        End With
    End Function

End Class
End Namespace
