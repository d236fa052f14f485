' Moves data between the HSA distribution editor's controls and the data layer, keeping fetched
' records in the shared SCREENDATA module. RefreshControls resets the controls on first load and
' reloads the tax return record through LoadScreenData. It then copies the record's values into
' the controls and fills the yes/no combo box from its own list, with events suppressed throughout
' so handlers do not fire. Main_PreSave must pass before Main_Save sends the answer and expense
' amount to the data layer and takes back the saved ID. IsDirty is cleared after a full refresh
' and after a successful save.
Option Explicit On
Option Infer Off
Option Strict Off
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Tools
Imports RalnoRo.WinForms.Controls.Labels


Namespace TaxReturn_HSADistribution.Editor


Public Class DataBinder

  ''' <summary>
  ''' Shared editor configuration that supplies the fields, spawn parameters and abort/initialised
  ''' flags used by every method here.
  ''' </summary>
  Private ReadOnly _cfg As Configuration
  ''' -----------------------------------------------------------------------------
  ''' Property:  IsDirty
  ''' -----------------------------------------------------------------------------
  ''' <summary>
  ''' Gets or sets a value indicating whether this instance is dirty.
  ''' </summary> 
  ''' <value><c>true</c> if this instance is dirty; otherwise, <c>false</c>.</value>
  ''' -----------------------------------------------------------------------------
  Public Property IsDirty As Boolean = False

  Public Sub New(configuration As Configuration)
    _cfg = configuration
    IsDirty = False
  End Sub

#Region "Screen Data"

  ''' <summary>
  ''' With a TaxReturnID, the record must load successfully and as exactly one row, or a
  ''' ScreenDataException is thrown; with no ID the cached record is cleared, and every later read
  ''' of it is guarded by the ID check.
  ''' </summary>
  Private Sub LoadScreenData()
    With _cfg.Fields
      ' Editor
      If .TaxReturnID IsNot Nothing Then
        Dim result As CacheItem = RENNONOR.DataLayer.TaxReturn_HSADistribution.[Get](.TaxReturnID, Nothing)
        If Not result.Success Then Throw New ScreenDataException(result, False, False)
        If (Not result.IsSingleRow) Then Throw New ScreenDataException(result, True, False)
        SCREENDATA.CacheItem = result
      Else
        SCREENDATA.CacheItem = Nothing
      End If
    End With
  End Sub

#End Region

#Region "User Interface"

  Public Sub RefreshControls()
    With _cfg.Fields
      'Suppress events
      WFSV.IsSuppressEvents = True
      ' Any failure re-enables events before rethrowing, so the form is not left with its handlers
      ' silenced.
      Try
      ' Form Load
      If Not _cfg.IsInitialised Then
        ' Reinitialise fields
        .IsNotValidNationality = False
        ' The ID is cleared and then reassigned from the spawn parameters, so a first load without
        ' a spawned ID starts as a new record.
        .TaxReturnID = Nothing
        .TaxReturnStatusID_IsFinal = False
        ' Set the default values of all controls in the UI
        .HSADistributionExpenseAmtTextBox.Value = Nothing
        .HSADistributionPriorYearExpenseAmtTextBox.Value = Nothing
        .HSADistributionYNAnswerIDComboBox.SelectedValue = Nothing
        ' Set parameters to fields
        .TaxReturnID = _cfg.SpawnParameters.TaxReturnID
      End If

      'Arguments may have been over written in InitialiseConfiguration, Reload Screen Data
      LoadScreenData()

      ' The abort check comes after the reload, and its early exit bypasses the resume step at the
      ' end, so events are re-enabled here; IsDirty is left unchanged on this path.
      If _cfg.IsAbortAndClose Then
        WFSV.IsSuppressEvents = False
        Exit Sub
      End If

      'Load Data (Page Data)
      If .TaxReturnID IsNot Nothing Then .IsNotValidNationality = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Global.TELRAREL.Common.DAL.Silos.TaxReturn_HSADistribution.Fields.ISNOTVALIDNATIONALITY, True)
      ' Each saved value is copied only when a record exists; a new record keeps the defaults set
      ' during form load.
      If .TaxReturnID IsNot Nothing Then .TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Global.TELRAREL.Common.DAL.Silos.TaxReturn_HSADistribution.Fields.TAXRETURNSTATUSID_ISFINAL, True)
      If .TaxReturnID IsNot Nothing Then .HSADistributionExpenseAmtTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Global.TELRAREL.Common.DAL.Silos.TaxReturn_HSADistribution.Fields.HSADISTRIBUTIONEXPENSEAMT, True)
      If .TaxReturnID IsNot Nothing Then .HSADistributionPriorYearExpenseAmtTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Global.TELRAREL.Common.DAL.Silos.TaxReturn_HSADistribution.Fields.HSADISTRIBUTIONPRIORYEAREXPENSEAMT, True)

      ' Cache "HSADistributionYNAnswerIDComboBox"
      SCREENDATA.HSADistributionYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.[Get](False, Nothing, True, Nothing)
      ' The yes/no list is fetched on every refresh, even with no record, and a failed fetch
      ' aborts the refresh.
      If Not SCREENDATA.HSADistributionYNAnswerIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.HSADistributionYNAnswerIDComboBox_CACHEITEM, False, False)
      ' The list is bound with the answer ID as the value and the name as the display text before
      ' the saved answer is selected below, so the selection has entries to match.
      .HSADistributionYNAnswerIDComboBox.Initialize(SCREENDATA.HSADistributionYNAnswerIDComboBox_CACHEITEM.Data, YNAnswer.Fields.YNANSWERID, YNAnswer.Fields.YNANSWERNAME)

      ' Attach and load data to "HSADistributionYNAnswerIDComboBox"
      If .TaxReturnID IsNot Nothing Then .HSADistributionYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Global.TELRAREL.Common.DAL.Silos.TaxReturn_HSADistribution.Fields.HSADISTRIBUTIONYNANSWERID, True)

      Catch
        WFSV.IsSuppressEvents = False
        Throw
      End Try

      'Resume events
      WFSV.IsSuppressEvents = False
      ' Cleared last, so the value changes made while loading do not count as user edits.
      Me.IsDirty = False
    End With
  End Sub

  Public Sub SetControlInitialValues()
  End Sub

#End Region

#Region "Save"

  ''' <summary>
  ''' The only check is the expense amount against the control's minimum; an empty amount passes.
  ''' For example, with a minimum of 0 and an entry of -5, one line is shown and False is returned.
  ''' All errors are joined into a single message box.
  ''' </summary>
  Public Function Main_PreSave() As Boolean
    With _cfg.Fields
      Dim errors As New List(Of String)
      ' Editor
      If .HSADistributionExpenseAmtTextBox.Value IsNot Nothing AndAlso .HSADistributionExpenseAmtTextBox.Value < .HSADistributionExpenseAmtTextBox.MinValue Then errors.Add($"* Expenses Paid in USD is less than the minimum value ({ .HSADistributionExpenseAmtTextBox.MinValue})")
      If (errors.Count > 0) Then MessageBoxHelper.ShowOK(String.Join(vbNewLine, errors), False)
      Return (errors.Count = 0)
    End With

  End Function

  ''' -----------------------------------------------------------------------------
  ''' Function:  Main_Save
  ''' -----------------------------------------------------------------------------
  ''' <summary>
  ''' Executes the save process
  ''' </summary>
  ''' -----------------------------------------------------------------------------
  Public Function Main_Save() As Boolean
    With _cfg.Fields
      ' Only the yes/no answer and the current expense amount are sent; the prior-year amount is
      ' loaded into its box but not passed. A Nothing TaxReturnID is sent for a record that has
      ' not yet been saved.
      Dim result As ProcResult = RENNONOR.DataLayer.TaxReturn_HSADistribution.Save(
                                          .TaxReturnID,
                                          .HSADistributionYNAnswerIDComboBox.SelectedValue,
                                          .HSADistributionExpenseAmtTextBox.Value,
                                          Nothing,
                                          Nothing)
      If result.Success Then
        ' The returned ID is stored so that later saves of a new record use its assigned ID.
        .TaxReturnID = result.ReturnValue
        Me.IsDirty = False
      Else
        ' Only non-validation failures are logged, but the user is shown a message on every
        ' failure.
        If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
        MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
      End If
      ' The row-version flag is copied whether or not the save succeeded.
      _cfg.HasRowVersionValidation = result.HasRowVersionValidation
      Return result.Success
    End With
  End Function

#End Region

End Class

End Namespace
