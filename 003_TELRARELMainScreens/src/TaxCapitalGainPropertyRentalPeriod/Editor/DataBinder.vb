Option Explicit On
Option Strict On

Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.Helpers

Namespace TaxCapitalGainPropertyRentalPeriod.Editor
''' <summary>
''' Moves one rental period between the data layer and the screen fields held in the configuration,
''' and tracks unsaved changes through IsDirty.
''' </summary>
Public Class DataBinder

    Private ReadOnly _cfg As Configuration

    Public Property IsDirty As Boolean = False

    Public Sub New(configuration As Configuration)

        _cfg = configuration

        IsDirty = False

    End Sub

    ''' <summary>
    ''' Puts the saved row for an existing period into SCREENDATA.CacheItem. With no period ID it
    ''' clears the cache item, so a new record never reads values left from an earlier one. A failed
    ''' load, or a result that is not a single row, throws ScreenDataException; the two throws
    ''' differ only in the second argument.
    ''' </summary>
    Private Sub LoadScreenData()


        With _cfg.Fields

            'Load Screen Data (Cache)
            If .TaxCapitalGainPropertyRentalPeriodID IsNot Nothing Then

                ' This would also be the place where we load the cache item for screen fields that 
                ' are populated from a different silo than that used for this screen
                Dim cacheItem = RENNONOR.DataLayer.TaxCapitalGainPropertyRentalPeriod.Get(.TaxCapitalGainPropertyRentalPeriodID, Nothing)

                If cacheItem.Success = False Then
                    Throw New TELRAREL.Common.Structures.ScreenDataException(cacheItem, False, False)
                ElseIf cacheItem.IsSingleRow = False Then
                    Throw New TELRAREL.Common.Structures.ScreenDataException(cacheItem, True, False)
                Else
                    ' At the very end we set the Cache Item
                    ' So do not change this call to the Get Method
                    SCREENDATA.CacheItem = cacheItem
                End If

            Else
                ' Ensure the Cacheitem is nothing
                SCREENDATA.CacheItem = Nothing
            End If

        End With

    End Sub

    ''' <summary>
    ''' Events stay suppressed for the whole refresh so that setting control values does not fire
    ''' change handlers. Every exit must switch suppression back off, as the early abort exit does.
    ''' The refresh ends with IsDirty False because loaded values are not user edits.
    ''' </summary>
    Public Sub RefreshControls()

        With _cfg.Fields

            ' ---REF:DATABINDING_SUPPRESS_EVENTS
            WFSV.IsSuppressEvents = True

            ' Runs on the first call only. It resets every bound field, then takes the period ID
            ' from the spawn parameters. LoadScreenData depends on that ID being set first.
            If _cfg.IsInitialised = False Then

                ' Perform operations here that should only occur the first time RefreshControls is called
                .TaxCapitalGainPropertyID = Nothing
                .TaxCapitalGainPropertyRentalPeriodID = Nothing
                .TaxReturnID = Nothing
                .EndDateDatePicker.Value = Nothing
                .PropertyShortAddressTextBox.Value = Nothing
                .StartDateDatePicker.Value = Nothing
                ' ---REF:DATABINDING_CONSTRUCTOR_UNLINK
                .TaxCapitalGainPropertyRentalPeriodID = _cfg.SpawnParameters.TaxCapitalGainPropertyRentalPeriodID

            End If

            ' Populate the cache items for screen silos, relies on...
            ' 1. The Controls Datasource being set inside of ControlFactory
            ' The controls DataSource is set when it is declared in ControlFactory
            ' 2. All bound controls having been unlinked and defaulted above

            LoadScreenData()

            ' Restores event handling before leaving early; otherwise the screen would stay with
            ' events suppressed.
            If _cfg.IsAbortAndClose Then
                WFSV.IsSuppressEvents = False
                Exit Sub
            End If

            ' Populate the value for TaxCapitalGainPropertyID
            ' Can be controlled by the ReferenceDataProvider Class if a Form Spawn or Filter
            ' requires or forces a un-makable value
            If .TaxCapitalGainPropertyRentalPeriodID IsNot Nothing Then
                ' An existing period takes its parent property from the saved row. A new one takes
                ' it from the spawn parameters on the first build only, and later refreshes keep
                ' the value already in the field.
                .TaxCapitalGainPropertyID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.TaxCapitalGainPropertyRentalPeriod.Fields.TAXCAPITALGAINPROPERTYID, True)
            End If

            ' Only unlink if we are adding a brand new repository item (not initialised on first screen build)
            If (.TaxCapitalGainPropertyRentalPeriodID Is Nothing AndAlso _cfg.IsInitialised = False) Then
                ' ---REF:DATABINDING_CONSTRUCTOR_UNLINK
                .TaxCapitalGainPropertyID = _cfg.SpawnParameters.TaxCapitalGainPropertyID
            End If


            ' Populate the value for TaxReturnID
            ' Can be controlled by the ReferenceDataProvider Class if a Form Spawn or Filter
            ' requires or forces a un-makable value
            If .TaxCapitalGainPropertyRentalPeriodID IsNot Nothing Then
                .TaxReturnID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.TaxCapitalGainPropertyRentalPeriod.Fields.TAXRETURNID, True)
            End If

            ' Only unlink if we are adding a brand new repository item (not initialised on first screen build)
            If (.TaxCapitalGainPropertyRentalPeriodID Is Nothing AndAlso _cfg.IsInitialised = False) Then
                ' ---REF:DATABINDING_CONSTRUCTOR_UNLINK
                .TaxReturnID = _cfg.SpawnParameters.TaxReturnID
            End If


            ' The dates and address are read for an existing period. A new record keeps the empty
            ' dates set on the first call.
            If .TaxCapitalGainPropertyRentalPeriodID IsNot Nothing Then
                .EndDateDatePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of DateTime?)(Common.DAL.Silos.TaxCapitalGainPropertyRentalPeriod.Fields.ENDDATE, True)
            End If


            If .TaxCapitalGainPropertyRentalPeriodID IsNot Nothing Then
                .PropertyShortAddressTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.TaxCapitalGainPropertyRentalPeriod.Fields.PROPERTYSHORTADDRESS, True)
            End If

            ' A new period has no stored row, so the address is read from the parent property.
            If .TaxCapitalGainPropertyRentalPeriodID Is Nothing AndAlso .TaxCapitalGainPropertyID IsNot Nothing Then
                .PropertyShortAddressTextBox.Value = RENNONOR.DataLayer.TaxCapitalGainProperty_SimpleList.Get(.TaxCapitalGainPropertyID, Nothing, False, False, Nothing).GetSingleValue(Of String)(Common.DAL.Silos.TaxCapitalGainProperty_SimpleList.Fields.PROPERTYSHORTADDRESS)
            End If


            If .TaxCapitalGainPropertyRentalPeriodID IsNot Nothing Then
                .StartDateDatePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of DateTime?)(Common.DAL.Silos.TaxCapitalGainPropertyRentalPeriod.Fields.STARTDATE, True)
            End If

            ' ---REF:DATABINDING_SUPPRESS_EVENTS
            WFSV.IsSuppressEvents = False

            ' ---REF:DATABINDING_FORM_CLEAN
            IsDirty = False

        End With

    End Sub

    ''' <summary>
    ''' Must run after the values are loaded, or the initial values would be the cleared defaults.
    ''' Only the two date pickers receive an initial value.
    ''' </summary>
    Public Sub SetControlInitialValues()

        With _cfg.Fields

            ' Send the Initial Value of certain controls into the Control
            ' This MUST be done within the RefreshControls() method after all form data is loaded
            ' Silos need to be populated before these values on the Datasource can be defined

            .EndDateDatePicker.InitialValue = .EndDateDatePicker.Value
            .StartDateDatePicker.InitialValue = .StartDateDatePicker.Value

        End With

    End Sub


    Public Function Main_PreSave() As Boolean

        With _cfg.Fields

            Dim errorList As New List(Of String)

            If errorList.Count > 0 Then
                RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Join(vbNewLine, errorList), False)
            End If

            Return errorList.Count = 0

        End With

    End Function

    ''' <summary>
    ''' On success the returned ID is written back, so the next save or delete sends this row's ID.
    ''' On failure only non-validation errors are logged, and the user sees the message in both
    ''' cases.
    ''' </summary>
    Public Function Main_Save() As Boolean

        With _cfg.Fields

            Dim procResult = RENNONOR.DataLayer.TaxCapitalGainPropertyRentalPeriod.Save(.TaxCapitalGainPropertyRentalPeriodID, .TaxCapitalGainPropertyID, .StartDateDatePicker.Value, .EndDateDatePicker.Value, Nothing, Nothing)

            If procResult.Success = True Then
                .TaxCapitalGainPropertyRentalPeriodID = procResult.ReturnValue
                IsDirty = False ' ---REF:DATABINDING_FORM_CLEAN
            Else
                If procResult.IsNotValidation Then
                  MainForm.LogScreenProcResultError(procResult, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxCapitalGainPropertyRentalPeriod\TaxCapitalGainPropertyRentalPeriod.Editor\DataBinder.vb", "Main_Save")
                End If
                RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(procResult.UserErrorMessage(Nothing, Nothing), False)
            End If

            ' Copied after both success and failure, so the configuration always reflects the
            ' latest save attempt.
            _cfg.HasRowVersionValidation = procResult.HasRowVersionValidation

            Return procResult.Success

        End With


    End Function

    ''' <summary>
    ''' Deletes by the current period ID. On failure it shows the error, logs it if it is not a
    ''' validation error, and returns False.
    ''' </summary>
    Public Function Delete() As Boolean

        Dim procResult = RENNONOR.DataLayer.TaxCapitalGainPropertyRentalPeriod.Delete(_cfg.Fields.TaxCapitalGainPropertyRentalPeriodID, Nothing, Nothing)

        If procResult.Success = True Then
            Return True
        Else
            If procResult.IsNotValidation Then
                MainForm.LogScreenProcResultError(procResult, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxCapitalGainPropertyRentalPeriod\TaxCapitalGainPropertyRentalPeriod.Editor\DataBinder.vb", "Delete")
            End If
            RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(procResult.UserErrorMessage(Nothing, Nothing), False)
            Return False
        End If

    End Function

End Class
End Namespace
