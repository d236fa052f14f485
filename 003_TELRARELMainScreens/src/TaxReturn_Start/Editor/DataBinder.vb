' Moves data between a tax return start screen's fields in the shared Configuration and the data
' layer. RefreshControls drives the load. On first use it resets the fields, then calls
' LoadScreenData to put the stored row into SCREENDATA.CacheItem, then fills each combo box's list
' and selection, the required-field captions and the permission types. Those values come from that
' row or from the spawn parameters. Main_PreSave returns whether any validation messages were
' collected. Main_Save sends the field values to TaxReturn_Start.Save and takes back the return's
' ID. SCREENDATA holds the cached results that later steps of RefreshControls read.
Option Explicit On
Option Strict On

Imports RalnoRo.WinForms.Helpers
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos.TaxReturn_Start
Imports RalnoRo.WinForms.Settings

Namespace TaxReturn_Start.Editor
''' <summary>
''' Works entirely through _cfg.Fields, so the caller and this class see the same field values.
''' </summary>
Public Class DataBinder

  ''' <summary>
  ''' Shared with the caller; its Fields, flags, spawn parameters and custom methods are read and
  ''' written by every method here.
  ''' </summary>
  Private ReadOnly _cfg As Configuration
  ''' <summary>
  ''' Only ever set to False in this class: in the constructor, after a complete refresh and after a
  ''' successful save.
  ''' </summary>
  Public Property IsDirty As Boolean = False


  Public Sub New(configuration As Configuration)
    _cfg = configuration
    Me.IsDirty = False
  End Sub

  ''' <summary>
  ''' Puts the stored row for the current TaxReturnID into SCREENDATA.CacheItem, or clears it for a
  ''' new return. A failed fetch throws ScreenDataException, and so does a result that is not a
  ''' single row (that form passes True). Later GetSingleValue calls therefore read from one row.
  ''' </summary>
  Private Sub LoadScreenData()
    With _cfg.Fields

      If .TaxReturnID.HasValue Then
        Dim cacheItem = RENNONOR.DataLayer.TaxReturn_Start.Get(.TaxReturnID)
        If Not cacheItem.Success Then
          Throw New ScreenDataException(cacheItem)
        ElseIf Not cacheItem.IsSingleRow Then
          Throw New ScreenDataException(cacheItem, True)
        End If
        SCREENDATA.CacheItem = cacheItem
      Else
        ' Clearing keeps a row from an earlier return out of reach; RefreshControls reads
        ' CacheItem only when TaxReturnID has a value.
        SCREENDATA.CacheItem = Nothing
      End If

    End With
  End Sub

  ''' <summary>
  ''' Rebuilds every control. Each stored value is read only when TaxReturnID has a value, so a new
  ''' return keeps its reset or already entered values.
  ''' </summary>
  Public Sub RefreshControls()

    With _cfg.Fields

      ' The flag stays raised while controls are filled; the Finally block lowers it again even
      ' when a ScreenDataException escapes.
      WFSV.IsSuppressEvents = True
      Try

      ' First use only: clears every field, then takes TaxReturnID from the spawn parameters so
      ' that LoadScreenData below loads that return. Later refreshes keep the current values.
      If Not _cfg.IsInitialised Then
        .PrevTaxReturnID = Nothing
        .TaxReturnID = Nothing
        .TaxReturnStatusID_IsFinal = False
        .VersionNo = Nothing
        .HasCopyableTaxReturn = False
        .HasProforma = False
        .IsCopyFromRequired = False
        .ClientID = Nothing
        .CompositeValidateSocialSecurityNoTextBox.Value = Nothing
        .ConsentYNAnswerIDComboBox.SelectedValue = Nothing
        .CopyFromYNAnswerIDComboBox.SelectedValue = Nothing
        .CountryIDComboBox.SelectedValue = Nothing
        .ProformaYNAnswerIDComboBox.SelectedValue = Nothing
        .ValidateBirthDateDatePicker.Value = Nothing
        .CopyFrom_IsYes = False
        .Proforma_IsYes = False
        .FromTaxReturnIDComboBox.SelectedValue = Nothing
        .TaxYearComboBox.SelectedValue = Nothing

        .TaxReturnID = _cfg.SpawnParameters.TaxReturnID

      End If

      ' Must come after TaxReturnID is set and before any GetSingleValue call below.
      LoadScreenData()

      ' Returns early when the configuration asks to abort, leaving IsDirty as it was.
      If _cfg.IsAbortAndClose Then
        WFSV.IsSuppressEvents = False
        Exit Sub
      End If

      If .TaxReturnID.HasValue Then
        .PrevTaxReturnID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxReturn_Start.Fields.TAXRETURNID)
      End If

      If .TaxReturnID.HasValue Then
        .TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.TaxReturn_Start.Fields.TAXRETURNSTATUSID_ISFINAL)
      End If

      If .TaxReturnID.HasValue Then
        .VersionNo = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxReturn_Start.Fields.VERSIONNO)
      End If

      ' A trailing asterisk marks a field as required. HasProforma and IsCopyFromRequired are not
      ' loaded in this method, so they keep whatever value the fields already hold.
      If .HasProforma = True Then
        .ProformaYNAnswerIDComboBox_Label.Caption = "Use Proforma Data?: *"
      Else
        .ProformaYNAnswerIDComboBox_Label.Caption = "Use Proforma Data?: "
      End If

      If .IsCopyFromRequired = True Then
        .CopyFromYNAnswerIDComboBox_Label.Caption = "Copy From Another Tax Year?: *"
      Else
        .CopyFromYNAnswerIDComboBox_Label.Caption = "Copy From Another Tax Year?: "
      End If

      ' An existing return takes its client from the stored row. A new return takes it from the
      ' spawn parameters only on first use, so a later refresh keeps the client already held.
      If .TaxReturnID.HasValue Then
        .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxReturn_Start.Fields.CLIENTID)
      ElseIf Not _cfg.IsInitialised Then
        .ClientID = _cfg.SpawnParameters.ClientID
      End If
      ' Must follow the ClientID assignment so the selector shows the name for that ID.
      ClientIDSelector_SetDisplayValue() 'Populate

      If .TaxReturnID.HasValue Then
        .CompositeValidateSocialSecurityNoTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(TELRAREL.Common.DAL.Silos.TaxReturn_Start.Fields.COMPOSITEVALIDATESOCIALSECURITYNO)
      End If

      ' Each Yes/No combo gets its own list from the same YNAnswer call. Initialize runs before
      ' SelectedValue is set from the stored row.
      SCREENDATA.ConsentYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True)
      If Not SCREENDATA.ConsentYNAnswerIDComboBox_CACHEITEM.Success Then
        Throw New ScreenDataException(SCREENDATA.ConsentYNAnswerIDComboBox_CACHEITEM)
      End If
      .ConsentYNAnswerIDComboBox.Initialize(SCREENDATA.ConsentYNAnswerIDComboBox_CACHEITEM.Data, TELRAREL.Common.DAL.Silos.YNAnswer.Fields.YNANSWERID, TELRAREL.Common.DAL.Silos.YNAnswer.Fields.YNANSWERNAME)
      If .TaxReturnID.HasValue Then
        .ConsentYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxReturn_Start.Fields.CONSENTYNANSWERID)
      End If

      SCREENDATA.CopyFromYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True)
      If Not SCREENDATA.CopyFromYNAnswerIDComboBox_CACHEITEM.Success Then
        Throw New ScreenDataException(SCREENDATA.CopyFromYNAnswerIDComboBox_CACHEITEM)
      End If
      .CopyFromYNAnswerIDComboBox.Initialize(SCREENDATA.CopyFromYNAnswerIDComboBox_CACHEITEM.Data, TELRAREL.Common.DAL.Silos.YNAnswer.Fields.YNANSWERID, TELRAREL.Common.DAL.Silos.YNAnswer.Fields.YNANSWERNAME)
      If .TaxReturnID.HasValue Then
        .CopyFromYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxReturn_Start.Fields.COPYFROMYNANSWERID)
      End If

      ' Same pattern for the country list: fetch, throw on failure, fill, then select the stored
      ' ID.
      SCREENDATA.CountryIDComboBox_CACHEITEM = RENNONOR.DataLayer.Country.Get(Nothing, False, False, True)
      If Not SCREENDATA.CountryIDComboBox_CACHEITEM.Success Then
        Throw New ScreenDataException(SCREENDATA.CountryIDComboBox_CACHEITEM)
      End If
      .CountryIDComboBox.Initialize(SCREENDATA.CountryIDComboBox_CACHEITEM.Data, TELRAREL.Common.DAL.Silos.Country.Fields.COUNTRYID, TELRAREL.Common.DAL.Silos.Country.Fields.COUNTRYNAME)
      If .TaxReturnID.HasValue Then
        .CountryIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxReturn_Start.Fields.COUNTRYID)
      End If

      SCREENDATA.ProformaYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True)
      If Not SCREENDATA.ProformaYNAnswerIDComboBox_CACHEITEM.Success Then
        Throw New ScreenDataException(SCREENDATA.ProformaYNAnswerIDComboBox_CACHEITEM)
      End If
      .ProformaYNAnswerIDComboBox.Initialize(SCREENDATA.ProformaYNAnswerIDComboBox_CACHEITEM.Data, TELRAREL.Common.DAL.Silos.YNAnswer.Fields.YNANSWERID, TELRAREL.Common.DAL.Silos.YNAnswer.Fields.YNANSWERNAME)
      If .TaxReturnID.HasValue Then
        .ProformaYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxReturn_Start.Fields.PROFORMAYNANSWERID)
      End If

      If .TaxReturnID.HasValue Then
        .ValidateBirthDateDatePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(TELRAREL.Common.DAL.Silos.TaxReturn_Start.Fields.VALIDATEBIRTHDATE)
      End If
      ' An existing return reads CopyFrom_IsYes from its row. A new one looks up ISYES on the
      ' YNAnswer row for the current selection. If neither applies, the value is left as it is. A
      ' Yes marks the tax year combo below as required.
      If .TaxReturnID.HasValue Then
        .CopyFrom_IsYes = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.TaxReturn_Start.Fields.COPYFROM_ISYES)
      ElseIf .CopyFromYNAnswerIDComboBox.SelectedValue.HasValue Then
        .CopyFrom_IsYes = RENNONOR.DataLayer.YNAnswer.Get(False, .CopyFromYNAnswerIDComboBox.SelectedValue, False).GetSingleValue(Of Boolean)(Common.DAL.Silos.YNAnswer.Fields.ISYES)
      End If

      If .CopyFrom_IsYes Then
        .FromTaxReturnIDComboBox_Label.Caption = "Which Tax Year?: *"
      Else
        .FromTaxReturnIDComboBox_Label.Caption = "Which Tax Year?: "
      End If
      ' Worked the same way as CopyFrom_IsYes; a Yes marks both validation fields below as
      ' required.
      If .TaxReturnID.HasValue Then
        .Proforma_IsYes = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.TaxReturn_Start.Fields.PROFORMA_ISYES)
      ElseIf .ProformaYNAnswerIDComboBox.SelectedValue.HasValue Then
        .Proforma_IsYes = RENNONOR.DataLayer.YNAnswer.Get(False, .ProformaYNAnswerIDComboBox.SelectedValue, False).GetSingleValue(Of Boolean)(Common.DAL.Silos.YNAnswer.Fields.ISYES)
      End If

      If .Proforma_IsYes Then
        .CompositeValidateSocialSecurityNoTextBox_Label.Caption = "Validate Social Security No: *"
      Else
        .CompositeValidateSocialSecurityNoTextBox_Label.Caption = "Validate Social Security No: "
      End If

      If .Proforma_IsYes Then
        .ValidateBirthDateDatePicker_Label.Caption = "Validate Date of Birth: *"
      Else
        .ValidateBirthDateDatePicker_Label.Caption = "Validate Date of Birth: "
      End If

      ' With a client, the copy-from list for that client is loaded and the dependency permission
      ' is Read. Without one, no list is loaded and the permission is Update.
      If .ClientID.HasValue Then
        .FromTaxReturnIDComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Read
        SCREENDATA.FromTaxReturnIDComboBox_CACHEITEM = RENNONOR.DataLayer.TaxReturn_CopyFromList.Get(.ClientID)
        If Not SCREENDATA.FromTaxReturnIDComboBox_CACHEITEM.Success Then
          Throw New ScreenDataException(SCREENDATA.FromTaxReturnIDComboBox_CACHEITEM)
        End If
        .FromTaxReturnIDComboBox.Initialize(SCREENDATA.FromTaxReturnIDComboBox_CACHEITEM.Data, TELRAREL.Common.DAL.Silos.TaxReturn_CopyFromList.Fields.TAXRETURNID, TELRAREL.Common.DAL.Silos.TaxReturn_CopyFromList.Fields.TAXYEARFULLNAME)
      Else
        .FromTaxReturnIDComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Update
      End If

      If .TaxReturnID.HasValue Then
        .FromTaxReturnIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxReturn_Start.Fields.FROMTAXRETURNID)
      End If
      If .ClientID.HasValue Then
        .TaxYearComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Read
        ' The second argument is True for a new return and False for an existing one.
        SCREENDATA.TaxYearComboBox_CACHEITEM = RENNONOR.DataLayer.TaxYear_AddTaxReturnList.Get(.ClientID, Not .TaxReturnID.HasValue)
        If Not SCREENDATA.TaxYearComboBox_CACHEITEM.Success Then
          Throw New ScreenDataException(SCREENDATA.TaxYearComboBox_CACHEITEM)
        End If
        .TaxYearComboBox.Initialize(SCREENDATA.TaxYearComboBox_CACHEITEM.Data, TELRAREL.Common.DAL.Silos.TaxYear_AddTaxReturnList.Fields.TAXYEAR, TELRAREL.Common.DAL.Silos.TaxYear_AddTaxReturnList.Fields.TAXYEAR)
      Else
        .TaxYearComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Update
      End If
      If .TaxReturnID.HasValue Then
        .TaxYearComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxReturn_Start.Fields.TAXYEAR)
      End If
      ' For a new return with a year already selected, the custom SelectedValueChanged handler is
      ' called directly while the suppress flag is still raised. Any user message it returns is
      ' shown.
      If Not .TaxReturnID.HasValue Then
        If .TaxYearComboBox.SelectedValue.HasValue Then
          _cfg.CustomMethodResult = _cfg.CustomMethods.TaxYearComboBox_SelectedValueChanged(.TaxYearComboBox, Nothing)
          If _cfg.CustomMethodResult.HasMessage Then
            MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
          End If
        End If
      End If

      WFSV.IsSuppressEvents = False
      ' Reached only when every step above succeeded, so a load that throws leaves IsDirty
      ' unchanged.
      Me.IsDirty = False
      Finally
        WFSV.IsSuppressEvents = False
      End Try
    End With
  End Sub

  ''' <summary>
  ''' Records the date picker's current value as its initial value; it is the only control given one
  ''' here.
  ''' </summary>
  Public Sub SetControlInitialValues()
    With _cfg.Fields
      .ValidateBirthDateDatePicker.InitialValue = .ValidateBirthDateDatePicker.Value
    End With
  End Sub

  ''' <summary>
  ''' Looks up the client by ID and shows its name, taken from the first row returned. A missing ID
  ''' or an empty result clears the selector, and a failed lookup throws ScreenDataException.
  ''' </summary>
  Public Sub ClientIDSelector_SetDisplayValue()
    With _cfg.Fields
      If .ClientID.HasValue Then
        Dim cacheItem = RENNONOR.DataLayer.Client_Search.Get(Nothing, .ClientID, False)
        If Not cacheItem.Success Then
          Throw New ScreenDataException(cacheItem)
        End If
        If Not cacheItem.IsEmpty Then
          .ClientIDSelector.Value = cacheItem.Data.Rows(0).Field(Of String)(TELRAREL.Common.DAL.Silos.Client_Search.Fields.CLIENTNAME)
        Else
          .ClientIDSelector.Value = Nothing
        End If
      Else
        .ClientIDSelector.Value = Nothing
      End If
    End With
  End Sub

  ''' <summary>
  ''' Shows any collected messages joined by CRLF and returns True only when errorList is empty.
  ''' </summary>
  Public Function Main_PreSave() As Boolean
    With _cfg.Fields
      Dim errorList = New List(Of String)

      If errorList.Count > 0 Then
        MessageBoxHelper.ShowOK(String.Join(vbCrLf, errorList))
      End If
      Return (errorList.Count = 0)
    End With
  End Function

  ''' <summary>
  ''' Saves every field value in one call. On success the returned ID becomes TaxReturnID, so a new
  ''' return is treated as existing on the next RefreshControls. On failure, errors that are not
  ''' validation errors are logged before the user message is shown.
  ''' </summary>
  Public Function Main_Save() As Boolean
    With _cfg.Fields

      Dim procResult = RENNONOR.DataLayer.TaxReturn_Start.Save(.TaxReturnID, .ClientID, .TaxYearComboBox.SelectedValue, .ProformaYNAnswerIDComboBox.SelectedValue, .ValidateBirthDateDatePicker.Value, CStr(.CompositeValidateSocialSecurityNoTextBox.Value), .CopyFromYNAnswerIDComboBox.SelectedValue, .FromTaxReturnIDComboBox.SelectedValue, .CountryIDComboBox.SelectedValue, .ConsentYNAnswerIDComboBox.SelectedValue)

      If procResult.Success Then
        .TaxReturnID = procResult.ReturnValue
        Me.IsDirty = False
      Else
        If procResult.IsNotValidation Then
          MainForm.LogScreenProcResultError(procResult)
        End If
        MessageBoxHelper.ShowOK(procResult.UserErrorMessage())
      End If
      ' Copied on both success and failure, unlike TaxReturnID and IsDirty, which change only on
      ' success.
      _cfg.HasRowVersionValidation = procResult.HasRowVersionValidation
      Return procResult.Success

    End With
  End Function

End Class
End Namespace
