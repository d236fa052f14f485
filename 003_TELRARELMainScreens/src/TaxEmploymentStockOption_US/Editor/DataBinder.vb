' Moves one stock-option record between the data layer and the editor's controls, using the fields
' of a shared configuration object for both the controls and the record state. RefreshControls
' starts by calling LoadScreenData, which caches the stored row whenever an ID is set. Each
' control is then filled from that cached row, or from the spawning screen's parameters when a new
' record is being added. Main_PreSave checks numeric minimums. Main_Save writes the fields back
' and keeps the returned ID. Delete removes the record by ID, and IsDirty is cleared after each
' refresh or successful save.
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures

Namespace TaxEmploymentStockOption_US.Editor

Public Class DataBinder

    ''' <summary>
    ''' Throws ScreenDataException when the fetch fails or does not return exactly one row. With no
    ''' ID the cache is set to Nothing, which is why every later read of SCREENDATA.CacheItem in
    ''' RefreshControls is guarded by an ID check.
    ''' </summary>
    Private Sub LoadScreenData()

        With _cfg.Fields

            If .TaxEmploymentStockOptionID IsNot Nothing Then

                Dim loadedItem As CacheItem = RENNONOR.DataLayer.TaxEmploymentStockOption.Get(.TaxEmploymentStockOptionID, Nothing)

                If loadedItem.Success = False Then
                    Throw New ScreenDataException(loadedItem, False, False)
                End If

                If loadedItem.IsSingleRow = False Then
                    Throw New ScreenDataException(loadedItem, True, False)
                End If

                SCREENDATA.CacheItem = loadedItem
            Else
                SCREENDATA.CacheItem = Nothing
            End If

        End With

    End Sub

    Public Sub RefreshControls()

        With _cfg.Fields

            ' Control assignments below run with event suppression on. The Finally block turns it
            ' off again even when a ScreenDataException escapes.
            WFSV.IsSuppressEvents = True

            Try

            'Are we performing an initial load of this screen? If so, set any default values
            If _cfg.IsInitialised = False Then

                ' Defaults are applied only on the first load. A later refresh, for example after
                ' saving, keeps the current ID and fills the controls from the reloaded row
                ' instead.
                .TaxEmploymentStockOptionID = Nothing
                .TaxReturnID = Nothing

                .CompensationTypeIDComboBox.SelectedValue = Nothing
                .EmployerNameTextBox.Value = Nothing
                .ExerciseDateDatePicker.Value = Nothing
                .ExercisePriceTextBox.Value = Nothing
                .GrantDateDatePicker.Value = Nothing
                .GrantPriceTextBox.Value = Nothing
                .NoOfSharesTextBox.Value = Nothing
                .OtherCompensationTypeNameTextBox.Value = Nothing
                .VestDateDatePicker.Value = Nothing

                .IsNotRestrictedStockUnits = False
                .IsOther = False
                .TaxReturnStatusID_IsFinal = False

                'Assign any selected ID's from the spawning screen...
                .TaxEmploymentStockOptionID = _cfg.SpawnParameters.TaxEmploymentStockOptionID

            End If

            'Load the screen's data into the cache item structure...
            LoadScreenData()

            'Has the user clicked 'Delete' from a browser screen and if so, was the delete successful?  If not...abort!
            If _cfg.IsAbortAndClose Then
                ' This early return also skips the IsDirty reset, because that reset sits after
                ' the Try block.
                WFSV.IsSuppressEvents = False
                Return
            End If

            'When editing, bind extra data held on parent tables...
            If .TaxEmploymentStockOptionID IsNot Nothing Then
                ' When editing, the parent tax return ID comes from the stored row. When adding,
                ' it comes from the spawn parameters, but only on the first load. A later refresh
                ' while still adding leaves the current value in place.
                .TaxReturnID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxEmploymentStockOption.Fields.TAXRETURNID)
            End If

            'If adding, populate the cache item from any available values from the spawning screen
            If .TaxEmploymentStockOptionID Is Nothing AndAlso _cfg.IsInitialised = False Then
                .TaxReturnID = _cfg.SpawnParameters.TaxReturnID
            End If

            ' The full compensation type list is fetched again on every refresh, with no filter
            ' arguments, and a failed fetch aborts the refresh.
            SCREENDATA.CompensationTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.CompensationType.Get(Nothing, Nothing)

            If SCREENDATA.CompensationTypeIDComboBox_CACHEITEM.Success = False Then
                Throw New ScreenDataException(SCREENDATA.CompensationTypeIDComboBox_CACHEITEM)
            End If

            ' The list is bound with the type ID as the value field and the type name as the
            ' displayed text. After this, SelectedValue can be set to a stored ID.
            .CompensationTypeIDComboBox.Initialize(SCREENDATA.CompensationTypeIDComboBox_CACHEITEM.Data, Silos.CompensationType.Fields.COMPENSATIONTYPEID, Silos.CompensationType.Fields.COMPENSATIONTYPENAME)

            If .TaxEmploymentStockOptionID IsNot Nothing Then
                .CompensationTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxEmploymentStockOption.Fields.COMPENSATIONTYPEID)
            End If

            If .TaxEmploymentStockOptionID IsNot Nothing Then
                .EmployerNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.TaxEmploymentStockOption.Fields.EMPLOYERNAME)
            End If

            If .TaxEmploymentStockOptionID IsNot Nothing Then
                .ExerciseDateDatePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(Silos.TaxEmploymentStockOption.Fields.EXERCISEDATE)
            End If

            If .TaxEmploymentStockOptionID IsNot Nothing Then
                .ExercisePriceTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.TaxEmploymentStockOption.Fields.EXERCISEPRICE)
            End If

            If .TaxEmploymentStockOptionID IsNot Nothing Then
                .GrantDateDatePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(Silos.TaxEmploymentStockOption.Fields.GRANTDATE)
            End If

            If .TaxEmploymentStockOptionID IsNot Nothing Then
                .GrantPriceTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.TaxEmploymentStockOption.Fields.GRANTPRICE)
            End If

            If .TaxEmploymentStockOptionID IsNot Nothing Then
                .NoOfSharesTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.TaxEmploymentStockOption.Fields.NOOFSHARES)
            End If

            If .TaxEmploymentStockOptionID IsNot Nothing Then
                .OtherCompensationTypeNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.TaxEmploymentStockOption.Fields.OTHERCOMPENSATIONTYPENAME)
            End If

            If .TaxEmploymentStockOptionID IsNot Nothing Then
                .VestDateDatePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(Silos.TaxEmploymentStockOption.Fields.VESTDATE)
            End If

            If .TaxEmploymentStockOptionID IsNot Nothing Then
                ' When editing, the flag comes from the saved row. When adding, it is looked up
                ' from the selected compensation type. When adding with nothing selected, it keeps
                ' its previous value, which is False on a first load.
                .IsNotRestrictedStockUnits = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxEmploymentStockOption.Fields.ISNOTRESTRICTEDSTOCKUNITS)
            End If

            If .TaxEmploymentStockOptionID Is Nothing AndAlso .CompensationTypeIDComboBox.SelectedValue IsNot Nothing Then
                .IsNotRestrictedStockUnits = RENNONOR.DataLayer.CompensationType.Get(.CompensationTypeIDComboBox.SelectedValue, Nothing).GetSingleValue(Of Boolean)(Silos.CompensationType.Fields.ISNOTRESTRICTEDSTOCKUNITS)
            End If

            If .IsNotRestrictedStockUnits = True Then
                ' The trailing asterisk on the caption depends only on this flag. This method sets
                ' the caption but enforces nothing.
                .ExerciseDateDatePicker_Label.Caption = "Exercise Date: *"
            Else
                .ExerciseDateDatePicker_Label.Caption = "Exercise Date: "
            End If

            If .TaxEmploymentStockOptionID IsNot Nothing Then
                ' Same pattern as the restricted-stock flag: the stored row is used when editing,
                ' and the selected compensation type when adding. Its value decides whether the
                ' Other Description caption gets an asterisk.
                .IsOther = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxEmploymentStockOption.Fields.ISOTHER)
            End If

            If .TaxEmploymentStockOptionID Is Nothing AndAlso .CompensationTypeIDComboBox.SelectedValue IsNot Nothing Then
                .IsOther = RENNONOR.DataLayer.CompensationType.Get(.CompensationTypeIDComboBox.SelectedValue, Nothing).GetSingleValue(Of Boolean)(Silos.CompensationType.Fields.ISOTHER)
            End If

            If .IsOther = True Then
                .OtherCompensationTypeNameTextBox_Label.Caption = "Other Description: *"
            Else
                .OtherCompensationTypeNameTextBox_Label.Caption = "Other Description: "
            End If

            If .TaxEmploymentStockOptionID IsNot Nothing Then
                .TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxEmploymentStockOption.Fields.TAXRETURNSTATUSID_ISFINAL)
            End If

            'Populate any Read-Only Fields after the original SCREENDATA.CacheItem has been saved...

            If .TaxEmploymentStockOptionID Is Nothing AndAlso .TaxReturnID IsNot Nothing Then
                ' For a new record with a known tax return, the final-status flag is read from
                ' that parent return.
                .TaxReturnStatusID_IsFinal = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID, Nothing).GetSingleValue(Of Boolean)(Silos.TaxReturn_Simple.Fields.TAXRETURNSTATUSID_ISFINAL)
            End If

            Finally
                WFSV.IsSuppressEvents = False
            End Try

            ' Cleared after binding so that the values just assigned by code are not counted as
            ' user edits.
            IsDirty = False

        End With

    End Sub

    ''' <summary>
    ''' Records the current date values as the baseline. Only the three date pickers get one here.
    ''' </summary>
    Public Sub SetControlInitialValues()

        With _cfg.Fields

            .ExerciseDateDatePicker.InitialValue = .ExerciseDateDatePicker.Value
            .GrantDateDatePicker.InitialValue = .GrantDateDatePicker.Value
            .VestDateDatePicker.InitialValue = .VestDateDatePicker.Value

        End With

    End Sub

    Public Function Main_PreSave() As Boolean

        Dim errors As New List(Of String)

        With _cfg.Fields

            ' A blank value passes this check. For example, with MinValue 0 and a value of -5, the
            ' message reads "* Exercise Price is less than the minimum value (0)".
            If (.ExercisePriceTextBox.Value IsNot Nothing) AndAlso (.ExercisePriceTextBox.Value < .ExercisePriceTextBox.MinValue) Then
                errors.Add(String.Format("* Exercise Price is less than the minimum value ({0})", .ExercisePriceTextBox.MinValue))
            End If

            If (.GrantPriceTextBox.Value IsNot Nothing) AndAlso (.GrantPriceTextBox.Value < .GrantPriceTextBox.MinValue) Then
                errors.Add(String.Format("* Grant Price is less than the minimum value ({0})", .GrantPriceTextBox.MinValue))
            End If

            If (.NoOfSharesTextBox.Value IsNot Nothing) AndAlso (.NoOfSharesTextBox.Value < .NoOfSharesTextBox.MinValue) Then
                errors.Add(String.Format("* No of Shares is less than the minimum value ({0})", .NoOfSharesTextBox.MinValue))
            End If

            ' All failures are shown together in one dialog, one per line. The function returns
            ' True only when the list is empty.
            If errors.Count > 0 Then
                RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Join(vbCrLf, errors), False)
            End If

            Return errors.Count = 0

        End With

    End Function

    Public Function Main_Save() As Boolean

        Dim pr As ProcResult

        With _cfg.Fields

            ' Two positional arguments, the tenth and the last, are passed as Nothing. All other
            ' values come straight from the controls and the bound IDs.
            pr = RENNONOR.DataLayer.TaxEmploymentStockOption_US.Save(.TaxEmploymentStockOptionID, .TaxReturnID, .EmployerNameTextBox.Value, .CompensationTypeIDComboBox.SelectedValue, .OtherCompensationTypeNameTextBox.Value, .GrantDateDatePicker.Value, .ExerciseDateDatePicker.Value, .GrantPriceTextBox.Value, .ExercisePriceTextBox.Value, Nothing, .NoOfSharesTextBox.Value, .VestDateDatePicker.Value, Nothing)

            If pr.Success Then

                ' Storing the returned ID means the next RefreshControls treats the screen as
                ' editing and reloads the saved row.
                .TaxEmploymentStockOptionID = pr.ReturnValue

                IsDirty = False

            Else

                ' Only failures that are not validation failures are logged. The user sees the
                ' error message in both cases.
                If pr.IsNotValidation Then
                    MainForm.LogScreenProcResultError(pr)
                End If

                RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(pr.UserErrorMessage(Nothing, Nothing), ShortText:=False)

            End If

            ' Copied whether or not the save succeeded, so the configuration reflects the latest
            ' attempt.
            _cfg.HasRowVersionValidation = pr.HasRowVersionValidation

            Return pr.Success

        End With

    End Function

    Public Function Delete() As Boolean

        ' Starts as False and is never set to True, so every failure path returns False.
        Dim ReturnAbortAndClose As Boolean

        Dim pr As ProcResult

        With _cfg.Fields

            ' Deletes by the bound ID only, passing Nothing for the other two arguments.
            pr = RENNONOR.DataLayer.TaxEmploymentStockOption.Delete(.TaxEmploymentStockOptionID, Nothing, Nothing)

            If pr.Success Then

                Return True

            Else
                ' As in Main_Save, only failures that are not validation failures are logged, and
                ' the message is shown either way.
                If pr.IsNotValidation = True Then
                    MainForm.LogScreenProcResultError(pr)
                End If
                RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(pr.UserErrorMessage(Nothing, Nothing), ShortText:=False)
                ReturnAbortAndClose = False
            End If

        End With

        Return ReturnAbortAndClose

    End Function

#Region "Code Behind..."

    ''' <summary>
    ''' The shared configuration. Its Fields hold the control references, the bound IDs and the
    ''' derived flags, and it also carries spawn parameters and state flags.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Public Sub New(configuration As Configuration)

        _cfg = configuration

        IsDirty = False

    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' Cleared by the constructor, at the end of a full RefreshControls and after a successful
    ''' Main_Save.
    ''' </summary>
    Public Property IsDirty As Boolean = False

#End Region

End Class

End Namespace
