' Moves one self-employment vehicle record between the data layer and the editor controls.
' RefreshControls is the load path. On first load it clears every field and takes the vehicle ID
' from the spawn parameters. LoadScreenData then fetches the record into SCREENDATA.CacheItem.
' Each control is filled from that cache when an ID exists, or from the spawn parameters for a new
' record, and the business combo list is loaded for the tax return. Main_PreSave checks minimum
' mileages, Main_Save writes the values and keeps the returned ID, and Delete removes the record
' by ID.
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures

Namespace TaxSelfEmploymentVehicle_NonUS.Editor
Public Class DataBinder
    Private ReadOnly _cfg As TaxSelfEmploymentVehicle_NonUS.Editor.Configuration

    Sub New(ByVal configuration As TaxSelfEmploymentVehicle_NonUS.Editor.Configuration)
        IsDirty = False
        _cfg = configuration
        IsDirty = False
    End Sub

    ''' <summary>
    ''' Cleared after every completed load and successful save; Configuration.Refresh reloads the
    ''' controls when it is True.
    ''' </summary>
    Public Property IsDirty As Boolean

    Private Sub LoadScreenData()
        With _cfg.Fields
            'Note: ScreenDataException thrown for any errors that are not data issues

            If .TaxSelfEmploymentVehicleID.HasValue Then

                ' Fetched only for an existing record; the ID is the one set on first load or
                ' returned by the last save.
                Dim vehicleData = RENNONOR.DataLayer.TaxSelfEmploymentVehicle.Get(.TaxSelfEmploymentVehicleID, Nothing)

                ' A failed call and a result that is not exactly one row both throw
                ' ScreenDataException, differing only in the second constructor flag.
                If Not vehicleData.Success Then
                    Throw New ScreenDataException(vehicleData, False, False)
                ElseIf Not vehicleData.IsSingleRow Then
                    Throw New ScreenDataException(vehicleData, True, False)
                End If

                SCREENDATA.CacheItem = vehicleData


            Else
                ' A new record has no cache, so the fill steps in RefreshControls skip every cache
                ' read.
                SCREENDATA.CacheItem = Nothing
            End If

        End With

    End Sub

    Public Sub RefreshControls()
        With _cfg.Fields
            WFSV.IsSuppressEvents = True


            'Retain Spawn Parameters
            If Not _cfg.IsInitialised Then
                .HasNoProformaData = False
                .HasProformaData = False
                .TaxReturnID = Nothing
                .TaxSelfEmploymentVehicleID = Nothing
                .BusinessMileageCountTextBox.Value = Nothing
                .CarServiceDateDatePicker.Value = Nothing
                .CommutingMileageCountTextBox.Value = Nothing
                .PersonalMileageCountTextBox.Value = Nothing
                .VehicleNameTextBox.Value = Nothing
                .TaxSelfEmploymentIDComboBox.SelectedValue = Nothing
                .TaxSelfEmploymentVehicleID = _cfg.SpawnParameters.TaxSelfEmploymentVehicleID
            End If

            LoadScreenData()

            ' Events are turned back on before the early return, so suppression does not stay on
            ' after an abort.
            If _cfg.IsAbortAndClose Then
                WFSV.IsSuppressEvents = False
                Return
            End If

            If .TaxSelfEmploymentVehicleID.HasValue Then
                ' HasNoProformaData decides whether the vehicle name label shows the trailing
                ' asterisk.
                .HasNoProformaData = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.TaxSelfEmploymentVehicle.Fields.HASNOPROFORMADATA, True)
            End If
            If .HasNoProformaData Then
                .VehicleNameTextBox_Label.Caption = "Vehicle Name / Registration: *"
            Else
                .VehicleNameTextBox_Label.Caption = "Vehicle Name / Registration: "
            End If
            If .TaxSelfEmploymentVehicleID.HasValue Then
                .HasProformaData = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.TaxSelfEmploymentVehicle.Fields.HASPROFORMADATA, True)
            End If
            If .TaxSelfEmploymentVehicleID.HasValue Then
                .TaxReturnID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TaxSelfEmploymentVehicle.Fields.TAXRETURNID, True)
            End If
            ' A new record takes its tax return from the spawn parameters, and only on first load;
            ' later refreshes keep the current value.
            If Not .TaxSelfEmploymentVehicleID.HasValue AndAlso Not _cfg.IsInitialised Then
                .TaxReturnID = _cfg.SpawnParameters.TaxReturnID
            End If
            If .TaxSelfEmploymentVehicleID.HasValue Then
                .BusinessMileageCountTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TaxSelfEmploymentVehicle.Fields.BUSINESSMILEAGECOUNT, True)
            End If
            If .TaxSelfEmploymentVehicleID.HasValue Then
                .CarServiceDateDatePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(DAL.Silos.TaxSelfEmploymentVehicle.Fields.CARSERVICEDATE, True)
            End If
            If .TaxSelfEmploymentVehicleID.HasValue Then
                .CommutingMileageCountTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TaxSelfEmploymentVehicle.Fields.COMMUTINGMILEAGECOUNT, True)
            End If
            If .TaxSelfEmploymentVehicleID.HasValue Then
                .PersonalMileageCountTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TaxSelfEmploymentVehicle.Fields.PERSONALMILEAGECOUNT, True)
            End If
            If .TaxSelfEmploymentVehicleID.HasValue Then
                .VehicleNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.TaxSelfEmploymentVehicle.Fields.VEHICLENAME, True)
            End If
            ' The combo is enabled and its list loaded only when a tax return is known. Otherwise
            ' it is disabled and its list is not reloaded.
            If .TaxReturnID.HasValue Then

                .TaxSelfEmploymentIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled

                SCREENDATA.TaxSelfEmploymentIDComboBox_CACHEITEM = RENNONOR.DataLayer.TaxSelfEmployment_NonUSSimpleList.Get(.TaxReturnID, Nothing, False, True, Nothing)

                If Not SCREENDATA.TaxSelfEmploymentIDComboBox_CACHEITEM.Success Then
                    Throw New ScreenDataException(SCREENDATA.TaxSelfEmploymentIDComboBox_CACHEITEM, False, False)
                End If

                ' TAXSELFEMPLOYMENTID is the value of each item and BUSINESSFULLNAME its displayed
                ' text.
                .TaxSelfEmploymentIDComboBox.Initialize(SCREENDATA.TaxSelfEmploymentIDComboBox_CACHEITEM.Data, DAL.Silos.TaxSelfEmployment_NonUSSimpleList.Fields.TAXSELFEMPLOYMENTID, DAL.Silos.TaxSelfEmployment_NonUSSimpleList.Fields.BUSINESSFULLNAME)

            Else
                .TaxSelfEmploymentIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Disabled
            End If
            If .TaxSelfEmploymentVehicleID.HasValue Then
                ' The selection is set after the list is initialised, so the stored ID can match a
                ' loaded item.
                .TaxSelfEmploymentIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TaxSelfEmploymentVehicle.Fields.TAXSELFEMPLOYMENTID, True)
            End If
            If Not .TaxSelfEmploymentVehicleID.HasValue AndAlso Not _cfg.IsInitialised Then
                .TaxSelfEmploymentIDComboBox.SelectedValue = _cfg.SpawnParameters.TaxSelfEmploymentID
            End If

            WFSV.IsSuppressEvents = False
            IsDirty = False
        End With
    End Sub

    Public Sub SetControlInitialValues()
        With _cfg.Fields

            ' Only the service date control records an initial value.
            .CarServiceDateDatePicker.InitialValue = .CarServiceDateDatePicker.Value

        End With
    End Sub

#Region "Save"

    Public Function Main_PreSave() As Boolean
        With _cfg.Fields
            Dim PreSaveErrors As New List(Of String)
            ' Empty boxes skip the check. For example, if MinValue were 0, a value of -5 would add
            ' the Business Miles message with (0).
            If .BusinessMileageCountTextBox.Value IsNot Nothing AndAlso .BusinessMileageCountTextBox.Value < .BusinessMileageCountTextBox.MinValue Then
                PreSaveErrors.Add(String.Format("* Business Miles is less than the minimum value ({0})", .BusinessMileageCountTextBox.MinValue))
            End If
            If .CommutingMileageCountTextBox.Value IsNot Nothing AndAlso .CommutingMileageCountTextBox.Value < .CommutingMileageCountTextBox.MinValue Then
                PreSaveErrors.Add(String.Format("* Commuting Miles is less than the minimum value ({0})", .CommutingMileageCountTextBox.MinValue))
            End If
            If .PersonalMileageCountTextBox.Value IsNot Nothing AndAlso .PersonalMileageCountTextBox.Value < .PersonalMileageCountTextBox.MinValue Then
                PreSaveErrors.Add(String.Format("* Personal Miles is less than the minimum value ({0})", .PersonalMileageCountTextBox.MinValue))
            End If
            ' All messages appear in one box, one per line, and the function returns True only
            ' when there were none.
            If PreSaveErrors.Count > 0 Then
                MessageBoxHelper.ShowOK(String.Join(ControlChars.CrLf, PreSaveErrors), False)
            End If
            Return PreSaveErrors.Count = 0
        End With
    End Function

    Public Function Main_Save() As Boolean
        With _cfg.Fields
            ' TaxSelfEmploymentVehicleID is Nothing for a new record; the last two arguments are
            ' always Nothing.
            Dim procResult = RENNONOR.DataLayer.TaxSelfEmploymentVehicle.Save(
                .TaxSelfEmploymentVehicleID,
                .TaxSelfEmploymentIDComboBox.SelectedValue,
                .VehicleNameTextBox.Value,
                .CarServiceDateDatePicker.Value,
                .BusinessMileageCountTextBox.Value,
                .CommutingMileageCountTextBox.Value,
                .PersonalMileageCountTextBox.Value,
                Nothing,
                Nothing)

            If procResult.Success Then
                ' The returned value becomes the record's ID, so a later RefreshControls loads the
                ' saved row from the data layer.
                .TaxSelfEmploymentVehicleID = procResult.ReturnValue
                IsDirty = False
            Else
                ' Only failures that are not validation failures are logged, but every failure
                ' shows its user message.
                If procResult.IsNotValidation Then
                    MainForm.LogScreenProcResultError(procResult, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxSelfEmploymentVehicle_NonUS\TaxSelfEmploymentVehicle_NonUS.Editor\DataBinder.vb", "Main_Save")
                End If
                MessageBoxHelper.ShowOK(procResult.UserErrorMessage(Nothing, Nothing), False)
            End If

            ' The row version flag is copied to the configuration whether the save succeeded or
            ' not.
            _cfg.HasRowVersionValidation = procResult.HasRowVersionValidation

            Return procResult.Success
        End With
    End Function

    Public Function Delete() As Boolean

        ' Deletes by the current vehicle ID; on failure it shows the user message and returns
        ' False.
        Dim procResult = RENNONOR.DataLayer.TaxSelfEmploymentVehicle.Delete(_cfg.Fields.TaxSelfEmploymentVehicleID, Nothing, Nothing)
        If procResult.Success Then
            Return True
        Else
            If procResult.IsNotValidation Then
                MainForm.LogScreenProcResultError(procResult, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxSelfEmploymentVehicle_NonUS\TaxSelfEmploymentVehicle_NonUS.Editor\DataBinder.vb", "Delete")
            End If
            MessageBoxHelper.ShowOK(procResult.UserErrorMessage(Nothing, Nothing), False)
            Return False
        End If

    End Function

#End Region

End Class
End Namespace
