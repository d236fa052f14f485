' Moves the tax return's unemployment-benefit answer between the data layer and the editor
' controls. RefreshControls resets the fields on first load and fetches the record into the shared
' CacheItem through LoadScreenData. It then fills the Yes/No combo from its own cached list and
' selects the stored answer. Main_Save writes the chosen answer and adopts the returned ID.
' IsDirty is cleared after a full load and after a successful save.
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Silos.TaxReturn_USUnemploymentBenefit

Namespace TaxReturn_USUnemploymentBenefit.Editor
    Public Class DataBinder
        Private ReadOnly _cfg As Configuration
        Public Property IsDirty As Boolean = False

        Public Sub New(configuration As Configuration)
            _cfg = configuration
            IsDirty = False
        End Sub

        ''' <summary>
        ''' Throws a ScreenDataException when the fetch fails or does not return exactly one row.
        ''' With no TaxReturnID, the shared cache is cleared instead.
        ''' </summary>
        Private Sub LoadScreenData()
            With _cfg.Fields
                If .TaxReturnID.HasValue Then
                    Dim ci = RENNONOR.DataLayer.TaxReturn_USUnemploymentBenefit.Get(.TaxReturnID, Nothing)
                    If Not ci.Success Then Throw New TELRAREL.Common.Structures.ScreenDataException(ci, False, False)
                    If Not ci.IsSingleRow Then Throw New TELRAREL.Common.Structures.ScreenDataException(ci, True, False)
                    CacheItem = ci
                Else
                    CacheItem = Nothing
                End If
            End With
        End Sub
        Public Sub RefreshControls()
            With _cfg.Fields
                ' Setting SelectedValue below must not fire the combo's change handler. The
                ' Finally block restores events even when an exception escapes.
                WFSV.IsSuppressEvents = True
                Try

                ' First load only: the derived flags and the answer are cleared before the
                ' TaxReturnID is taken from the spawn parameters, so no values from an earlier use
                ' survive.
                If _cfg.IsInitialised = False Then
                    .IsNotValidNationality = False
                    .TaxReturnID = Nothing
                    .TaxReturnStatusID_IsFinal = False
                    .USUnemploymentBenefitYNAnswerIDComboBox.SelectedValue = Nothing
                    .TaxReturnID = _cfg.SpawnParameters.TaxReturnID
                End If

                LoadScreenData()
                ' Stops filling controls once an abort has been flagged.
                If _cfg.IsAbortAndClose Then
                    WFSV.IsSuppressEvents = False
                    Exit Sub
                End If

                ' The flags are read only when a record exists; otherwise they keep the values
                ' they had before this refresh.
                If .TaxReturnID.HasValue Then .IsNotValidNationality = CacheItem.GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.TaxReturn_USUnemploymentBenefit.Fields.ISNOTVALIDNATIONALITY, True)
                If .TaxReturnID.HasValue Then .TaxReturnStatusID_IsFinal = CacheItem.GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.TaxReturn_USUnemploymentBenefit.Fields.TAXRETURNSTATUSID_ISFINAL, True)

                'Load USUnemploymentBenefitYNAnswerIDComboBox
                USUnemploymentBenefitYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
                If Not USUnemploymentBenefitYNAnswerIDComboBox_CACHEITEM.Success Then Throw New TELRAREL.Common.Structures.ScreenDataException(USUnemploymentBenefitYNAnswerIDComboBox_CACHEITEM, False, False)
                ' The combo gets its ID and name columns before its value is set, so the stored ID
                ' can match an item.
                .USUnemploymentBenefitYNAnswerIDComboBox.Initialize(USUnemploymentBenefitYNAnswerIDComboBox_CACHEITEM.Data, TELRAREL.Common.DAL.Silos.YNAnswer.Fields.YNANSWERID, TELRAREL.Common.DAL.Silos.YNAnswer.Fields.YNANSWERNAME)
                ' Read as Integer?, so a null stored answer leaves no item selected.
                If .TaxReturnID.HasValue Then .USUnemploymentBenefitYNAnswerIDComboBox.SelectedValue = CacheItem.GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxReturn_USUnemploymentBenefit.Fields.USUNEMPLOYMENTBENEFITYNANSWERID, True)

                WFSV.IsSuppressEvents = False
                IsDirty = False
                Finally
                    WFSV.IsSuppressEvents = False
                End Try
            End With
        End Sub

        Public Sub SetControlInitialValues()
        End Sub

        ''' <summary>
        ''' Any collected message is shown, joined by line breaks, and blocks the save. With an
        ''' empty list it returns True.
        ''' </summary>
        Public Function Main_PreSave() As Boolean
            Dim Messages As New List(Of String)
            With _cfg.Fields

            End With
            If Messages.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbCrLf, Messages), False)
            Return (Messages.Count = 0)
        End Function

        Public Function Main_Save() As Boolean
            With _cfg.Fields

                ' TaxReturnID may be Nothing here. On success the returned value replaces it, so
                ' later saves target the same row.
                Dim result As TELRAREL.Common.DAL.Framework.ProcResult = RENNONOR.DataLayer.TaxReturn_USUnemploymentBenefit.Save(.TaxReturnID, .USUnemploymentBenefitYNAnswerIDComboBox.SelectedValue, Nothing, Nothing)
                If result.Success Then
                    .TaxReturnID = result.ReturnValue
                    IsDirty = False
                Else
                    ' Validation failures are not logged, but the user sees the message in every
                    ' failure case.
                    If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
                    MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
                End If

                ' Recorded whether or not the save succeeded.
                _cfg.HasRowVersionValidation = result.HasRowVersionValidation
                Return result.Success
            End With
        End Function

    End Class
End Namespace
