' Moves one tax property improvement record between the data layer and the editor's Fields.
' RefreshControls clears the fields on the first bind and takes the record ID from the spawn
' parameters. It then loads the row into SCREENDATA.CacheItem, fills the currency and improvement
' type combos, and copies each column into its control. With no ID the editor is adding a record:
' IsActive defaults to True, and TaxPropertyID and the address come from the spawning property.
' Main_PreSave checks the amount, Main_Save writes every field and adopts the returned key, and
' Delete removes the record by its current ID.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports TELRAREL.Main
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Structures

Namespace TaxPropertyImprovement.Editor

  Public Class DataBinder

    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Cleared after each completed bind and each successful save; Configuration.Refresh rebinds
    ''' whenever this is True.
    ''' </summary>
    Public Property IsDirty As Boolean = False

    Public Sub New(configuration As Configuration)

      _cfg = configuration
      IsDirty = False 'Avoid false positive during init

    End Sub

#Region "Private Methods"

    ''' <summary>
    ''' Throws ScreenDataException when the read fails or does not return exactly one row; with no
    ''' ID the cache is set to Nothing, which is why every later column read is guarded by
    ''' TaxPropertyImprovementID.HasValue.
    ''' </summary>
    Private Sub LoadScreenData()

      With _cfg.Fields

        If .TaxPropertyImprovementID.HasValue Then

          Dim cacheItem As CacheItem = RENNONOR.DataLayer.TaxPropertyImprovement.Get(.TaxPropertyImprovementID)

          If Not cacheItem.Success Then Throw New ScreenDataException(cacheItem)
          If Not cacheItem.IsSingleRow Then Throw New ScreenDataException(cacheItem, True)

          SCREENDATA.CacheItem = cacheItem

        Else
          SCREENDATA.CacheItem = Nothing
        End If

      End With

    End Sub

#End Region

#Region "Public Methods"

    Public Sub RefreshControls()

      With _cfg.Fields

        ' With events suppressed, setting control values below does not fire the BusinessLogic
        ' change handlers; the Finally turns them back on even when a load throws.
        WFSV.IsSuppressEvents = True
        Try

        ' Only the first bind resets the fields, so a later refresh keeps the current ID,
        ' including a key adopted by Main_Save.
        If Not _cfg.IsInitialised Then

          .HasProformaData = False
          .IsActive = False
          .TaxPropertyID = Nothing
          .TaxPropertyImprovementID = Nothing
          .CurrencyIDComboBox.SelectedValue = Nothing
          .ImprovementAmtTextBox.Value = Nothing
          .ImprovementDateDatePicker.Value = Nothing
          .ImprovementTypeIDComboBox.SelectedValue = Nothing
          .OtherImprovementTextTextBox.Value = Nothing
          .PropertyShortAddressTextBox.Value = Nothing

          ' A spawn with no improvement ID leaves the key Nothing, which puts every step below
          ' into add mode.
          .TaxPropertyImprovementID = _cfg.SpawnParameters.TaxPropertyImprovementID

        End If

        LoadScreenData()

        ' Leaves without reading any column and without clearing IsDirty when the configuration is
        ' already flagged to abort.
        If _cfg.IsAbortAndClose Then
          WFSV.IsSuppressEvents = False
          Exit Sub
        End If

        If .TaxPropertyImprovementID.HasValue Then .HasProformaData = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.TaxPropertyImprovement.Fields.HASPROFORMADATA)
        ' The add-mode defaults apply only on the first bind, so a later refresh of an unsaved
        ' record keeps what is on screen. Example: spawned with TaxPropertyID 12 and no
        ' improvement ID, the result is HasProformaData False, IsActive True and TaxPropertyID 12.
        If Not .TaxPropertyImprovementID.HasValue AndAlso Not _cfg.IsInitialised Then .HasProformaData = False

        If .TaxPropertyImprovementID.HasValue Then .IsActive = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.TaxPropertyImprovement.Fields.ISACTIVE)
        If Not .TaxPropertyImprovementID.HasValue AndAlso Not _cfg.IsInitialised Then .IsActive = True

        If .TaxPropertyImprovementID.HasValue Then .TaxPropertyID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.TaxPropertyImprovement.Fields.TAXPROPERTYID)
        If Not .TaxPropertyImprovementID.HasValue AndAlso Not _cfg.IsInitialised Then .TaxPropertyID = _cfg.SpawnParameters.TaxPropertyID

        ' The lookup lists are reloaded on every bind, and each combo is initialised with its list
        ' before the stored selection is applied.
        SCREENDATA.CurrencyIDComboBox_CACHEITEM = RENNONOR.DataLayer.Currency.Get(Nothing, False, False, Nothing)
        If Not SCREENDATA.CurrencyIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.CurrencyIDComboBox_CACHEITEM)
        ' The combo stores CURRENCYID as its value and shows CURRENCYCODE.
        .CurrencyIDComboBox.Initialize(SCREENDATA.CurrencyIDComboBox_CACHEITEM.Data, Common.DAL.Silos.Currency.Fields.CURRENCYID, Common.DAL.Silos.Currency.Fields.CURRENCYCODE)
        If .TaxPropertyImprovementID.HasValue Then .CurrencyIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.TaxPropertyImprovement.Fields.CURRENCYID)

        If .TaxPropertyImprovementID.HasValue Then .ImprovementAmtTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Common.DAL.Silos.TaxPropertyImprovement.Fields.IMPROVEMENTAMT)

        If .TaxPropertyImprovementID.HasValue Then .ImprovementDateDatePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(Common.DAL.Silos.TaxPropertyImprovement.Fields.IMPROVEMENTDATE)

        SCREENDATA.ImprovementTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.ImprovementType.Get(Nothing, Nothing)
        If Not SCREENDATA.ImprovementTypeIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.ImprovementTypeIDComboBox_CACHEITEM)
        ' Stores IMPROVEMENTTYPEID and shows IMPROVEMENTTYPENAME.
        .ImprovementTypeIDComboBox.Initialize(SCREENDATA.ImprovementTypeIDComboBox_CACHEITEM.Data, ImprovementType.Fields.IMPROVEMENTTYPEID, ImprovementType.Fields.IMPROVEMENTTYPENAME)
        If .TaxPropertyImprovementID.HasValue Then .ImprovementTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.TaxPropertyImprovement.Fields.IMPROVEMENTTYPEID)

        If .TaxPropertyImprovementID.HasValue Then .OtherImprovementTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.TaxPropertyImprovement.Fields.OTHERIMPROVEMENTTEXT)

        If .TaxPropertyImprovementID.HasValue Then .PropertyShortAddressTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.TaxPropertyImprovement.Fields.PROPERTYSHORTADDRESS)
        ' For a new record the address is read from TaxProperty_SimpleList by the spawning
        ' property's ID.
        If Not .TaxPropertyImprovementID.HasValue AndAlso .TaxPropertyID.HasValue Then .PropertyShortAddressTextBox.Value = RENNONOR.DataLayer.TaxProperty_SimpleList.Get(.TaxPropertyID, Nothing, False, False, Nothing).GetSingleValue(Of String)(TaxProperty_SimpleList.Fields.PROPERTYSHORTADDRESS)

        Finally
          WFSV.IsSuppressEvents = False
        End Try
        ' Reached only after a full bind, because the abort exit above returns before this line.
        IsDirty = False

      End With

    End Sub

    ''' <summary>
    ''' Only the improvement date records an initial value; Configuration calls this after Refresh
    ''' so the loaded date becomes the baseline.
    ''' </summary>
    Public Sub SetControlInitialValues()

      With _cfg.Fields

        .ImprovementDateDatePicker.InitialValue = .ImprovementDateDatePicker.Value

      End With

    End Sub

    ''' <summary>
    ''' Collects one message per failed rule, shows them together and returns True only when the
    ''' list is empty. Example: if MinValue were 0 and the amount -5, one message is shown and the
    ''' result is False; an empty amount always passes.
    ''' </summary>
    Public Function Main_PreSave() As Boolean

      With _cfg.Fields

        Dim validationMessages As New List(Of String)

        If .ImprovementAmtTextBox.Value IsNot Nothing AndAlso .ImprovementAmtTextBox.Value < .ImprovementAmtTextBox.MinValue Then
          validationMessages.Add(String.Format("* Improvement Amount is less than the minimum value ({0})", .ImprovementAmtTextBox.MinValue))
        End If

        ' Messages are joined with CRLF so they appear in a single dialog.
        If validationMessages.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbCrLf, validationMessages), False)

        Return (validationMessages.Count = 0)

      End With

    End Function

#Region "Button Methods"

    Public Function Main_Save() As Boolean

      With _cfg.Fields

        ' A new record passes a Nothing key; every field, including IsActive, is sent on each
        ' save.
        Dim rv As ProcResult = RENNONOR.DataLayer.TaxPropertyImprovement.Save(.TaxPropertyImprovementID, .TaxPropertyID, .ImprovementTypeIDComboBox.SelectedValue, CType(.OtherImprovementTextTextBox.Value, String), .CurrencyIDComboBox.SelectedValue, .ImprovementDateDatePicker.Value, .ImprovementAmtTextBox.Value, .IsActive)

        If rv.Success Then

          ' Adjust PK in refresh for row version reasons
          .TaxPropertyImprovementID = rv.ReturnValue
          ' Taking the returned key means a later save passes this ID instead of Nothing.
          IsDirty = False

        Else

          ' Only non-validation failures are logged, but the user is shown the message in every
          ' failure case.
          If rv.IsNotValidation Then MainForm.LogScreenProcResultError(rv)
          MessageBoxHelper.ShowOK(rv.UserErrorMessage(Nothing, Nothing), False)

        End If

        ' Needed to show the concurrent changes dialog when row version changes
        _cfg.HasRowVersionValidation = rv.HasRowVersionValidation

        Return rv.Success

      End With

    End Function

    ''' <summary>
    ''' Deletes by the key currently held in Fields and follows the same log-and-message pattern as
    ''' Main_Save on failure.
    ''' </summary>
    Public Function Delete() As Boolean

      Dim rv As ProcResult = RENNONOR.DataLayer.TaxPropertyImprovement.Delete(_cfg.Fields.TaxPropertyImprovementID)
      If rv.Success Then

        Return True

      Else

        If rv.IsNotValidation Then MainForm.LogScreenProcResultError(rv)
        MessageBoxHelper.ShowOK(rv.UserErrorMessage(Nothing, Nothing), False)

        Return False

      End If

    End Function

#End Region

#End Region

  End Class

End Namespace
