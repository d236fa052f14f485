' Moves one tax-company record between the editor's controls and the data layer. RefreshControls
' loads the record through LoadScreenData when a TaxCompanyID is set. It then fills every combo
' box from a lookup query, selects the stored values and derives flags that put a trailing "*" on
' dependent labels. Main_PreSave, Main_Save and Delete work on the same values in _cfg.Fields,
' while SCREENDATA holds the loaded row and each lookup result for the other screen code.
' Main_Save stores the returned ID back into the fields, so a later refresh or save targets the
' saved row.
Imports TELRAREL.Main.Screens.TaxCompany.Editor.Configuration
Imports TELRAREL.Main.Screens.TaxCompany.Editor.Configuration.SCREENDATA
Imports TELRAREL.Common.Helpers.RENNONOR
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Structures
Imports Silos = TELRAREL.Common.DAL.Silos
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.DataEditors
Imports RalnoRo.WinForms.Controls.MultiObjectPickers
Imports RalnoRo.WinForms.Controls.TimeSpanPickers


Namespace TaxCompany.Editor

  ''' <summary>
  ''' Binds one editor's controls to the data layer; every method reads and writes the controls and
  ''' IDs held in _cfg.Fields.
  ''' </summary>
  Public Class DataBinder

    ''' <summary>
    ''' Configuration for the screen being bound: its fields, spawn parameters and state flags such
    ''' as IsInitialised and IsAbortAndClose.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
#Region "IsDirty property"
    ''' <summary>
    ''' The code here only ever clears this: in the constructor, after a full refresh and after a
    ''' successful save, so the controls then match the stored data.
    ''' </summary>
    Public Property IsDirty As Boolean = False
#End Region 'IsDirty property

#Region "Constructor"

    Public Sub New(configuration As Configuration)
      _cfg = configuration
      Me.IsDirty = False
    End Sub

#End Region 'Constructor

#Region "Private Methods"

    ''' <summary>
    ''' Loads the record named by TaxCompanyID into SCREENDATA.CacheItem and throws
    ''' ScreenDataException on a failed query or a result that is not a single row; the row-count
    ''' case passes True as the second argument.
    ''' </summary>
    Private Sub LoadScreenData()
      With _cfg.Fields
        If .TaxCompanyID IsNot Nothing Then
          Dim item = DataLayer.TaxCompany.Get(.TaxCompanyID, Nothing)
          If Not item.Success Then
            Throw New ScreenDataException(item, False, False)
          ElseIf item.IsSingleRow = False Then
            Throw New ScreenDataException(item, True, False)
          End If
          SCREENDATA.CacheItem = item
        Else
          ' Clearing the cache when there is no ID keeps a new-record refresh from reading the row
          ' of a record shown before.
          SCREENDATA.CacheItem = Nothing
        End If
      End With
    End Sub

    ''' <summary>
    ''' Order matters: the record loads first, each list is bound before its value is selected, and
    ''' the derived flags are worked out last because some of them read the selections just made.
    ''' </summary>
    Public Sub RefreshControls()
      With _cfg.Fields
        ' Events stay off while values are pushed into controls, so change handlers do not fire or
        ' mark the screen dirty; the flag is restored at both normal exits.
        WFSV.IsSuppressEvents = True

        ' The first refresh wipes all fields and then takes TaxCompanyID from the spawn
        ' parameters. A later refresh keeps the current ID, for example the one Main_Save stored,
        ' and reloads that row.
        If Not _cfg.IsInitialised Then
          .ClientID = Nothing
          .TaxCompanyFullName = Nothing
          .TaxCompanyID = Nothing
          .TaxReturnID = Nothing
          .CompanyNameTextBox.Value = Nothing
          .CompanyQuestionnaireYNAnswerIDComboBox.SelectedValue = Nothing
          .CompleteBeforeApril15YNAnswerIDComboBox.SelectedValue = Nothing
          .ContinueToFileYNAnswerIDComboBox.SelectedValue = Nothing
          .CountryIDComboBox.SelectedValue = Nothing
          .ExtensionYNAnswerIDComboBox.SelectedValue = Nothing
          .Form5471FiledTypeIDComboBox.SelectedValue = Nothing
          .Ownership100PercentYNAnswerIDComboBox.SelectedValue = Nothing
          .TreatAsFDEYNAnswerIDComboBox.SelectedValue = Nothing
          .CompleteBeforeApril15_IsNo = False
          .ContinueToFile_IsNo = False
          .Form5471FiledType_IsYes = False
          .HasTaxCompanySocialSecurityAgreement = False
          .Ownership100Percent_IsYes = False

          .TaxCompanyID = _cfg.SpawnParameters.TaxCompanyID
        End If

        LoadScreenData()

        ' An abort request stops the refresh after the record load and leaves the controls
        ' unfilled; events are turned back on first.
        If _cfg.IsAbortAndClose Then
          WFSV.IsSuppressEvents = False
          Exit Sub
        End If

        ' Each read from CacheItem is guarded by TaxCompanyID because the cache is Nothing for a
        ' new record.
        If .TaxCompanyID IsNot Nothing Then .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxCompany.Fields.CLIENTID, True)
        If .TaxCompanyID IsNot Nothing Then .TaxCompanyFullName = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.TaxCompany.Fields.TAXCOMPANYFULLNAME, True)
        If .TaxCompanyID IsNot Nothing Then .TaxReturnID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxCompany.Fields.TAXRETURNID, True)
        ' A new record takes its TaxReturnID from the spawn parameters only on the first refresh;
        ' later refreshes keep the value already held.
        If .TaxCompanyID Is Nothing AndAlso Not _cfg.IsInitialised Then .TaxReturnID = _cfg.SpawnParameters.TaxReturnID

        If .TaxCompanyID IsNot Nothing Then .CompanyNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.TaxCompany.Fields.COMPANYNAME, True)

        ' Each combo follows the same pattern: query its list, throw if the query failed, bind the
        ' ID and name columns, then select the stored ID for an existing record. This yes/no list
        ' is fetched with different flags from the other yes/no lists, so its rows can differ.
        SCREENDATA.CompanyQuestionnaireYNAnswerIDComboBox_CACHEITEM = DataLayer.YNAnswer.Get(True, Nothing, False, Nothing)
        If Not SCREENDATA.CompanyQuestionnaireYNAnswerIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.CompanyQuestionnaireYNAnswerIDComboBox_CACHEITEM, False, False)
        .CompanyQuestionnaireYNAnswerIDComboBox.Initialize(SCREENDATA.CompanyQuestionnaireYNAnswerIDComboBox_CACHEITEM.Data, Silos.YNAnswer.Fields.YNANSWERID, Silos.YNAnswer.Fields.YNANSWERNAME)
        If .TaxCompanyID IsNot Nothing Then .CompanyQuestionnaireYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxCompany.Fields.COMPANYQUESTIONNAIREYNANSWERID, True)

        ' The yes/no lists from here on are each fetched with one query per combo, even though the
        ' arguments are the same.
        SCREENDATA.CompleteBeforeApril15YNAnswerIDComboBox_CACHEITEM = DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
        If Not SCREENDATA.CompleteBeforeApril15YNAnswerIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.CompleteBeforeApril15YNAnswerIDComboBox_CACHEITEM, False, False)
        .CompleteBeforeApril15YNAnswerIDComboBox.Initialize(SCREENDATA.CompleteBeforeApril15YNAnswerIDComboBox_CACHEITEM.Data, Silos.YNAnswer.Fields.YNANSWERID, Silos.YNAnswer.Fields.YNANSWERNAME)
        If .TaxCompanyID IsNot Nothing Then .CompleteBeforeApril15YNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxCompany.Fields.COMPLETEBEFOREAPRIL15YNANSWERID, True)

        SCREENDATA.ContinueToFileYNAnswerIDComboBox_CACHEITEM = DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
        If Not SCREENDATA.ContinueToFileYNAnswerIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.ContinueToFileYNAnswerIDComboBox_CACHEITEM, False, False)
        .ContinueToFileYNAnswerIDComboBox.Initialize(SCREENDATA.ContinueToFileYNAnswerIDComboBox_CACHEITEM.Data, Silos.YNAnswer.Fields.YNANSWERID, Silos.YNAnswer.Fields.YNANSWERNAME)
        If .TaxCompanyID IsNot Nothing Then .ContinueToFileYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxCompany.Fields.CONTINUETOFILEYNANSWERID, True)

        SCREENDATA.CountryIDComboBox_CACHEITEM = DataLayer.Country.Get(Nothing, False, False, True, Nothing)
        If Not SCREENDATA.CountryIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.CountryIDComboBox_CACHEITEM, False, False)
        .CountryIDComboBox.Initialize(SCREENDATA.CountryIDComboBox_CACHEITEM.Data, Silos.Country.Fields.COUNTRYID, Silos.Country.Fields.COUNTRYNAME)
        If .TaxCompanyID IsNot Nothing Then .CountryIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxCompany.Fields.COUNTRYID, True)

        SCREENDATA.ExtensionYNAnswerIDComboBox_CACHEITEM = DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
        If Not SCREENDATA.ExtensionYNAnswerIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.ExtensionYNAnswerIDComboBox_CACHEITEM, False, False)
        .ExtensionYNAnswerIDComboBox.Initialize(SCREENDATA.ExtensionYNAnswerIDComboBox_CACHEITEM.Data, Silos.YNAnswer.Fields.YNANSWERID, Silos.YNAnswer.Fields.YNANSWERNAME)
        If .TaxCompanyID IsNot Nothing Then .ExtensionYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxCompany.Fields.EXTENSIONYNANSWERID, True)

        SCREENDATA.Form5471FiledTypeIDComboBox_CACHEITEM = DataLayer.Form5471FiledType.Get(Nothing, Nothing)
        If Not SCREENDATA.Form5471FiledTypeIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.Form5471FiledTypeIDComboBox_CACHEITEM, False, False)
        .Form5471FiledTypeIDComboBox.Initialize(SCREENDATA.Form5471FiledTypeIDComboBox_CACHEITEM.Data, Silos.Form5471FiledType.Fields.FILEDTYPEID, Silos.Form5471FiledType.Fields.FILEDTYPENAME)
        If .TaxCompanyID IsNot Nothing Then .Form5471FiledTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxCompany.Fields.FORM5471FILEDTYPEID, True)

        SCREENDATA.Ownership100PercentYNAnswerIDComboBox_CACHEITEM = DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
        If Not SCREENDATA.Ownership100PercentYNAnswerIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.Ownership100PercentYNAnswerIDComboBox_CACHEITEM, False, False)
        .Ownership100PercentYNAnswerIDComboBox.Initialize(SCREENDATA.Ownership100PercentYNAnswerIDComboBox_CACHEITEM.Data, Silos.YNAnswer.Fields.YNANSWERID, Silos.YNAnswer.Fields.YNANSWERNAME)
        If .TaxCompanyID IsNot Nothing Then .Ownership100PercentYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxCompany.Fields.OWNERSHIP100PERCENTYNANSWERID, True)

        SCREENDATA.TreatAsFDEYNAnswerIDComboBox_CACHEITEM = DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
        If Not SCREENDATA.TreatAsFDEYNAnswerIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.TreatAsFDEYNAnswerIDComboBox_CACHEITEM, False, False)
        .TreatAsFDEYNAnswerIDComboBox.Initialize(SCREENDATA.TreatAsFDEYNAnswerIDComboBox_CACHEITEM.Data, Silos.YNAnswer.Fields.YNANSWERID, Silos.YNAnswer.Fields.YNANSWERNAME)
        If .TaxCompanyID IsNot Nothing Then .TreatAsFDEYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxCompany.Fields.TREATASFDEYNANSWERID, True)

        ' Each derived flag comes from the stored row for an existing record. For a new record it
        ' comes from looking up the selected option's own flag column. With no selection it keeps
        ' its earlier value, which on the first refresh was reset to False.
        If .TaxCompanyID IsNot Nothing Then .CompleteBeforeApril15_IsNo = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxCompany.Fields.COMPLETEBEFOREAPRIL15_ISNO, True)
        If .TaxCompanyID Is Nothing AndAlso .CompleteBeforeApril15YNAnswerIDComboBox.SelectedValue IsNot Nothing Then
          .CompleteBeforeApril15_IsNo = DataLayer.YNAnswer.Get(False, .CompleteBeforeApril15YNAnswerIDComboBox.SelectedValue, False, Nothing).GetSingleValue(Of Boolean)(Silos.YNAnswer.Fields.ISNO, True)
        End If
        ' Example: a stored row with COMPLETEBEFOREAPRIL15_ISNO True gives the caption "Extension
        ' in Place?: *"; False drops the star.
        If .CompleteBeforeApril15_IsNo Then
          .ExtensionYNAnswerIDComboBox_Label.Caption = "Extension in Place?: *"
        Else
          .ExtensionYNAnswerIDComboBox_Label.Caption = "Extension in Place?: "
        End If
        ' The flags form a chain, each marking a different label: Continue to File "No" stars
        ' Complete Before April 15th, and the Form 5471 filed type "Yes" stars Continue to File.
        If .TaxCompanyID IsNot Nothing Then .ContinueToFile_IsNo = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxCompany.Fields.CONTINUETOFILE_ISNO, True)
        If .TaxCompanyID Is Nothing AndAlso .ContinueToFileYNAnswerIDComboBox.SelectedValue IsNot Nothing Then
          .ContinueToFile_IsNo = DataLayer.YNAnswer.Get(False, .ContinueToFileYNAnswerIDComboBox.SelectedValue, False, Nothing).GetSingleValue(Of Boolean)(Silos.YNAnswer.Fields.ISNO, True)
        End If
        If .ContinueToFile_IsNo Then
          .CompleteBeforeApril15YNAnswerIDComboBox_Label.Caption = "Complete Before April 15th?: *"
        Else
          .CompleteBeforeApril15YNAnswerIDComboBox_Label.Caption = "Complete Before April 15th?: "
        End If
        If .TaxCompanyID IsNot Nothing Then .Form5471FiledType_IsYes = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxCompany.Fields.FORM5471FILEDTYPE_ISYES, True)
        If .TaxCompanyID Is Nothing AndAlso .Form5471FiledTypeIDComboBox.SelectedValue IsNot Nothing Then
          .Form5471FiledType_IsYes = DataLayer.Form5471FiledType.Get(.Form5471FiledTypeIDComboBox.SelectedValue, Nothing).GetSingleValue(Of Boolean)(Silos.Form5471FiledType.Fields.ISYES, True)
        End If
        If .Form5471FiledType_IsYes Then
          .ContinueToFileYNAnswerIDComboBox_Label.Caption = "Continue to File?: *"
        Else
          .ContinueToFileYNAnswerIDComboBox_Label.Caption = "Continue to File?: "
        End If
        ' This flag comes from the selected country row rather than a yes/no answer; when True it
        ' stars the Ownership 100% label.
        If .TaxCompanyID IsNot Nothing Then .HasTaxCompanySocialSecurityAgreement = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxCompany.Fields.HASTAXCOMPANYSOCIALSECURITYAGREEMENT, True)
        If .TaxCompanyID Is Nothing AndAlso .CountryIDComboBox.SelectedValue IsNot Nothing Then
          .HasTaxCompanySocialSecurityAgreement = DataLayer.Country.Get(.CountryIDComboBox.SelectedValue, False, False, False, Nothing).GetSingleValue(Of Boolean)(Silos.Country.Fields.HASTAXCOMPANYSOCIALSECURITYAGREEMENT, True)
        End If
        If .HasTaxCompanySocialSecurityAgreement Then
          .Ownership100PercentYNAnswerIDComboBox_Label.Caption = "Ownership 100%?: *"
        Else
          .Ownership100PercentYNAnswerIDComboBox_Label.Caption = "Ownership 100%?: "
        End If
        ' Ownership 100% "Yes" stars the Previously Filed Form 5471 label, which closes the chain
        ' of starred captions.
        If .TaxCompanyID IsNot Nothing Then .Ownership100Percent_IsYes = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxCompany.Fields.OWNERSHIP100PERCENT_ISYES, True)
        If .TaxCompanyID Is Nothing AndAlso .Ownership100PercentYNAnswerIDComboBox.SelectedValue IsNot Nothing Then
          .Ownership100Percent_IsYes = DataLayer.YNAnswer.Get(False, .Ownership100PercentYNAnswerIDComboBox.SelectedValue, False, Nothing).GetSingleValue(Of Boolean)(Silos.YNAnswer.Fields.ISYES, True)
        End If
        If .Ownership100Percent_IsYes Then
          .Form5471FiledTypeIDComboBox_Label.Caption = "Previously Filed Form 5471?: *"
        Else
          .Form5471FiledTypeIDComboBox_Label.Caption = "Previously Filed Form 5471?: "
        End If
        ' Events come back on only after every control is set; clearing IsDirty records that the
        ' screen now matches the loaded data.
        WFSV.IsSuppressEvents = False
        Me.IsDirty = False
      End With
    End Sub

#End Region 'Private methods

#Region "Public Methods"
    Public Sub SetControlInitialValues()
    End Sub
    ''' <summary>
    ''' Returns the full name read during the refresh; for a new record it stays Nothing until a
    ''' save and a later refresh load the row.
    ''' </summary>
    Public Function GetScreenSubTitle() As String
      Return _cfg.Fields.TaxCompanyFullName
    End Function

    ''' <summary>
    ''' Shows any gathered messages in one box, joined with CR-LF, and returns True only when the
    ''' list is empty.
    ''' </summary>
    Public Function Main_PreSave() As Boolean
      With _cfg.Fields 'simplifies the code if we can just refer to .Xxx as if we are inside the controls's "With: End With" block
        Dim Messages As New List(Of String)

        If Messages.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbCrLf, Messages), False)
        Return (Messages.Count = 0) ' return boolean value indicating success or failure
      End With
    End Function
    ''' <summary>
    ''' Saves the current control values. A Nothing TaxCompanyID is passed through for a new record,
    ''' and the values go in the order Save takes them.
    ''' </summary>
    Public Function Main_Save() As Boolean
      With _cfg.Fields 'simplifies the code if we can just refer to .Xxx as if we are inside the controls's "With: End With" block
        Dim result = DataLayer.TaxCompany.Save(.TaxCompanyID, .TaxReturnID, CStr(.CompanyNameTextBox.Value), .CountryIDComboBox.SelectedValue, .Ownership100PercentYNAnswerIDComboBox.SelectedValue, .Form5471FiledTypeIDComboBox.SelectedValue, .ContinueToFileYNAnswerIDComboBox.SelectedValue, .CompleteBeforeApril15YNAnswerIDComboBox.SelectedValue, .ExtensionYNAnswerIDComboBox.SelectedValue, .TreatAsFDEYNAnswerIDComboBox.SelectedValue, .CompanyQuestionnaireYNAnswerIDComboBox.SelectedValue, Nothing, Nothing)
        If result.Success Then
          ' Keeping the returned ID makes the next save and refresh act on the saved row instead
          ' of creating another one.
          .TaxCompanyID = result.ReturnValue
          Me.IsDirty = False
        Else
          ' Only failures that are not validation failures are logged, but the user message is
          ' shown for every failure.
          If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
          MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
        End If

        ' The row-version flag is copied whether or not the save succeeded, so the caller can see
        ' why a save failed.
        _cfg.HasRowVersionValidation = result.HasRowVersionValidation
        Return result.Success ' return boolean value indicating success or failure
      End With
    End Function
    ''' <summary>
    ''' Deletes the row named by the current TaxCompanyID. It uses the same error handling as
    ''' Main_Save and leaves the fields and IsDirty unchanged.
    ''' </summary>
    Public Function Delete() As Boolean
      With _cfg.Fields 'simplifies the code if we can just refer to .Xxx as if we are inside the controls's "With: End With" block
        Dim result = DataLayer.TaxCompany.Delete(.TaxCompanyID, Nothing, Nothing)
        If result.Success Then
          Return True
        Else
          If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
          MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
          Return False
        End If

      End With
    End Function
#End Region 'Public Methods

  End Class

End Namespace
