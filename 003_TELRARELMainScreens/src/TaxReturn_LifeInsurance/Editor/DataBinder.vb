' Moves data between the data layer and the editor's fields: RefreshControls loads one tax
' return's life insurance row and the two lookup lists into SCREENDATA and the Fields controls,
' and Main_Save writes the control values back. Loading runs with WFSV.IsSuppressEvents set so the
' handlers Controller hooks up do not fire while values are assigned, and the flag is reset on
' both normal and failing exits. IsDirty is cleared after each full load and each successful save;
' Configuration.Refresh reads it to decide whether to reload.
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers

Namespace TaxReturn_LifeInsurance.Editor
Public Class DataBinder

    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Fetches the row for the current TaxReturnID; a failed fetch or a result that is not a single
    ''' row raises ScreenDataException, and with no TaxReturnID the cached row is cleared.
    ''' </summary>
    Private Sub LoadScreenData()

        Dim f As Fields = _cfg.Fields
        If f.TaxReturnID IsNot Nothing Then
            Dim cacheItem As DAL.Framework.CacheItem = RENNONOR.DataLayer.TaxReturn_LifeInsurance.Get(f.TaxReturnID)
            If cacheItem.Success = False Then Throw New Structures.ScreenDataException(cacheItem)
            If cacheItem.IsSingleRow = False Then Throw New Structures.ScreenDataException(cacheItem, True)
            SCREENDATA.CacheItem = cacheItem
        Else
            SCREENDATA.CacheItem = Nothing
        End If

    End Sub
#Region "Base Databinding implementaions"
    Public Sub RefreshControls()

        With _cfg.Fields

            WFSV.IsSuppressEvents = True
            Try

            '******************************************************************************************************************
            ' Set any default values for when we initially show the screen.
            '******************************************************************************************************************
            If _cfg.IsInitialised = False Then
                ' On first show every field is reset before TaxReturnID is taken from the spawn
                ' parameters, so nothing carries over from an earlier showing.
                .ClientID = Nothing
                .IsNotValidNationality = False
                .TaxReturnID = Nothing
                .TaxReturnStatusID_IsFinal = False
                .VersionNo = Nothing

                .LifeInsuranceNotesTextBox.Value = Nothing
                .LifeInsuranceTypeIDComboBox.SelectedValue = Nothing
                .LifeInsuranceYNAnswerIDComboBox.SelectedValue = Nothing

                .TaxReturnID = _cfg.SpawnParameters.TaxReturnID
            End If

            ' Throws on a failed or non-single-row fetch; the Catch below restores event handling
            ' before rethrowing to Refresh, which turns it into abort-and-close.
            LoadScreenData()

            ' If the abort state is already set, events are restored and the method returns before
            ' any cached row value is read.
            If _cfg.IsAbortAndClose Then
                WFSV.IsSuppressEvents = False
                Return
            End If

            '*****************************
            ' Load control additional data
            '*****************************
            If .TaxReturnID IsNot Nothing Then .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TaxReturn_LifeInsurance.Fields.CLIENTID)
            If .TaxReturnID IsNot Nothing Then .IsNotValidNationality = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.TaxReturn_LifeInsurance.Fields.ISNOTVALIDNATIONALITY)
            If .TaxReturnID IsNot Nothing Then .TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.TaxReturn_LifeInsurance.Fields.TAXRETURNSTATUSID_ISFINAL)
            If .TaxReturnID IsNot Nothing Then .VersionNo = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TaxReturn_LifeInsurance.Fields.VERSIONNO)

            If .TaxReturnID IsNot Nothing Then .LifeInsuranceNotesTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.TaxReturn_LifeInsurance.Fields.LIFEINSURANCENOTES)

            ' The type lookup list is loaded on every refresh whether or not a row exists, and a
            ' failed fetch aborts the load.
            SCREENDATA.LifeInsuranceTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.LifeInsuranceType.Get(Nothing, Nothing)
            If SCREENDATA.LifeInsuranceTypeIDComboBox_CACHEITEM.Success = False Then Throw New Structures.ScreenDataException(SCREENDATA.LifeInsuranceTypeIDComboBox_CACHEITEM)
            .LifeInsuranceTypeIDComboBox.Initialize(SCREENDATA.LifeInsuranceTypeIDComboBox_CACHEITEM.Data, DAL.Silos.LifeInsuranceType.Fields.LIFEINSURANCETYPEID, DAL.Silos.LifeInsuranceType.Fields.LIFEINSURANCETYPENAME)
            ' The saved type is applied only after Initialize has filled the combo box with its
            ' list.
            If .TaxReturnID IsNot Nothing Then .LifeInsuranceTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TaxReturn_LifeInsurance.Fields.LIFEINSURANCETYPEID)

            SCREENDATA.LifeInsuranceYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
            If SCREENDATA.LifeInsuranceYNAnswerIDComboBox_CACHEITEM.Success = False Then Throw New Structures.ScreenDataException(SCREENDATA.LifeInsuranceYNAnswerIDComboBox_CACHEITEM)
            .LifeInsuranceYNAnswerIDComboBox.Initialize(SCREENDATA.LifeInsuranceYNAnswerIDComboBox_CACHEITEM.Data, DAL.Silos.YNAnswer.Fields.YNANSWERID, DAL.Silos.YNAnswer.Fields.YNANSWERNAME)
            If .TaxReturnID IsNot Nothing Then .LifeInsuranceYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TaxReturn_LifeInsurance.Fields.LIFEINSURANCEYNANSWERID)
            Catch
                ' Restores event handling before the exception reaches the caller, otherwise every
                ' later event would stay suppressed.
                WFSV.IsSuppressEvents = False
                Throw
            End Try

            WFSV.IsSuppressEvents = False

            ' Cleared only after a complete load; an exception leaves the previous value in place.
            _IsDirty = False

        End With

    End Sub
    Public Sub SetControlInitialValues()
        'No Implementation is required at this time.
    End Sub
    Public Function Main_PreSave() As Boolean

        Dim f As Fields = _cfg.Fields
        Dim errors As New List(Of String)
        ' Collected messages are shown together, one per line, and the method returns True only
        ' when the list is empty.
        If errors.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbCrLf, errors))
        Return errors.Count = 0

    End Function
    Public Function Main_Save() As Boolean

        With _cfg.Fields

            Dim result As DAL.Framework.ProcResult = RENNONOR.DataLayer.TaxReturn_LifeInsurance.Save(.TaxReturnID, .LifeInsuranceYNAnswerIDComboBox.SelectedValue, .LifeInsuranceTypeIDComboBox.SelectedValue, .LifeInsuranceNotesTextBox.Value)

            If result.Success Then

                ' The returned value becomes the TaxReturnID, so a save made with no id leaves the
                ' editor holding the one the data layer returned.
                .TaxReturnID = result.ReturnValue
                _IsDirty = False

            Else
                ' Only failures not flagged as validation are logged; the user message is shown in
                ' both cases.
                If result.IsNotValidation Then
                    MainForm.LogScreenProcResultError(result)
                End If
                MessageBoxHelper.ShowOK(result.UserErrorMessage)
            End If

            ' Copied on success and failure alike, so the configuration reflects the last save
            ' attempt.
            _cfg.HasRowVersionValidation = result.HasRowVersionValidation
            Return result.Success

        End With

    End Function
#End Region
    Public Sub New(ByVal configuration As Configuration)
        _cfg = configuration
        _IsDirty = False
    End Sub
    Public Property IsDirty As Boolean = False

End Class
End Namespace
