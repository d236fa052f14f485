' Moves data between a TaxIRAContribution record and the editor's fields. RefreshControls runs
' with events suppressed: it clears the fields on the first pass, loads the record into
' SCREENDATA.CacheItem, reloads both lookup lists, and copies stored values into the controls. For
' a new record it takes the tax return ID from the spawn parameters instead. Main_PreSave checks
' the amount's minimum, Main_Save writes the record and keeps the returned ID, and Delete removes
' it; failures are shown in a message box.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Controls.Interfaces
Imports TELRAREL.Common
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.DAL.Silos

Namespace TaxIRAContribution.Editor


  Public Class DataBinder

#Region "Constructor"
    Public Sub New(configuration As Configuration)
      _cfg = configuration
      Me._IsDirty = False
    End Sub
#End Region

#Region "Fields"
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Cleared after each refresh and each successful save; Configuration.Refresh reloads the
    ''' controls while it is True.
    ''' </summary>
    Private _IsDirty As Boolean

#End Region

#Region "Properties"

    Public Property IsDirty() As Boolean
      Get
        Return Me._IsDirty
      End Get
      Set(ByVal value As Boolean)
        Me._IsDirty = value
      End Set
    End Property


#End Region

#Region "Current Screen Data"

    ''' <summary>
    ''' A Nothing ID means a new record, so the cache is emptied. A lookup that fails, or that
    ''' returns other than exactly one row, throws ScreenDataException with different flags.
    ''' </summary>
    Private Sub LoadScreenData()
      With _cfg.Fields
        If .TaxIRAContributionID IsNot Nothing Then
          Dim ci = RENNONOR.DataLayer.TaxIRAContribution.Get(.TaxIRAContributionID, Nothing)
          If Not ci.Success Then Throw New ScreenDataException(ci, False, False)
          If Not ci.IsSingleRow Then Throw New ScreenDataException(ci, True, False)
          SCREENDATA.CacheItem = ci
        Else
          SCREENDATA.CacheItem = Nothing
        End If
      End With
    End Sub
#End Region

#Region "Refresh Control Values"

    Public Sub RefreshControls()
      With _cfg.Fields
        WFSV.IsSuppressEvents = True

        ' Runs only on the first pass; the record ID is set from the spawn parameters last, after
        ' every field has been cleared.
        If Not _cfg.IsInitialised Then
          .ClientID = Nothing
          .HasProformaData = False
          .TaxIRAContributionID = Nothing
          .TaxReturnID = Nothing
          .ContributionAmtTextBox.Value = Nothing
          .IRATypeIDComboBox.SelectedValue = Nothing
          .PriorYearContributionAmtTextBox.Value = Nothing
          .TSJTypeIDComboBox.SelectedValue = Nothing
          .InclSpouse_IsNo = False
          .TaxIRAContributionID = _cfg.SpawnParameters.TaxIRAContributionID
        End If

        Me.LoadScreenData()
        ' Events are re-enabled on this early exit because the re-enabling line at the end would
        ' not be reached.
        If _cfg.IsAbortAndClose Then
          WFSV.IsSuppressEvents = False
          Return
        End If

        If .TaxIRAContributionID IsNot Nothing Then .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxIRAContribution.Fields.CLIENTID, True)
        If .TaxIRAContributionID IsNot Nothing Then .HasProformaData = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxIRAContribution.Fields.HASPROFORMADATA, True)
        If .TaxIRAContributionID IsNot Nothing Then .TaxReturnID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxIRAContribution.Fields.TAXRETURNID, True)
        ' A new record takes its TaxReturnID from the spawn parameters only on the first pass, so
        ' later refreshes keep the current value.
        If .TaxIRAContributionID Is Nothing AndAlso Not _cfg.IsInitialised Then .TaxReturnID = _cfg.SpawnParameters.TaxReturnID
        If .TaxIRAContributionID IsNot Nothing Then .ContributionAmtTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.TaxIRAContribution.Fields.CONTRIBUTIONAMT, True)
        ' The lookup lists are fetched again on every refresh. Each combo box is initialised
        ' before its selected value is set, so the stored ID can match an item.
        SCREENDATA.IRATypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.IRAType.Get(Nothing, Nothing)
        If Not SCREENDATA.IRATypeIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.IRATypeIDComboBox_CACHEITEM, False, False)
        .IRATypeIDComboBox.Initialize(SCREENDATA.IRATypeIDComboBox_CACHEITEM.Data, Silos.IRAType.Fields.IRATYPEID, Silos.IRAType.Fields.IRATYPENAME)
        If .TaxIRAContributionID IsNot Nothing Then .IRATypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxIRAContribution.Fields.IRATYPEID, True)
        If .TaxIRAContributionID IsNot Nothing Then .PriorYearContributionAmtTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.TaxIRAContribution.Fields.PRIORYEARCONTRIBUTIONAMT, True)
        SCREENDATA.TSJTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.TSJType.Get(Nothing, True, Nothing)
        If Not SCREENDATA.TSJTypeIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.TSJTypeIDComboBox_CACHEITEM, False, False)
        .TSJTypeIDComboBox.Initialize(SCREENDATA.TSJTypeIDComboBox_CACHEITEM.Data, Silos.TSJType.Fields.TSJTYPEID, Silos.TSJType.Fields.TSJTYPENAME)
        If .TaxIRAContributionID IsNot Nothing Then .TSJTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxIRAContribution.Fields.TSJTYPEID, True)
        If .TaxIRAContributionID IsNot Nothing Then .InclSpouse_IsNo = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxIRAContribution.Fields.INCLSPOUSE_ISNO, True)
        ' A new record under a known tax return takes its spouse flag from that tax return.
        If .TaxIRAContributionID Is Nothing AndAlso .TaxReturnID IsNot Nothing Then .InclSpouse_IsNo = CType(RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID, Nothing), TELRAREL.Common.DAL.Framework.CacheItem).GetSingleValue(Of Boolean)(Silos.TaxReturn_Simple.Fields.INCLSPOUSE_ISNO, True)



        ' The changes made above were programmatic, so events come back on and the screen is
        ' marked clean.
        WFSV.IsSuppressEvents = False
        Me.IsDirty = False
      End With
    End Sub

#End Region

#Region "Set Control Initial Values"

    ''' <summary>
    ''' Called by ShowScreen after the first Refresh; it has no body, so RefreshControls alone sets
    ''' the starting values.
    ''' </summary>
    Public Sub SetControlInitialValues()
    End Sub

#End Region

#Region "Updates to Database"

#Region "Save"

    ''' <summary>
    ''' Main Save Pre Actions
    ''' </summary>
    Public Function Main_PreSave() As Boolean
      ' An empty amount passes. If MinValue were 0, an entry of -5 would add one line and return
      ' False. All messages are joined with line breaks and shown in one box.
      With _cfg.Fields

        Dim messages As New List(Of String)
        If .ContributionAmtTextBox.Value IsNot Nothing AndAlso
          .ContributionAmtTextBox.Value < .ContributionAmtTextBox.MinValue Then
          messages.Add($"* Contribution Amount (USD) is less than the minimum value ({.ContributionAmtTextBox.MinValue})")
        End If

        If messages.Count > 0 Then
          MessageBoxHelper.ShowOK(String.Join(vbCrLf, messages), False)
        End If

        Return messages.Count = 0

      End With
    End Function

    ''' <summary>
    '''  Main Save Actions
    ''' </summary>
    Public Function Main_Save() As Boolean
      With _cfg.Fields
        ' A Nothing ID saves a new record. The returned value becomes the ID, so a later save
        ' updates that row.
        Dim pr = RENNONOR.DataLayer.TaxIRAContribution.Save(.TaxIRAContributionID,
                                          .TaxReturnID,
                                          .TSJTypeIDComboBox.SelectedValue,
                                          .IRATypeIDComboBox.SelectedValue,
                                          .ContributionAmtTextBox.Value,
                                           Nothing,
                                          Nothing)
        If pr.Success Then
          .TaxIRAContributionID = pr.ReturnValue
          Me.IsDirty = False
        Else
          ' Only non-validation failures are logged; validation failures are only shown to the
          ' user.
          If pr.IsNotValidation Then MainForm.LogScreenProcResultError(pr)
          MessageBoxHelper.ShowOK(pr.UserErrorMessage(Nothing, Nothing), False)
        End If
        ' The row-version flag is copied whether the save succeeded or failed.
        _cfg.HasRowVersionValidation = pr.HasRowVersionValidation
        Return pr.Success
      End With
    End Function

#End Region

#Region "Delete"

    Public Function Delete() As Boolean
      With _cfg.Fields
        ' Deletes by the current ID. Returns True on success, or False after showing the error
        ' message.
        Dim pr = RENNONOR.DataLayer.TaxIRAContribution.Delete(.TaxIRAContributionID, Nothing, Nothing)
        If pr.Success Then
          Return True
        Else
          If pr.IsNotValidation Then MainForm.LogScreenProcResultError(pr)
          MessageBoxHelper.ShowOK(pr.UserErrorMessage(Nothing, Nothing), False)
          Return False
        End If
      End With
    End Function

#End Region

#End Region

  End Class 'DataBinder
End Namespace
