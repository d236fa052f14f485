' Moves data between the data layer and the qualified health plan editor's fields. RefreshControls
' resets fields on first initialisation, loads the tax return row into the shared SCREENDATA
' cache, then fills the flag fields and both yes/no combo boxes from it. Main_PreSave and
' Main_Save run on save: Main_Save writes both combo selections with the current tax return ID,
' then keeps the returned ID.
Imports RalnoRo.WinForms.ExtensionMethods
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.Reporting.Helpers
Imports RalnoRo.Reporting.Enumerations
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures

Namespace TaxReturn_QualifiedHealthPlan.Editor

  Public Class DataBinder

    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Cleared after each completed refresh and each successful save; this class never sets it to
    ''' True.
    ''' </summary>
    Public Property IsDirty As Boolean = False

    Public Sub New(configuration As Configuration)
      _cfg = configuration
      IsDirty = False
    End Sub

    ''' <summary>
    ''' Stores the tax return's row in SCREENDATA.CacheItem, or clears it when there is no ID. A
    ''' failed read, or a result that is not a single row, raises ScreenDataException.
    ''' </summary>
    Private Sub LoadScreenData()
      With _cfg.Fields
        If .TaxReturnID IsNot Nothing Then
          Dim result = RENNONOR.DataLayer.TaxReturn_QualifiedHealthPlan.Get(.TaxReturnID)
          If result.Success = False Then Throw New TELRAREL.Common.Structures.ScreenDataException(result)
          If result.IsSingleRow = False Then Throw New TELRAREL.Common.Structures.ScreenDataException(result, True)
          SCREENDATA.CacheItem = result
        Else
          SCREENDATA.CacheItem = Nothing
        End If
      End With
    End Sub

    Public Sub RefreshControls()
      With _cfg.Fields

        ' Event suppression stays on while the controls are filled. It is switched back off on
        ' every exit: the normal end, the abort exit, and the Catch before the rethrow.
        WFSV.IsSuppressEvents = True
        Try

        ' Fields are cleared and the ID is taken from the spawn parameters only on first
        ' initialisation. Later refreshes keep the current ID, such as one set by Main_Save.
        If _cfg.IsInitialised = False Then
          .ClientID = Nothing
          .IsNotValidNationality = False
          .TaxReturnID = Nothing
          .TaxReturnStatusID_IsFinal = False
          .QualifiedHealthPlanAdvancePaymentYNAnswerIDComboBox.SelectedValue = Nothing
          .QualifiedHealthPlanYNAnswerIDComboBox.SelectedValue = Nothing

          .TaxReturnID = _cfg.SpawnParameters.TaxReturnID
        End If

        LoadScreenData()

        ' The abort check runs after loading, so the cache may already have been replaced when
        ' this exits early.
        If _cfg.IsAbortAndClose = True Then
          WFSV.IsSuppressEvents = False
          Exit Sub
        End If

        If .TaxReturnID IsNot Nothing Then .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxReturn_QualifiedHealthPlan.Fields.CLIENTID, True)
        If .TaxReturnID IsNot Nothing Then .IsNotValidNationality = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.TaxReturn_QualifiedHealthPlan.Fields.ISNOTVALIDNATIONALITY, True)
        If .TaxReturnID IsNot Nothing Then .TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.TaxReturn_QualifiedHealthPlan.Fields.TAXRETURNSTATUSID_ISFINAL, True)

        ' Each combo gets its own YNAnswer lookup, using YNANSWERID as the value and YNANSWERNAME
        ' as the text. The saved answer is selected only when a tax return ID exists.
        SCREENDATA.QualifiedHealthPlanAdvancePaymentYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True)
        If SCREENDATA.QualifiedHealthPlanAdvancePaymentYNAnswerIDComboBox_CACHEITEM.Success = False Then Throw New TELRAREL.Common.Structures.ScreenDataException(SCREENDATA.QualifiedHealthPlanAdvancePaymentYNAnswerIDComboBox_CACHEITEM)
        .QualifiedHealthPlanAdvancePaymentYNAnswerIDComboBox.Initialize(SCREENDATA.QualifiedHealthPlanAdvancePaymentYNAnswerIDComboBox_CACHEITEM.Data, TELRAREL.Common.DAL.Silos.YNAnswer.Fields.YNANSWERID, TELRAREL.Common.DAL.Silos.YNAnswer.Fields.YNANSWERNAME)
        If .TaxReturnID IsNot Nothing Then .QualifiedHealthPlanAdvancePaymentYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxReturn_QualifiedHealthPlan.Fields.QUALIFIEDHEALTHPLANADVANCEPAYMENTYNANSWERID, True)

        SCREENDATA.QualifiedHealthPlanYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True)
        If SCREENDATA.QualifiedHealthPlanYNAnswerIDComboBox_CACHEITEM.Success = False Then Throw New TELRAREL.Common.Structures.ScreenDataException(SCREENDATA.QualifiedHealthPlanYNAnswerIDComboBox_CACHEITEM)
        .QualifiedHealthPlanYNAnswerIDComboBox.Initialize(SCREENDATA.QualifiedHealthPlanYNAnswerIDComboBox_CACHEITEM.Data, TELRAREL.Common.DAL.Silos.YNAnswer.Fields.YNANSWERID, TELRAREL.Common.DAL.Silos.YNAnswer.Fields.YNANSWERNAME)
        If .TaxReturnID IsNot Nothing Then .QualifiedHealthPlanYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxReturn_QualifiedHealthPlan.Fields.QUALIFIEDHEALTHPLANYNANSWERID, True)

        WFSV.IsSuppressEvents = False
        IsDirty = False
        Catch
          WFSV.IsSuppressEvents = False
          Throw
        End Try
      End With
    End Sub

    Public Sub SetControlInitialValues()
    End Sub

    Public Function Main_PreSave() As Boolean
      With _cfg.Fields
        Dim errors As New List(Of String)

        If errors.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbCrLf, errors))
        Return errors.Count = 0
      End With
    End Function

    Public Function Main_Save() As Boolean

      With _cfg.Fields
        ' Arguments are the plan answer, then the advance payment answer, then the tax return ID,
        ' which is Nothing for a new record.
        Dim result = RENNONOR.DataLayer.TaxReturn_QualifiedHealthPlan.Save(.QualifiedHealthPlanYNAnswerIDComboBox.SelectedValue, .QualifiedHealthPlanAdvancePaymentYNAnswerIDComboBox.SelectedValue, .TaxReturnID)
        If result.Success = True Then
          .TaxReturnID = result.ReturnValue
          IsDirty = False
        Else
          ' Only non-validation failures are logged, but the user message is shown for every
          ' failure.
          If result.IsNotValidation = True Then
            MainForm.LogScreenProcResultError(result)
          End If
          MessageBoxHelper.ShowOK(result.UserErrorMessage)
        End If

        ' Copied whether or not the save succeeded.
        _cfg.HasRowVersionValidation = result.HasRowVersionValidation
        Return result.Success
      End With

    End Function

  End Class

End Namespace
