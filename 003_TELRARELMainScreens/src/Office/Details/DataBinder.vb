Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Reports

Namespace Office.Details

  ''' <summary>
  ''' Moves office data between the data layer and the screen fields, and tracks unsaved edits in
  ''' IsDirty.
  ''' </summary>
  Public Class DataBinder

    'Reference to screens configuration manager
    Private ReadOnly _cfg As Configuration
    ' The form Dirty flag. Set when the user makes any changes - allowing us to prompt appropriately.
    Public Property IsDirty As Boolean = False

#Region "Constructors"

    Public Sub New(configuration As Configuration)
      _cfg = configuration
      IsDirty = False
    End Sub

#End Region


#Region "LoadScreenData"

    ''' <summary>
    '''   Load Screen data (runs before the data cache is refreshed).
    '''   This can be anything that doesn't depend on setting form field values e.g. Getting lookup data for comboboxes, etc.
    ''' </summary>
    ''' <remarks>Initialize Query data (for comboboxes, datagridviews, etc)</remarks>
    Private Sub LoadScreenData()
      ' LoadScreenData fills SCREENDATA.CacheItem, and RefreshControls reads it, so it must run
      ' first.
      Dim f = _cfg.Fields

      If f.OfficeID.HasValue Then
        Dim item = RENNONOR.DataLayer.Office.Get(f.OfficeID)
        If Not item.Success Then Throw New ScreenDataException(item)
        ' A successful query that does not return exactly one row is also rejected, so the binding
        ' below can read single values safely.
        If Not item.IsSingleRow Then Throw New ScreenDataException(item, True)
        ' Cleared when there is no key, so a record cached by an earlier load is never bound to a
        ' new, empty screen.
        SCREENDATA.CacheItem = item
      Else : SCREENDATA.CacheItem = Nothing
      End If

    End Sub

#End Region

#Region "RefreshControls"

    ''' <summary>
    '''   Assign the (cached) data to the controls.
    ''' </summary>
    ''' <remarks>This method is called directly from the Refresh method of the form.</remarks>
    Public Sub RefreshControls()
      Dim f = _cfg.Fields ' Reference to the Field Walker for neatness (referenced without the UI. prefix).

      'With the addition of the "Initial Lookup" window (form), the use has the option of "spawning" this 
      ' details form from an lookup's button. The spawning process allows certain field values to be passed in, 
      ' giving the screen extra information before it is displayed to the user. For example; assuming we are spawning
      ' a "Office Details" window from an "Office Lookup" window; if the option is selected from a row in a grid 
      ' if the user selects the option with a particular row highlighted, we might like that 
      ' row's "Office value" passed to this screen, so that its "primary key field" can be populated, and the screen's
      ' data is automatically loaded after it is opened.
      ' Thus, form fields with the same name as "SpawnParameters" can be pre-populated with the value by this method
      ' BEFORE it is loaded into the cache.

      'Its important to prevent events kicking off while the screen is being loaded, control refreshes, etc
      WFSV.IsSuppressEvents = True

      ' Every field is cleared before the spawn key is applied. This stops values from a previous
      ' state showing when no record is loaded.
      If Not _cfg.IsInitialised Then
        'If initial attempt then populate the fields with Spawn Parameters.
        f.IsEUST = False
        f.OfficeID = Nothing
        f.CurrencyIDComboBox.SelectedValue = Nothing
        f.EmailRemoteServerIDComboBox.SelectedValue = Nothing
        f.EmailSignatureTextBox.Value = Nothing
        f.EngagementLetterAcceptanceTextTextBox.Value = Nothing
        f.EngagementLetterAcceptanceURLTextBox.Value = Nothing
        f.EngagementLetterInformationTextTextBox.Value = Nothing
        f.EngagementLetterInformationURLTextBox.Value = Nothing
        f.EngagementLetterTermsEmailTextTextBox.Value = Nothing
        f.EngagementLetterTermsInfoTextTextBox.Value = Nothing
        f.EngagementLetterTermsTextTextBox.Value = Nothing
        f.EngagementLetterTermsURLTextBox.Value = Nothing
        f.OfficeNameTextBox.Value = Nothing
        f.PhoneNoTextBox.Value = Nothing
        ' Only on the first refresh is the record key taken from the spawn parameters. Later
        ' refreshes keep the current OfficeID, so a record saved as new is reloaded by the ID that
        ' Main_Save stored.
        f.OfficeID = _cfg.SpawnParameters.OfficeID
      End If

      'Load common screen data
      LoadScreenData()

      'If screen data error do stuff.
      If _cfg.IsAbortAndClose Then
        ' Events must be switched back on before this early exit, or the screen stays suppressed
        ' after an aborted load.
        WFSV.IsSuppressEvents = False
        Exit Sub
      End If

      If f.OfficeID Is Nothing Then
        'Its cool - form databinds to Nothing values by default.

      Else
        ' IsEUST is read only when a record is loaded. With no key it keeps its current value,
        ' which is False on the first refresh.
        f.IsEUST = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.Office.Fields.ISEUST)
      End If

      'Bind data: the data is available in the APDB Cache.

      SCREENDATA.CurrencyIDComboBox_CACHEITEM = RENNONOR.DataLayer.Currency.Get(Nothing, True, False, Nothing)
      If Not SCREENDATA.CurrencyIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.CurrencyIDComboBox_CACHEITEM)
      ' The lookup list is loaded and bound on every refresh before any selection is set. The
      ' combo needs its items in place for SelectedValue to match.
      f.CurrencyIDComboBox.Initialize(SCREENDATA.CurrencyIDComboBox_CACHEITEM.Data, DAL.Silos.Currency.Fields.CURRENCYID, DAL.Silos.Currency.Fields.CURRENCYCODE)
      ' Read as a nullable Integer, so an empty column leaves the combo with no selection instead
      ' of failing.
      If f.OfficeID IsNot Nothing Then f.CurrencyIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.Office.Fields.CURRENCYID)

      SCREENDATA.EmailRemoteServerIDComboBox_CACHEITEM = RENNONOR.DataLayer.RemoteServer.Get(Nothing, 3)
      If Not SCREENDATA.EmailRemoteServerIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.EmailRemoteServerIDComboBox_CACHEITEM)
      f.EmailRemoteServerIDComboBox.Initialize(SCREENDATA.EmailRemoteServerIDComboBox_CACHEITEM.Data, DAL.Silos.RemoteServer.Fields.REMOTESERVERID, DAL.Silos.RemoteServer.Fields.USERNAME)

      If f.OfficeID IsNot Nothing Then f.EmailRemoteServerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.Office.Fields.EMAILREMOTESERVERID)

      If f.OfficeID IsNot Nothing Then f.EmailSignatureTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.Office.Fields.EMAILSIGNATURE)

      If f.OfficeID IsNot Nothing Then f.EngagementLetterAcceptanceTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.Office.Fields.ENGAGEMENTLETTERACCEPTANCETEXT)

      If f.OfficeID IsNot Nothing Then f.EngagementLetterAcceptanceURLTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.Office.Fields.ENGAGEMENTLETTERACCEPTANCEURL)

      If f.OfficeID IsNot Nothing Then f.EngagementLetterInformationTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.Office.Fields.ENGAGEMENTLETTERINFORMATIONTEXT)

      If f.OfficeID IsNot Nothing Then f.EngagementLetterInformationURLTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.Office.Fields.ENGAGEMENTLETTERINFORMATIONURL)

      If f.OfficeID IsNot Nothing Then f.EngagementLetterTermsEmailTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.Office.Fields.ENGAGEMENTLETTERTERMSEMAILTEXT)

      If f.OfficeID IsNot Nothing Then f.EngagementLetterTermsInfoTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.Office.Fields.ENGAGEMENTLETTERTERMSINFOTEXT)

      If f.OfficeID IsNot Nothing Then f.EngagementLetterTermsTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.Office.Fields.ENGAGEMENTLETTERTERMSTEXT)

      If f.OfficeID IsNot Nothing Then f.EngagementLetterTermsURLTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.Office.Fields.ENGAGEMENTLETTERTERMSURL)

      If f.OfficeID IsNot Nothing Then f.OfficeNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.Office.Fields.OFFICENAME)

      If f.OfficeID IsNot Nothing Then f.PhoneNoTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.Office.Fields.PHONENO)

      ' Field assignments are done, so events can resume. IsDirty is then reset so the loaded
      ' values are not treated as user edits.
      WFSV.IsSuppressEvents = False

      'Set the IsDirty flag to false 
      IsDirty = False

    End Sub

#End Region

#Region "SetControlInitialValues"

    ''' <summary>
    '''   Run once at the Form_Load event; Do any preparation of the controls, including setting RadGridView column 
    '''   initial values etc.
    ''' </summary>
    Public Sub SetControlInitialValues()
    End Sub

#End Region

    ''' <summary>
    '''   Called by the main.refresh event, this loads the string that will be used by the base template for it's sub
    '''   title. 
    ''' </summary>
    ''' <returns>The string to load into the sub-title label.</returns>
    Public Function GetScreenSubTitle() As String
      ' Empty for a new record until a name is entered.
      Return _cfg.Fields.OfficeNameTextBox.Value
    End Function

#Region "Pre Save"

    ''' <summary>
    '''   Perform more complex validation on the UI (before form-end-edit validation has been performed).<br></br>
    '''   The user has chosen to SAVE the form content. This code checks for content faults before allowing the 
    '''   SAVE to continue
    ''' </summary>
    ''' <returns>
    ''' False if we DON'T proceed with the page save.
    ''' </returns>
    Public Function Main_PreSave() As Boolean
      Dim f = _cfg.Fields

      'Load error into list
      Dim errors As New List(Of String)

      'Example pre-save logic - Test passed so success is a given
      If errors.Count > 0 Then
        'If there are validation errors... Show them and fail the save
        MessageBoxHelper.ShowOK(String.Join(ControlChars.NewLine, errors), False)
      End If

      'Default return true as test passed (default). If there are validation errors return false
      Return errors.Count = 0
    End Function

#End Region

#Region "Save"

    ''' <summary>
    ''' Handle object saving and returning control back to the main form.
    ''' </summary>
    ''' <returns>True - if save was successful</returns>
    Public Function Main_Save() As Boolean
      Dim f = _cfg.Fields

      ' The arguments are positional. Their order must follow the Save signature rather than the
      ' field order on screen. Combo values may be Nothing when nothing is selected.
      Dim result = RENNONOR.DataLayer.Office.Save(f.EmailSignatureTextBox.Value, f.EngagementLetterAcceptanceTextTextBox.Value, f.EngagementLetterAcceptanceURLTextBox.Value, f.EngagementLetterInformationTextTextBox.Value, f.EngagementLetterInformationURLTextBox.Value, f.EngagementLetterTermsTextTextBox.Value, f.EngagementLetterTermsURLTextBox.Value, f.OfficeID, f.PhoneNoTextBox.Value, f.CurrencyIDComboBox.SelectedValue, f.EmailRemoteServerIDComboBox.SelectedValue, f.EngagementLetterTermsInfoTextTextBox.Value, f.EngagementLetterTermsEmailTextTextBox.Value)

      If result.Success Then
        ' An insert starts with an empty key, so the returned ID must be kept or the next save
        ' would insert again.
        f.OfficeID = result.ReturnValue ' Store the record ID back into the field cache (this is important for record insert - as typically at that point the field caches contents are EMPTY).
        ' Reset the IsDirty flag to false so we can close the form quietly.
        IsDirty = False
      Else
        ' Only failures that are not validation failures are logged. Validation messages go
        ' straight to the user.
        If result.IsNotValidation Then MainForm.LogScreenProcResultError(result, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\Office\Office.Details\DataBinder.vb", "Main_Save")
        MessageBoxHelper.ShowOK(result.UserErrorMessage())
      End If

      'Set has row version validation flag to detect database update failures
      _cfg.HasRowVersionValidation = result.HasRowVersionValidation

      Return result.Success
    End Function

#End Region


  End Class
End Namespace
