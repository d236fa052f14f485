' Moves data between the data layer and the editor's controls. RefreshControls resets the screen
' on first load, loads the record through LoadScreenData, derives the parent property and return
' IDs, fills the currency and improvement-type lookups and sets each control's value. Main_PreSave
' checks the input, Main_Save writes it and keeps the new ID, and Delete removes the record. The
' loaded record and lookup lists live in SCREENDATA, and IsDirty tells Configuration.Refresh
' whether a reload is needed.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Helpers
Imports TELRAREL.Common
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures

Namespace TaxCapitalGainPropertyImprovement.Editor
Public Class DataBinder

#Region "FIELDS"

    Private ReadOnly _cfg As Configuration

#End Region

#Region "PROPERTIES"

    ''' <summary>
    ''' Cleared after a successful RefreshControls or Main_Save. While it is True,
    ''' Configuration.Refresh reloads the controls from the database.
    ''' </summary>
    Public Property IsDirty As Boolean = False

#End Region

#Region "EVENTS"

    Sub New(configuration As Configuration)
        _cfg = configuration
        Me.IsDirty = False
    End Sub

#End Region

#Region "METHODS"

    ''' <summary>
    ''' A Nothing ID means a new record, so the cache item is cleared rather than loaded. A failed
    ''' read, or a result that is not a single row, raises a ScreenDataException, which
    ''' Configuration.Refresh catches and turns into an abort.
    ''' </summary>
    Private Sub LoadScreenData()
        With _cfg.Fields
            'NOTE: could pass in the prevue for these updates...there is significant performance to be gained here!

            If .TaxCapitalGainPropertyImprovementID IsNot Nothing Then
                Dim loadedItem As CacheItem = RENNONOR.DataLayer.TaxCapitalGainPropertyImprovement.Get(.TaxCapitalGainPropertyImprovementID, Nothing)

                If Not loadedItem.Success Then Throw New ScreenDataException(loadedItem, False, False)
                If Not loadedItem.IsSingleRow Then Throw New ScreenDataException(loadedItem, True, False)

                SCREENDATA.CacheItem = loadedItem
            Else
                SCREENDATA.CacheItem = Nothing
            End If
        End With
    End Sub

    Public Sub RefreshControls()
        With _cfg.Fields
            ' Suppressed so that the values set below do not fire the BusinessLogic handlers wired
            ' by the Controller. The Catch restores it before rethrowing, so a failed load does
            ' not leave events off.
            Settings.WFSV.IsSuppressEvents = True
            Try

            'SETUP SCREEN VARIABLES AND CACHED DATA
            If Not (_cfg.IsInitialised) Then
                ' On first load only, every screen variable and control is cleared and the record
                ' ID comes from the spawn parameters. On later refreshes, such as after Main_Save
                ' has stored a new ID, that ID is kept and the saved record is reloaded.
                .TaxCapitalGainPropertyID = Nothing
                .TaxCapitalGainPropertyImprovementID = Nothing
                .TaxReturnID = Nothing
                .CurrencyIDComboBox.SelectedValue = Nothing
                .ImprovementAmtTextBox.Value = Nothing
                .ImprovementDateDatePicker.Value = Nothing
                .ImprovementTypeIDComboBox.SelectedValue = Nothing
                .OtherImprovementTextTextBox.Value = Nothing
                .PropertyShortAddressTextBox.Value = Nothing

                .TaxCapitalGainPropertyImprovementID = _cfg.SpawnParameters.TaxCapitalGainPropertyImprovementID
            End If

            LoadScreenData()

            ' Stops filling controls when the screen is already set to abort. Events are
            ' re-enabled first, because this exit bypasses the Catch.
            If _cfg.IsAbortAndClose Then
                Settings.WFSV.IsSuppressEvents = False
                Exit Sub
            End If

            ' Parent IDs come from the loaded record when editing, and from the spawn parameters
            ' only when a new record is first shown. On later refreshes of a new record they keep
            ' their current values.
            If .TaxCapitalGainPropertyImprovementID IsNot Nothing Then
                .TaxCapitalGainPropertyID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.TaxCapitalGainPropertyImprovement.Fields.TAXCAPITALGAINPROPERTYID)
            End If

            If .TaxCapitalGainPropertyImprovementID Is Nothing AndAlso _cfg.IsInitialised = False Then
                .TaxCapitalGainPropertyID = _cfg.SpawnParameters.TaxCapitalGainPropertyID
            End If

            If .TaxCapitalGainPropertyImprovementID IsNot Nothing Then
                .TaxReturnID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.TaxCapitalGainPropertyImprovement.Fields.TAXRETURNID)
            End If

            If .TaxCapitalGainPropertyImprovementID Is Nothing AndAlso _cfg.IsInitialised = False Then
                .TaxReturnID = _cfg.SpawnParameters.TaxReturnID
            End If
            'LOAD DATA FOR CONTROLS
            'CurrencyIDComboBox
            SCREENDATA.CurrencyIDComboBox_CACHEITEM = RENNONOR.DataLayer.Currency.Get(Nothing, False, False, Nothing)
            ' Lookup lists are fetched again on every refresh, and a failed fetch aborts through
            ' ScreenDataException. Each combo box is initialised with its list before its
            ' SelectedValue is set, so the stored ID can be matched against the items.
            If Not SCREENDATA.CurrencyIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.CurrencyIDComboBox_CACHEITEM, False, False)
            .CurrencyIDComboBox.Initialize(SCREENDATA.CurrencyIDComboBox_CACHEITEM.Data, Common.DAL.Silos.Currency.Fields.CURRENCYID, Common.DAL.Silos.Currency.Fields.CURRENCYCODE)

            'CurrencyIDComboBox
            If .TaxCapitalGainPropertyImprovementID IsNot Nothing Then .CurrencyIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.TaxCapitalGainPropertyImprovement.Fields.CURRENCYID)

            'ImprovementAmtTextBox
            If .TaxCapitalGainPropertyImprovementID IsNot Nothing Then .ImprovementAmtTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Common.DAL.Silos.TaxCapitalGainPropertyImprovement.Fields.IMPROVEMENTAMT)

            'ImprovementDateDatePicker
            If .TaxCapitalGainPropertyImprovementID IsNot Nothing Then .ImprovementDateDatePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(Common.DAL.Silos.TaxCapitalGainPropertyImprovement.Fields.IMPROVEMENTDATE)

            'ImprovementTypeIDComboBox
            SCREENDATA.ImprovementTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.ImprovementType.Get(Nothing, Nothing)
            If Not SCREENDATA.ImprovementTypeIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.ImprovementTypeIDComboBox_CACHEITEM, False, False)
            .ImprovementTypeIDComboBox.Initialize(SCREENDATA.ImprovementTypeIDComboBox_CACHEITEM.Data, ImprovementType.Fields.IMPROVEMENTTYPEID, ImprovementType.Fields.IMPROVEMENTTYPENAME)

            'ImprovementTypeIDComboBox
            If .TaxCapitalGainPropertyImprovementID IsNot Nothing Then .ImprovementTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.TaxCapitalGainPropertyImprovement.Fields.IMPROVEMENTTYPEID)

            'OtherImprovementTextTextBox
            If .TaxCapitalGainPropertyImprovementID IsNot Nothing Then .OtherImprovementTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.TaxCapitalGainPropertyImprovement.Fields.OTHERIMPROVEMENTTEXT)

            'PropertyShortAddressTextBox
            If .TaxCapitalGainPropertyImprovementID IsNot Nothing Then .PropertyShortAddressTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.TaxCapitalGainPropertyImprovement.Fields.PROPERTYSHORTADDRESS)

            ' A new record has no stored address, so it is read from the property list using the
            ' parent property ID. With no parent ID, the address is not looked up.
            If .TaxCapitalGainPropertyImprovementID Is Nothing AndAlso .TaxCapitalGainPropertyID IsNot Nothing Then
                .PropertyShortAddressTextBox.Value = RENNONOR.DataLayer.TaxCapitalGainProperty_SimpleList.Get(.TaxCapitalGainPropertyID, Nothing, False, False, Nothing).GetSingleValue(Of String)(TaxCapitalGainProperty_SimpleList.Fields.PROPERTYSHORTADDRESS)
            End If

            Settings.WFSV.IsSuppressEvents = False
            IsDirty = False
            Catch
                Settings.WFSV.IsSuppressEvents = False
                Throw
            End Try
        End With
    End Sub

    ''' <summary>
    ''' ShowScreen calls this after Refresh, so the date picker's InitialValue captures the value
    ''' just loaded, which is Nothing for a new record.
    ''' </summary>
    Public Sub SetControlInitialValues()
        With _cfg.Fields


            '    !! OTHER
            'ImprovementDateDatePicker Initial Value Must be set after form has been displayed.  Only needed for Date Based Dependant Controls
            .ImprovementDateDatePicker.InitialValue = .ImprovementDateDatePicker.Value


        End With
    End Sub

#End Region

#Region "DATABASE INTERACTION"

    ''' <summary>
    ''' Only the amount is checked: an empty amount passes, and a value below the box's MinValue
    ''' fails. For example, with a MinValue of 0, an amount of -5 adds one message; all messages are
    ''' shown together in one box and the function returns False.
    ''' </summary>
    Public Function Main_PreSave() As Boolean
        With _cfg.Fields
            Dim messageList As New List(Of String)
            If .ImprovementAmtTextBox.Value IsNot Nothing AndAlso .ImprovementAmtTextBox.Value < .ImprovementAmtTextBox.MinValue Then messageList.Add($"* Improvement Amt is less than the minimum value ({ .ImprovementAmtTextBox.MinValue})")

            If messageList.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbNewLine, messageList))

            Return messageList.Count = 0

        End With
    End Function

    Public Function Main_Save() As Boolean
        With _cfg.Fields

            ' A Nothing ID is passed for a new record. On success the returned value becomes the
            ' ID, so later saves and refreshes work on the stored row.
            Dim result As ProcResult = RENNONOR.DataLayer.TaxCapitalGainPropertyImprovement.Save(.TaxCapitalGainPropertyImprovementID,
                                                                                             .TaxCapitalGainPropertyID,
                                                                                             .ImprovementTypeIDComboBox.SelectedValue,
                                                                                             .OtherImprovementTextTextBox.Value,
                                                                                             .CurrencyIDComboBox.SelectedValue,
                                                                                             .ImprovementAmtTextBox.Value,
                                                                                             .ImprovementDateDatePicker.Value,
                                                                                             Nothing,
                                                                                             Nothing)
            If result.Success Then
                .TaxCapitalGainPropertyImprovementID = result.ReturnValue
                Me.IsDirty = False
            Else
                ' Non-validation failures are logged as well as shown, while validation failures
                ' are only shown to the user.
                If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
                MessageBoxHelper.ShowOK(result.UserErrorMessage)
            End If
            ' Copied whether or not the save succeeded.
            _cfg.HasRowVersionValidation = result.HasRowVersionValidation

            Return result.Success
        End With
    End Function

    ''' <summary>
    ''' Deletes the record with the current ID and reports failures the same way Main_Save does,
    ''' returning True only on success.
    ''' </summary>
    Public Function Delete() As Boolean
        Dim result As ProcResult = RENNONOR.DataLayer.TaxCapitalGainPropertyImprovement.Delete(_cfg.Fields.TaxCapitalGainPropertyImprovementID, Nothing, Nothing)
        If result.Success Then
            Return True
        Else
            If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
            MessageBoxHelper.ShowOK(result.UserErrorMessage)
            Return False
        End If
    End Function

#End Region

End Class
End Namespace
