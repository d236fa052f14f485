' Loads one tax trip row and the trip-type list into the screen's fields and controls, and saves
' or deletes that row through the data layer. RefreshControls is the load path: on first load it
' resets every field, then LoadScreenData fills the shared SCREENDATA cache, and cached columns
' are copied into fields and controls. For a new trip (no TaxTripID), the spouse, final-status and
' version values come from the parent tax return instead. Main_PreSave runs before Main_Save, and
' IsDirty is cleared after each load and each successful save.
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Structures

Namespace TaxTrip.Editor

''' <summary>Class for handling getting and setting of the screens 
''' data from and to the database </summary>
Public Class DataBinder

    ' Declare a reference to the parent view, so we can access its accessors
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' When true, the configuration's Refresh reloads the controls even after initialisation; it is
    ''' reset to false after every RefreshControls and every successful Main_Save.
    ''' </summary>
    Private _IsDirty As Boolean = False
    Public Property IsDirty() As Boolean
        Get
            Return _IsDirty
        End Get
        Set(Value As Boolean)
            _IsDirty = Value
        End Set
    End Property

#Region " Constructor "

    ''' <summary>Constructor, pass a reference of the main view</summary>
    Public Sub New(configuration As Configuration)

        _cfg = configuration

        IsDirty = False

    End Sub

#End Region

#Region " Load data "

    ''' <summary>
    ''' Stores the trip row in SCREENDATA.CacheItem for the GetSingleValue reads that follow, or
    ''' clears it for a new trip so no earlier row is read. A failed call, or a result that is not
    ''' exactly one row, throws ScreenDataException, which Refresh turns into abort-and-close.
    ''' </summary>
    Private Sub LoadScreenData()

        With _cfg.Fields

            ' load the editor screen data ranking cache item
            If .TaxTripID IsNot Nothing Then
                Dim c = RENNONOR.DataLayer.TaxTrip.Get(.TaxTripID, Nothing)
                If Not c.Success Then
                    Throw New ScreenDataException(c, False, False)
                End If
                If Not c.IsSingleRow Then
                    Throw New ScreenDataException(c, True, False)
                End If
                SCREENDATA.CacheItem = c
            Else
                SCREENDATA.CacheItem = Nothing
            End If

        End With

    End Sub

#End Region

#Region " Populate Remaining Controls "

    Public Sub RefreshControls()

        With _cfg.Fields

            ' Events stay suppressed while values are written into controls, and every exit from
            ' this method turns suppression back off: the Catch clears the flag before rethrowing,
            ' and the abort check clears it before returning.
            WFSV.IsSuppressEvents = True

            ' Only the first load resets fields and takes TaxTripID from the spawn parameters.
            ' Later refreshes keep the current TaxTripID, so after Main_Save stores a new ID, the
            ' saved row is reloaded.
            If Not _cfg.IsInitialised Then
                .ClientID = Nothing
                .HasProformaData = False
                .TaxReturnID = Nothing
                .TaxTripID = Nothing
                .ArrivalDateDatePicker.Value = Nothing
                .DepartureDateDatePicker.Value = Nothing
                .TSJTypeIDComboBox.SelectedValue = Nothing
                .WorkingDaysTextBox.Value = Nothing
                .InclSpouse_IsNo = False
                .TaxReturnStatusID_IsFinal = False
                .VersionNo = Nothing
                .TaxTripID = _cfg.SpawnParameters.TaxTripID
            End If

            ' The following code needs to be run whenever a save is performed
            Try
                LoadScreenData()
            Catch
                WFSV.IsSuppressEvents = False
                Throw
            End Try

            If _cfg.IsAbortAndClose Then
                WFSV.IsSuppressEvents = False
                Exit Sub
            End If

            If .TaxTripID IsNot Nothing Then
                .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.TaxTrip.Fields.CLIENTID, True)
            End If
            If .TaxTripID IsNot Nothing Then
                .HasProformaData = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.TaxTrip.Fields.HASPROFORMADATA, True)
            End If
            If .TaxTripID IsNot Nothing Then
                .TaxReturnID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.TaxTrip.Fields.TAXRETURNID, True)
            End If
            ' For a new trip, the parent return's ID comes from the spawn parameters only on the
            ' first load. After that, the value already in the field is kept.
            If .TaxTripID Is Nothing AndAlso Not _cfg.IsInitialised Then
                .TaxReturnID = _cfg.SpawnParameters.TaxReturnID
            End If
            If .TaxTripID IsNot Nothing Then
                .ArrivalDateDatePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of DateTime?)(Common.DAL.Silos.TaxTrip.Fields.ARRIVALDATE, True)
            End If
            If .TaxTripID IsNot Nothing Then
                .DepartureDateDatePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of DateTime?)(Common.DAL.Silos.TaxTrip.Fields.DEPARTUREDATE, True)
            End If
            ' The trip-type list is fetched and bound on every refresh, before the saved TSJTypeID
            ' is assigned, so the selected value is set on a combo that already holds its data.
            SCREENDATA.TSJTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.TSJType.Get(Nothing, True, Nothing)
            If Not SCREENDATA.TSJTypeIDComboBox_CACHEITEM.Success Then
                Throw New ScreenDataException(SCREENDATA.TSJTypeIDComboBox_CACHEITEM, False, False)
            End If
            .TSJTypeIDComboBox.Initialize(SCREENDATA.TSJTypeIDComboBox_CACHEITEM.Data, TSJType.Fields.TSJTYPEID, TSJType.Fields.TSJTYPENAME)
            If .TaxTripID IsNot Nothing Then
                .TSJTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.TaxTrip.Fields.TSJTYPEID, True)
            End If
            If .TaxTripID IsNot Nothing Then
                .WorkingDaysTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.TaxTrip.Fields.WORKINGDAYS, True)
            End If
            If .TaxTripID IsNot Nothing Then
                .InclSpouse_IsNo = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.TaxTrip.Fields.INCLSPOUSE_ISNO, True)
            End If
            ' For a new trip with a parent return, this flag and the two below are read from the
            ' return itself, with a separate TaxReturn_Simple.Get call for each of the three
            ' values.
            If .TaxTripID Is Nothing AndAlso .TaxReturnID IsNot Nothing Then
                .InclSpouse_IsNo = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID, Nothing).GetSingleValue(Of Boolean)(TaxReturn_Simple.Fields.INCLSPOUSE_ISNO, True)
            End If
            If .TaxTripID IsNot Nothing Then
                .TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.TaxTrip.Fields.TAXRETURNSTATUSID_ISFINAL, True)
            End If
            If .TaxTripID Is Nothing AndAlso .TaxReturnID IsNot Nothing Then
                .TaxReturnStatusID_IsFinal = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID, Nothing).GetSingleValue(Of Boolean)(TaxReturn_Simple.Fields.TAXRETURNSTATUSID_ISFINAL, True)
            End If
            If .TaxTripID IsNot Nothing Then
                .VersionNo = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.TaxTrip.Fields.VERSIONNO, True)
            End If
            If .TaxTripID Is Nothing AndAlso .TaxReturnID IsNot Nothing Then
                .VersionNo = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID, Nothing).GetSingleValue(Of Integer?)(TaxReturn_Simple.Fields.VERSIONNO, True)
            End If

            WFSV.IsSuppressEvents = False
            IsDirty = False

        End With

    End Sub

    ''' <summary>
    ''' Called from ShowScreen after Refresh. It takes the current date picker values as their
    ''' baseline, and only these two controls receive an InitialValue here.
    ''' </summary>
    Public Sub SetControlInitialValues()

        With _cfg.Fields

            ' Set InitialValues where appropriate,
            ' e.g. after save the initial value needs to be updated so
            ' that a user cannot save again when this has not been changed.
            .ArrivalDateDatePicker.InitialValue = .ArrivalDateDatePicker.Value
            .DepartureDateDatePicker.InitialValue = .DepartureDateDatePicker.Value

        End With

    End Sub

#End Region

#Region " Presave checks "

    ''' <summary>
    ''' Collects every failed check, shows them together as one message separated by newlines, and
    ''' returns False if any check failed. An empty Working Days value passes. If MinValue were 1
    ''' and 0 were entered, the message would quote 1 and the save would not run.
    ''' </summary>
    Public Function Main_PreSave() As Boolean

        ' Presave checks, to help identify after debugging
        With _cfg.Fields

            Dim errors As New List(Of String)

            If .WorkingDaysTextBox.Value IsNot Nothing AndAlso .WorkingDaysTextBox.Value < .WorkingDaysTextBox.MinValue Then
                errors.Add(String.Format("* Working Days is less than the minimum value ({0})", .WorkingDaysTextBox.MinValue))
            End If

            If errors.Count > 0 Then
                Helpers.MessageBoxHelper.ShowOK(String.Join(vbNewLine, errors), False)
            End If

            Return errors.Count = 0

        End With

    End Function

#End Region

#Region " Save & Delete "

    ''' <summary>
    ''' Arguments follow the stored procedure's parameter order, and the trailing two are passed as
    ''' Nothing. Returns the data layer's Success flag.
    ''' </summary>
    Public Function Main_Save() As Boolean

        With _cfg.Fields

            ' Call Proc Save sp
            ' should appear in order of params in stored procedure
            Dim res = RENNONOR.DataLayer.TaxTrip.Save(.TaxTripID, .TaxReturnID, .TSJTypeIDComboBox.SelectedValue, .ArrivalDateDatePicker.Value, .DepartureDateDatePicker.Value, .WorkingDaysTextBox.Value, Nothing, Nothing)

            ' On success, the returned ID becomes TaxTripID, so an added trip is loaded as an
            ' existing row on the next refresh. On failure, only non-validation errors are logged,
            ' and the user sees the error message either way.
            If res.Success Then
                ' SUCCESSFUL SAVE IF WE HAVE GOT HERE
                .TaxTripID = res.ReturnValue
                IsDirty = False
            Else
                ' FAILED SAVE IF WE HAVE GOT HERE
                If res.IsNotValidation Then
                    MainForm.LogScreenProcResultError(res)
                End If
                Helpers.MessageBoxHelper.ShowOK(res.UserErrorMessage(Nothing, Nothing), False)
            End If

            ' Set whether or not the save succeeded, so the configuration can tell when a save was
            ' rejected by a row version check.
            _cfg.HasRowVersionValidation = res.HasRowVersionValidation
            Return res.Success

        End With

    End Function


    ''' <summary>
    ''' Deletes by the current TaxTripID and returns the data layer's result. Fields and the cache
    ''' are left as they are, whether the delete succeeds or fails.
    ''' </summary>
    Public Function Delete() As Boolean

        With _cfg.Fields

            ' should appear in order of params in stored procedure
            Dim res = RENNONOR.DataLayer.TaxTrip.Delete(.TaxTripID, Nothing, Nothing)

            If res.Success Then
                ' SUCCESSFUL DELETE IF WE HAVE GOT HERE
                ' return true, success
                Return True
            Else
                ' FAILED DELETE IF WE HAVE GOT HERE
                If res.IsNotValidation Then
                    MainForm.LogScreenProcResultError(res)
                End If
                Helpers.MessageBoxHelper.ShowOK(res.UserErrorMessage(Nothing, Nothing), False)
                Return False
            End If

        End With

    End Function

#End Region

End Class

End Namespace
