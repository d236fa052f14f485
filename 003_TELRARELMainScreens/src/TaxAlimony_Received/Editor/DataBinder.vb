' Moves one alimony-received record between the data layer and the editor's screen fields, which
' are held in the shared configuration. RefreshControls resets the fields on the first refresh and
' loads the record through LoadScreenData. It then fills the two lookup combo boxes and copies the
' cached values into the controls while events are suppressed. A new record instead takes its tax
' return and flags from the spawn parameters and the tax return row. Main_PreSave validates,
' Main_Save persists and keeps the returned ID, Delete removes the row, and IsDirty is cleared
' after a refresh or a successful save.
Option Explicit On

Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.DTO
Imports TELRAREL.Common.Helpers

Namespace TaxAlimony_Received.Editor

    Public Class DataBinder

#Region " Class Constants "
#End Region ' Class Constants

#Region " Class Fields "

        ''' <summary>
        ''' Holds the Fields bag and the flags (IsInitialised, IsAbortAndClose, SpawnParameters,
        ''' HasRowVersionValidation) that this binder shares with the editor; every method reads
        ''' through it.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        Private _IsDirty As Boolean

#End Region ' Class Fields

#Region " Class Properties "

        Public Property IsDirty As Boolean
            Get
                Return _IsDirty
            End Get
            Set(value As Boolean)
                _IsDirty = value
            End Set
        End Property

#End Region ' Class Properties

#Region " Class Constructor "

        ''' <summary>
        ''' The configuration is assigned once and dereferenced by every method, so it must not be
        ''' Nothing.
        ''' </summary>
        Sub New(configuration As Configuration)
            IsDirty = False
            _cfg = configuration
            IsDirty = False
        End Sub

#End Region ' Class Constructor

#Region " Public Methods "

#Region " Refresh Methods "

        ''' <summary>
        ''' Fetches the record when an ID is set and throws ScreenDataException if the call fails or
        ''' does not return exactly one row; with no ID the cache is cleared, and RefreshControls
        ''' never reads it in that case.
        ''' </summary>
        Private Sub LoadScreenData()
            With _cfg.Fields

                If Not .TaxAlimonyID Is Nothing Then
                    Dim result = RENNONOR.DataLayer.TaxAlimony.Get(.TaxAlimonyID)
                    If Not result.Success Then Throw New TELRAREL.Common.Structures.ScreenDataException(result)
                    If Not result.IsSingleRow Then Throw New TELRAREL.Common.Structures.ScreenDataException(result, True)
                    SCREENDATA.CacheItem = result
                Else
                    SCREENDATA.CacheItem = Nothing
                End If

            End With
        End Sub

        Public Sub RefreshControls()
            With _cfg.Fields

                ' Suppresses control events so the programmatic assignments below do not run
                ' change handlers; the early return below restores this before leaving.
                WFSV.IsSuppressEvents = True

                ' If this is the initial refresh then reset controls
                If Not _cfg.IsInitialised Then
                    .ClientID = Nothing
                    .HasProformaData = False
                    .TaxAlimonyID = Nothing
                    .TaxReturnID = Nothing
                    .AgreementDateDatePicker.Value = Nothing
                    .AlimonyAmtTextBox.Value = Nothing
                    .CurrencyIDComboBox.SelectedValue = Nothing
                    .PriorYearAlimonyAmtUSDTextBox.Value = Nothing
                    .TSJTypeIDComboBox.SelectedValue = Nothing
                    .InclSpouse_IsNo = False
                    .TaxReturnStatusID_IsFinal = False
                    .VersionNo = Nothing
                    .TaxAlimonyID = _cfg.SpawnParameters.TaxAlimonyID
                End If

                LoadScreenData()

                ' If the configuration has been flagged to abort, events are turned back on and no
                ' values are bound.
                If _cfg.IsAbortAndClose Then
                    WFSV.IsSuppressEvents = False
                    Return
                End If

                ' Each field of an existing record is read from the single cached row; the Nothing
                ' check on TaxAlimonyID repeats on every line because a new record has no cached
                ' row.
                If Not .TaxAlimonyID Is Nothing Then .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxAlimony.Fields.CLIENTID, True)
                If Not .TaxAlimonyID Is Nothing Then .HasProformaData = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.TaxAlimony.Fields.HASPROFORMADATA, True)
                If Not .TaxAlimonyID Is Nothing Then .TaxReturnID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxAlimony.Fields.TAXRETURNID, True)
                ' A new record takes its tax return only on the first refresh; later refreshes
                ' keep whatever TaxReturnID already holds.
                If .TaxAlimonyID Is Nothing AndAlso Not _cfg.IsInitialised Then .TaxReturnID = _cfg.SpawnParameters.TaxReturnID
                If Not .TaxAlimonyID Is Nothing Then .AgreementDateDatePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of DateTime?)(TELRAREL.Common.DAL.Silos.TaxAlimony.Fields.AGREEMENTDATE, True)
                If Not .TaxAlimonyID Is Nothing Then .AlimonyAmtTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(TELRAREL.Common.DAL.Silos.TaxAlimony.Fields.ALIMONYAMT, True)
                ' Lookup lists are reloaded on every refresh, and each combo box is initialised
                ' before its SelectedValue is set so the stored ID can match an item in the list.
                SCREENDATA.CurrencyIDComboBox_CACHEITEM = RENNONOR.DataLayer.Currency.Get()
                If Not SCREENDATA.CurrencyIDComboBox_CACHEITEM.Success Then Throw New TELRAREL.Common.Structures.ScreenDataException(SCREENDATA.CurrencyIDComboBox_CACHEITEM)
                .CurrencyIDComboBox.Initialize(SCREENDATA.CurrencyIDComboBox_CACHEITEM.Data, TELRAREL.Common.DAL.Silos.Currency.Fields.CURRENCYID, TELRAREL.Common.DAL.Silos.Currency.Fields.CURRENCYCODE)
                If Not .TaxAlimonyID Is Nothing Then .CurrencyIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxAlimony.Fields.CURRENCYID, True)
                If Not .TaxAlimonyID Is Nothing Then .PriorYearAlimonyAmtUSDTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(TELRAREL.Common.DAL.Silos.TaxAlimony.Fields.PRIORYEARALIMONYAMTUSD, True)
                SCREENDATA.TSJTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.TSJType.Get(, True)
                If Not SCREENDATA.TSJTypeIDComboBox_CACHEITEM.Success Then Throw New TELRAREL.Common.Structures.ScreenDataException(SCREENDATA.TSJTypeIDComboBox_CACHEITEM)
                .TSJTypeIDComboBox.Initialize(SCREENDATA.TSJTypeIDComboBox_CACHEITEM.Data, TELRAREL.Common.DAL.Silos.TSJType.Fields.TSJTYPEID, TELRAREL.Common.DAL.Silos.TSJType.Fields.TSJTYPENAME)
                If Not .TaxAlimonyID Is Nothing Then .TSJTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxAlimony.Fields.TSJTYPEID, True)
                If Not .TaxAlimonyID Is Nothing Then .InclSpouse_IsNo = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.TaxAlimony.Fields.INCLSPOUSE_ISNO, True)
                ' For a new record under a tax return, such as TaxReturnID 42, the spouse flag,
                ' the final-status flag and VersionNo come from TaxReturn_Simple row 42; each of
                ' these three lines makes its own call.
                If .TaxAlimonyID Is Nothing AndAlso Not .TaxReturnID Is Nothing Then .InclSpouse_IsNo = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID).GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.TaxReturn_Simple.Fields.INCLSPOUSE_ISNO, True)
                If Not .TaxAlimonyID Is Nothing Then .TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.TaxAlimony.Fields.TAXRETURNSTATUSID_ISFINAL, True)
                If .TaxAlimonyID Is Nothing AndAlso Not .TaxReturnID Is Nothing Then .TaxReturnStatusID_IsFinal = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID).GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.TaxReturn_Simple.Fields.TAXRETURNSTATUSID_ISFINAL, True)
                If Not .TaxAlimonyID Is Nothing Then .VersionNo = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxAlimony.Fields.VERSIONNO, True)
                If .TaxAlimonyID Is Nothing AndAlso Not .TaxReturnID Is Nothing Then .VersionNo = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID).GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxReturn_Simple.Fields.VERSIONNO, True)

                WFSV.IsSuppressEvents = False
                ' The controls now match the stored data, so any earlier edits are no longer
                ' counted as unsaved.
                IsDirty = False

            End With
        End Sub

        ''' <summary>
        ''' Records the current agreement date as the picker's baseline; only this control gets a
        ''' baseline here.
        ''' </summary>
        Public Sub SetControlInitialValues()
            With _cfg.Fields

                .AgreementDateDatePicker.InitialValue = .AgreementDateDatePicker.Value

            End With
        End Sub

#End Region ' Refresh Methods


#Region " Save Methods "

        ''' <summary>
        ''' Collects all messages, shows them together in one box joined by line breaks, and returns
        ''' True only when there are none. The only check is that a non-empty alimony amount is not
        ''' below MinValue: with MinValue 0, an amount of -5 fails and a blank amount passes.
        ''' </summary>
        Public Function Main_PreSave() As Boolean
            With _cfg.Fields
                Dim errors As New List(Of String)

                If Not .AlimonyAmtTextBox.Value Is Nothing AndAlso (.AlimonyAmtTextBox.Value < .AlimonyAmtTextBox.MinValue) Then errors.Add($"* Alimony Amount is less than the minimum value ({ .AlimonyAmtTextBox.MinValue})")

                If errors.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbCrLf, errors))
                Return (errors.Count = 0)
            End With
        End Function

        Public Function Main_Save() As Boolean
            With _cfg.Fields

                ' Only these six values are sent; ClientID, the flags, VersionNo and the
                ' prior-year amount are not. TaxAlimonyID is Nothing for a new record.
                Dim result = RENNONOR.DataLayer.TaxAlimony_Received.Save(.TaxAlimonyID,
                                                          .TaxReturnID,
                                                          .TSJTypeIDComboBox.SelectedValue,
                                                          .CurrencyIDComboBox.SelectedValue,
                                                          .AlimonyAmtTextBox.Value,
                                                          .AgreementDateDatePicker.Value)

                If result.Success Then
                    ' The returned value becomes TaxAlimonyID, so later saves and Delete pass that
                    ' ID.
                    .TaxAlimonyID = result.ReturnValue
                    IsDirty = False
                Else
                    ' Only failures that are not validation failures are logged; the user sees the
                    ' message in either case.
                    If result.IsNotValidation Then LogScreenProcResultError(result)
                    MessageBoxHelper.ShowOK(result.UserErrorMessage)
                End If

                ' The row-version flag is copied whether the save succeeded or not, so the editor
                ' can react to it after a failure.
                _cfg.HasRowVersionValidation = result.HasRowVersionValidation
                Return (result.Success)

            End With
        End Function

        ''' <summary>
        ''' Deletes by the current TaxAlimonyID and reports failures the same way as Main_Save,
        ''' returning False so the caller can keep the editor open.
        ''' </summary>
        Public Function Delete() As Boolean
            Dim result = RENNONOR.DataLayer.TaxAlimony.Delete(_cfg.Fields.TaxAlimonyID)
            If result.Success Then
                Return True
            Else
                If result.IsNotValidation Then LogScreenProcResultError(result)
                MessageBoxHelper.ShowOK(result.UserErrorMessage)
                Return False
            End If
        End Function

#End Region ' Save Methods

#End Region ' Public Methods

    End Class

End Namespace
