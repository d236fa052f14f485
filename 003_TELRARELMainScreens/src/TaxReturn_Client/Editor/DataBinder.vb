' Loads a single tax-return client record into the editor's fields and saves those fields back
' through the data layer. RefreshControls resets the fields on first use, calls LoadScreenData to
' put the record in the shared SCREENDATA cache, then copies its values and two lookup lists into
' the controls while events are suppressed. Main_PreSave gathers error messages, and Main_Save
' sends the field values to TaxReturn_Client.Save, keeping the returned ID. IsDirty is cleared
' after a refresh and after a successful save.
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings

Namespace TaxReturn_Client.Editor
    Public Class DataBinder

        ''' <summary>
        ''' Configuration whose Fields hold the control values and IDs that every method reads and
        ''' writes.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Set to False by the constructor, at the end of RefreshControls and after a successful
        ''' save; nothing in this class sets it to True.
        ''' </summary>
        Public Property IsDirty As Boolean = False

        Public Sub New(ByVal configuration As Configuration)

            _cfg = configuration
            _IsDirty = False

        End Sub

#Region "Property Data Load"

        ''' <summary>
        ''' With a TaxReturnID, the record must load successfully and as exactly one row, otherwise
        ''' ScreenDataException is thrown (passing True for the row-count case). Without one, the
        ''' cache item becomes Nothing, so every later read of SCREENDATA.CacheItem has to be
        ''' guarded by a TaxReturnID check.
        ''' </summary>
        Private Sub LoadScreenData()

            With _cfg.Fields

                If .TaxReturnID IsNot Nothing Then
                    Dim cacheItem = RENNONOR.DataLayer.TaxReturn_Client.Get(.TaxReturnID)
                    If Not cacheItem.Success Then Throw New ScreenDataException(cacheItem)
                    If Not cacheItem.IsSingleRow Then
                        Throw New ScreenDataException(cacheItem, True)
                    End If
                    SCREENDATA.CacheItem = cacheItem
                Else
                    SCREENDATA.CacheItem = Nothing
                End If

            End With

        End Sub

#End Region

#Region "UI Refresh"

        Public Sub RefreshControls()

            With _cfg.Fields

                ' Suppresses events so the value assignments below do not run change handlers; the
                ' abort exit below restores the flag before leaving.
                WFSV.IsSuppressEvents = True

                'reset all the controls to their default values

                If Not (_cfg.IsInitialised) Then
                    .ClientID = Nothing
                    .HasProformaData = False
                    .IsPlaceholderSocialSecurityNo = False
                    .TaxReturnID = Nothing
                    .TaxReturnStatusID_IsFinal = False
                    .IsUpdateName = False
                    .BirthDateDatePicker.Value = Nothing
                    .CompositeSocialSecurityNoTextBox.Value = Nothing
                    .EmailAddressTextBox.Value = Nothing
                    .FirstNameTextBox.Value = Nothing
                    .LastNameTextBox.Value = Nothing
                    .MiddleNameTextBox.Value = Nothing
                    .OccupationTextBox.Value = Nothing
                    .PhoneCodeCountryIDComboBox.SelectedValue = Nothing
                    .PhoneNoTextBox.Value = Nothing
                    .SexIDComboBox.SelectedValue = Nothing

                    .TaxReturnID = _cfg.SpawnParameters.TaxReturnID

                End If

                LoadScreenData()

                ' Checked only after the record has been loaded, so the controls are left unfilled
                ' when closing.
                If _cfg.IsAbortAndClose Then
                    WFSV.IsSuppressEvents = False
                    Exit Sub
                End If

                ' Each read is guarded because CacheItem is Nothing when there is no TaxReturnID;
                ' a new record therefore keeps the reset values.
                If .TaxReturnID IsNot Nothing Then .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TaxReturn_Client.Fields.CLIENTID, True)
                If .TaxReturnID IsNot Nothing Then .HasProformaData = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.TaxReturn_Client.Fields.HASPROFORMADATA, True)
                If .TaxReturnID IsNot Nothing Then .IsPlaceholderSocialSecurityNo = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.TaxReturn_Client.Fields.ISPLACEHOLDERSOCIALSECURITYNO, True)
                If .TaxReturnID IsNot Nothing Then .TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.TaxReturn_Client.Fields.TAXRETURNSTATUSID_ISFINAL, True)
                If .TaxReturnID IsNot Nothing Then .BirthDateDatePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(DAL.Silos.TaxReturn_Client.Fields.BIRTHDATE, True)
                If .TaxReturnID IsNot Nothing Then .CompositeSocialSecurityNoTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.TaxReturn_Client.Fields.COMPOSITESOCIALSECURITYNO, True)
                If .TaxReturnID IsNot Nothing Then .EmailAddressTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.TaxReturn_Client.Fields.EMAILADDRESS, True)
                If .TaxReturnID IsNot Nothing Then .FirstNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.TaxReturn_Client.Fields.FIRSTNAME, True)
                If .TaxReturnID IsNot Nothing Then .LastNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.TaxReturn_Client.Fields.LASTNAME, True)
                If .TaxReturnID IsNot Nothing Then .MiddleNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.TaxReturn_Client.Fields.MIDDLENAME, True)
                If .TaxReturnID IsNot Nothing Then .OccupationTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.TaxReturn_Client.Fields.OCCUPATION, True)

                ' The lookup lists are fetched again on every refresh, and each combo box is
                ' initialised with its list before its SelectedValue is assigned from the record.
                SCREENDATA.PhoneCodeCountryIDComboBox_CACHEITEM = RENNONOR.DataLayer.Country_PhoneCode.Get
                If Not SCREENDATA.PhoneCodeCountryIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.PhoneCodeCountryIDComboBox_CACHEITEM)

                .PhoneCodeCountryIDComboBox.Initialize(SCREENDATA.PhoneCodeCountryIDComboBox_CACHEITEM.Data, DAL.Silos.Country_PhoneCode.Fields.COUNTRYID, DAL.Silos.Country_PhoneCode.Fields.DISPLAYPHONECODE)
                If .TaxReturnID IsNot Nothing Then .PhoneCodeCountryIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TaxReturn_Client.Fields.PHONECODECOUNTRYID, True)
                If .TaxReturnID IsNot Nothing Then .PhoneNoTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.TaxReturn_Client.Fields.PHONENO, True)

                SCREENDATA.SexIDComboBox_CACHEITEM = RENNONOR.DataLayer.Sex.Get
                If Not SCREENDATA.SexIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.SexIDComboBox_CACHEITEM)

                .SexIDComboBox.Initialize(SCREENDATA.SexIDComboBox_CACHEITEM.Data, DAL.Silos.Sex.Fields.SEXID, DAL.Silos.Sex.Fields.SEXNAME)
                If .TaxReturnID IsNot Nothing Then .SexIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TaxReturn_Client.Fields.SEXID, True)

                WFSV.IsSuppressEvents = False
                ' The assignments above come from stored data rather than user edits, so the
                ' screen starts out clean.
                IsDirty = False

            End With

        End Sub

        ''' <summary>
        ''' Copies only the birth date's current value into its InitialValue.
        ''' </summary>
        Public Sub SetControlInitialValues()
            With _cfg.Fields
                .BirthDateDatePicker.InitialValue = .BirthDateDatePicker.Value
            End With
        End Sub

#End Region

#Region "Save Events"

        ''' <summary>
        ''' Returns True only when no messages were gathered; any that are gathered appear in a
        ''' single box, one per line.
        ''' </summary>
        Public Function Main_PreSave() As Boolean

            With _cfg.Fields

                Dim errorList As New List(Of String)()

                If errorList.Count > 0 Then
                    MessageBoxHelper.ShowOK(String.Join(vbCrLf, errorList), False)
                End If

                Return errorList.Count = 0

            End With

        End Function

        Public Function Main_Save() As Boolean

            With _cfg.Fields

                ' TaxReturnID may be Nothing here for a record that has not yet been saved.
                Dim result = RENNONOR.DataLayer.TaxReturn_Client.Save(
                .TaxReturnID,
                .FirstNameTextBox.Value,
                .MiddleNameTextBox.Value,
                .LastNameTextBox.Value,
                .SexIDComboBox.SelectedValue,
                 .BirthDateDatePicker.Value,
                .CompositeSocialSecurityNoTextBox.Value,
                .OccupationTextBox.Value,
                .PhoneCodeCountryIDComboBox.SelectedValue,
                .PhoneNoTextBox.Value)

                If result.Success Then
                    ' Storing the returned ID means a later refresh or save addresses the same
                    ' record.
                    .TaxReturnID = result.ReturnValue
                    _IsDirty = False
                Else
                    ' Only failures that are not validation failures are logged, but every failure
                    ' shows its user message.
                    If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
                    MessageBoxHelper.ShowOK(result.UserErrorMessage())
                End If

                ' Copied on both success and failure.
                _cfg.HasRowVersionValidation = result.HasRowVersionValidation

                Return result.Success

            End With

        End Function

#End Region

    End Class

End Namespace
