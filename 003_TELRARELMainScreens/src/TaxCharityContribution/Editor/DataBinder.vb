' Moves a tax charity contribution record between the data layer and the editor's fields.
' RefreshControls clears the fields on first load, takes the record ID from the spawn parameters,
' loads the record into the shared SCREENDATA cache and copies each column into its control with
' events suppressed. A missing ID means a new record, which takes its tax return ID from the spawn
' parameters instead. Main_PreSave checks the amounts before Main_Save writes the fields back, and
' Delete removes the record. IsDirty is cleared after each load and successful save, and
' Configuration.Refresh reads it to decide whether to reload.
Imports System.Collections.Generic
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.Helpers

Namespace TaxCharityContribution.Editor
Public Class DataBinder

    Sub New(configuration As configuration)
        Me._cfg = configuration
        Me.IsDirty = False
    End Sub
    Public Property IsDirty As Boolean = False
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Throws ScreenDataException when the fetch fails or does not return exactly one row; with no
    ''' ID, the cache is emptied instead.
    ''' </summary>
    Private Sub LoadScreenData()
        With _cfg.Fields
            If .TaxCharityContributionID IsNot Nothing Then
                Dim ci = RENNONOR.DataLayer.TaxCharityContribution.Get(.TaxCharityContributionID)
                If ci.Success = False Then Throw New Common.Structures.ScreenDataException(ci)
                If ci.IsSingleRow = False Then Throw New Common.Structures.ScreenDataException(ci, True, False)
                SCREENDATA.CacheItem = ci
            Else
                SCREENDATA.CacheItem = Nothing
            End If
        End With
    End Sub
    Public Sub RefreshControls()
        With _cfg.Fields
            ' Suppressing events keeps the value assignments below from firing the change handlers
            ' that Controller wired to BusinessLogic.
            WFSV.IsSuppressEvents = True
            
            ' Only on first load are the fields cleared and the ID taken from the spawn
            ' parameters; later refreshes keep the current ID, such as one stored by Main_Save.
            If Not _cfg.IsInitialised Then
                .CharityAddressID = Nothing
                .TaxCharityContributionID = Nothing
                .TaxReturnID = Nothing
                .CharityNameTextBox.Value = Nothing
                .CostAmtTextBox.Value = Nothing
                .DonationDateDatePicker.Value = Nothing
                .FairMarketValueTextBox.Value = Nothing
                .NotesTextBox.Value = Nothing
                .PropertyAcquiredDateDatePicker.Value = Nothing
                .CharityFullAddressTextBox.Value = Nothing
                .TaxCharityContributionID = _cfg.SpawnParameters.TaxCharityContributionID
            End If
            
            LoadScreenData()

            ' Event delivery is restored before leaving, because the normal reset at the end is
            ' skipped.
            If _cfg.IsAbortAndClose Then
                WFSV.IsSuppressEvents = False
                Exit Sub		'stop refresh if error is found while loading screen data.
            End If

            ' Each copy is guarded by the ID, so for a new record the controls keep their cleared
            ' or edited values rather than reading an empty cache.
            If .TaxCharityContributionID IsNot Nothing Then .CharityAddressID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxCharityContribution.Fields.CHARITYADDRESSID)
            If .TaxCharityContributionID IsNot Nothing Then .TaxReturnID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxCharityContribution.Fields.TAXRETURNID)
            ' A new record takes its tax return from the spawn parameters, and only on first load.
            If .TaxCharityContributionID Is Nothing AndAlso Not _cfg.IsInitialised Then .TaxReturnID = _cfg.SpawnParameters.TaxReturnID
            If .TaxCharityContributionID IsNot Nothing Then .CharityNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.TaxCharityContribution.Fields.CHARITYNAME)
            If .TaxCharityContributionID IsNot Nothing Then .CostAmtTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.TaxCharityContribution.Fields.COSTAMT)
            If .TaxCharityContributionID IsNot Nothing Then .DonationDateDatePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(Silos.TaxCharityContribution.Fields.DONATIONDATE)
            If .TaxCharityContributionID IsNot Nothing Then .FairMarketValueTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.TaxCharityContribution.Fields.FAIRMARKETVALUE)
            If .TaxCharityContributionID IsNot Nothing Then .NotesTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.TaxCharityContribution.Fields.NOTES)
            If .TaxCharityContributionID IsNot Nothing Then .PropertyAcquiredDateDatePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(Silos.TaxCharityContribution.Fields.PROPERTYACQUIREDDATE)
            If .TaxCharityContributionID IsNot Nothing Then .CharityFullAddressTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.TaxCharityContribution.Fields.CHARITYFULLADDRESS)
            ' For a new record with a charity address ID, the full address is read from the
            ' Address table. On first load that ID has just been cleared, so this applies only on
            ' later refreshes.
            If .TaxCharityContributionID Is Nothing Then
                If .CharityAddressID IsNot Nothing Then .CharityFullAddressTextBox.Value = RENNONOR.DataLayer.Address.Get(.CharityAddressID).GetSingleValue(Of String)(Silos.Address.Fields.FULLADDRESS)
            End If
            WFSV.IsSuppressEvents = false
            Me.IsDirty = False
        End With
    End Sub
	
    ''' <summary>
    ''' Called by ShowScreen after Refresh, so the initial values are the ones just loaded.
    ''' </summary>
    Public Sub SetControlInitialValues()
      With _cfg.Fields
        .DonationDateDatePicker.InitialValue = .DonationDateDatePicker.Value
        .PropertyAcquiredDateDatePicker.InitialValue = .PropertyAcquiredDateDatePicker.Value
    End With
    End Sub
	
    ''' <summary>
    ''' Empty amounts skip the minimum check. Each failure adds one line; all lines are shown
    ''' together in one message box, and the function returns True only when there are none. For
    ''' example, a cost below the minimum gives one line and returns False.
    ''' </summary>
    Public Function Main_PreSave() As Boolean
        With _cfg.Fields
            Dim message As New List(Of String)
            If .CostAmtTextBox.Value IsNot Nothing AndAlso .CostAmtTextBox.Value < .CostAmtTextBox.MinValue Then
                message.Add($"* Cost Value (USD) is less than the minimum value ({.CostAmtTextBox.MinValue})")
            End If
            If .FairMarketValueTextBox.Value IsNot Nothing AndAlso .FairMarketValueTextBox.Value < .FairMarketValueTextBox.MinValue Then
                message.Add($"* Fair Market Value (USD) is less than the minimum value ({.FairMarketValueTextBox.MinValue})")
            End If
          
            If message.Count > 0 Then RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Join(vbNewLine, message))
            Return message.Count = 0
        End With
    End Function
    ''' <summary>
    ''' A Nothing ID saves a new record; on success the returned ID is stored so later saves update
    ''' that same record. On failure, only non-validation errors are logged, but the user message is
    ''' always shown. The row-version flag is copied in both cases.
    ''' </summary>
    Public Function Main_Save() As Boolean
        With _cfg.Fields
            Dim pr = RENNONOR.DataLayer.TaxCharityContribution.Save(.TaxCharityContributionID, .TaxReturnID, .CharityNameTextBox.Value, .CostAmtTextBox.Value, .DonationDateDatePicker.Value, .NotesTextBox.Value, .PropertyAcquiredDateDatePicker.Value, .CharityAddressID, .FairMarketValueTextBox.Value)
            If pr.Success Then
                .TaxCharityContributionID = pr.ReturnValue
                Me.IsDirty = False
            Else
                If pr.IsNotValidation Then MainForm.LogScreenProcResultError(pr)
                RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(pr.UserErrorMessage)
            End If
			_cfg.HasRowVersionValidation = pr.HasRowVersionValidation
            Return pr.Success
        End With
    End Function
	
	''' <summary>
	''' Uses the same error handling as Main_Save, but leaves the fields and IsDirty unchanged on
	''' success.
	''' </summary>
	Public Function Delete() As Boolean
        With _cfg.Fields
		Dim pr = RENNONOR.DataLayer.TaxCharityContribution.Delete(.TaxCharityContributionID)
		If pr.Success Then
			Return True
		Else
			If pr.IsNotValidation Then MainForm.LogScreenProcResultError(pr)
			RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(pr.UserErrorMessage)
			Return False
		End If
        End With
	End Function
End Class
End Namespace
