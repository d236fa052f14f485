' Moves one foreign earned income exclusion record between the data layer and the editor controls
' held in the configuration's Fields object. RefreshControls first calls LoadScreenData to put the
' record's cache item into SCREENDATA. It then copies that item's columns into the scalar fields
' and combo boxes, loading each combo's option list just before setting its selection.
' Main_PreSave reports whether validation passed, and Main_Save sends the tax return ID and the
' four combo selections to the data layer and keeps the returned ID. Event suppression is switched
' on for the whole refresh and off at both of its exits.
Option Explicit On
Option Infer Off
Option Strict On

Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures

Namespace TaxReturn_FEIE.Editor
''' Presentation Layer Data Binder Class with no references to the Windows Form or
''' to Microsoft.Data.Component types at all.
''' Inputs and outputs are base (native) .NET collection types.
Public Class DataBinder
    ''' <summary>
    ''' Shared configuration: its Fields object holds the controls and scalar values this class
    ''' reads and writes, and it also carries the spawn parameters and the initialised, abort and
    ''' row-version flags.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Cleared by the constructor, by every completed RefreshControls and by every successful
    ''' Main_Save; this class never sets it to True.
    ''' </summary>
    Public Property IsDirty As Boolean = False

    Public Sub New(configuration As Configuration)
        _cfg = configuration
        Me.IsDirty = False
    End Sub

    ''' <summary>
    ''' 1. Load all the screen data from the API into SCREENDATA
    ''' </summary>
    Private Sub LoadScreenData()
        With _cfg.Fields
            If .TaxReturnID IsNot Nothing Then
                Dim feieCacheItem As CacheItem = RENNONOR.DataLayer.TaxReturn_FEIE.Get(.TaxReturnID, Nothing)
                ' A failed read throws at once. A successful read that does not come back as a
                ' single row (for example zero rows or two rows) throws with the second flag True,
                ' so RefreshControls never reads from an ambiguous record.
                If Not feieCacheItem.Success Then
                    Throw New ScreenDataException(feieCacheItem, False, False)
                Else
                    If Not feieCacheItem.IsSingleRow Then Throw (New ScreenDataException(feieCacheItem, True, False))
                End If
                SCREENDATA.CacheItem = feieCacheItem
            Else
                SCREENDATA.CacheItem = Nothing
            End If
        End With
    End Sub
    ''' <summary>
    ''' 2. Load all the screen dataset object from the collection(s) in SCREENDATA
    '''    and use them to populate the screen form.
    ''' </summary>
    Public Sub RefreshControls()
        With _cfg.Fields
            WFSV.IsSuppressEvents = True

            ' The reset runs before TaxReturnID is taken from the spawn parameters, so on first
            ' open every field starts cleared and only the ID carries over. Once the configuration
            ' is initialised, refreshes keep the current ID, which is how a record created by
            ' Main_Save is reloaded.
            If Not _cfg.IsInitialised Then
                ' Only required when the form is first opened (not every time the screen is refreshed)
                .ClientID = Nothing
                .InclSpouse_IsNo = False
                .IsNotValidNationality = False
                .IsProformaFEIE = False
                .IsProformaSpouseFEIE = False
                .TaxReturnID = Nothing
                .TaxReturnStatusID_IsFinal = False
                .VersionNo = Nothing
                .FEIEYNAnswerIDComboBox.SelectedValue = Nothing
                .SpouseFEIEYNAnswerIDComboBox.SelectedValue = Nothing
                .FEIEYearComboBox.SelectedValue = Nothing
                .SpouseFEIEYearComboBox.SelectedValue = Nothing
                .TaxReturnID = _cfg.SpawnParameters.TaxReturnID
            End If

            ' 283: Always load screen data into SCREENDATA etc. at the beginning of RefreshControls
            LoadScreenData()

            ' Suppression is switched off before the early return, so it is not left on while the
            ' screen is being closed.
            If _cfg.IsAbortAndClose Then
                WFSV.IsSuppressEvents = False
                Return
            End If

            ' Every read from the record is guarded by the TaxReturnID check because CacheItem is
            ' Nothing without an ID; in that case the fields keep the values reset above.
            If .TaxReturnID IsNot Nothing Then .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Int32?)(Silos.TaxReturn_FEIE.Fields.CLIENTID, True)

            If .TaxReturnID IsNot Nothing Then .InclSpouse_IsNo =
                    SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxReturn_FEIE.Fields.INCLSPOUSE_ISNO, True)

            If .TaxReturnID IsNot Nothing Then .IsNotValidNationality =
                    SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxReturn_FEIE.Fields.ISNOTVALIDNATIONALITY, True)

            If .TaxReturnID IsNot Nothing Then .IsProformaFEIE =
                    SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxReturn_FEIE.Fields.ISPROFORMAFEIE, True)

            If .TaxReturnID IsNot Nothing Then .IsProformaSpouseFEIE =
                    SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxReturn_FEIE.Fields.ISPROFORMASPOUSEFEIE, True)

            If .TaxReturnID IsNot Nothing Then .TaxReturnStatusID_IsFinal =
                    SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxReturn_FEIE.Fields.TAXRETURNSTATUSID_ISFINAL, True)

            If .TaxReturnID IsNot Nothing Then .VersionNo = SCREENDATA.CacheItem.GetSingleValue(Of Int32?)(Silos.TaxReturn_FEIE.Fields.VERSIONNO, True)

            ' The yes/no option list is loaded whether or not a record exists, so both answer
            ' combos are filled even for a new return; each combo gets its own separately fetched
            ' cache item.
            SCREENDATA.FEIEYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
            If Not SCREENDATA.FEIEYNAnswerIDComboBox_CACHEITEM.Success Then
                Throw (New ScreenDataException(SCREENDATA.FEIEYNAnswerIDComboBox_CACHEITEM, False, False))
            End If
            .FEIEYNAnswerIDComboBox.Initialize(SCREENDATA.FEIEYNAnswerIDComboBox_CACHEITEM.Data, Silos.YNAnswer.Fields.YNANSWERID, Silos.YNAnswer.Fields.YNANSWERNAME)
            ' The selection is set only after Initialize has loaded the options, and only for an
            ' existing record.
            If .TaxReturnID IsNot Nothing Then .FEIEYNAnswerIDComboBox.SelectedValue =
                    SCREENDATA.CacheItem.GetSingleValue(Of Int32?)(Silos.TaxReturn_FEIE.Fields.FEIEYNANSWERID, True)

            SCREENDATA.SpouseFEIEYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
            If Not SCREENDATA.SpouseFEIEYNAnswerIDComboBox_CACHEITEM.Success Then
                Throw (New ScreenDataException(SCREENDATA.SpouseFEIEYNAnswerIDComboBox_CACHEITEM, False, False))
            End If
            .SpouseFEIEYNAnswerIDComboBox.Initialize(SCREENDATA.SpouseFEIEYNAnswerIDComboBox_CACHEITEM.Data, Silos.YNAnswer.Fields.YNANSWERID, Silos.YNAnswer.Fields.YNANSWERNAME)
            If .TaxReturnID IsNot Nothing Then .SpouseFEIEYNAnswerIDComboBox.SelectedValue =
                    SCREENDATA.CacheItem.GetSingleValue(Of Int32?)(Silos.TaxReturn_FEIE.Fields.SPOUSEFEIEYNANSWERID, True)

            ' The year list is queried with the tax return ID, so the year combos can only be
            ' filled for an existing record. Without an ID they are marked NotAccessible rather
            ' than left empty and editable.
            If .TaxReturnID IsNot Nothing Then
                .FEIEYearComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Editable
                SCREENDATA.FEIEYearComboBox_CACHEITEM = RENNONOR.DataLayer.CalendarYear.Get(True, False, False, False,
                                                                                        True, False, False,
                                                                                        .TaxReturnID, False, False, Nothing)
                If Not SCREENDATA.FEIEYearComboBox_CACHEITEM.Success Then
                    Throw (New ScreenDataException(SCREENDATA.FEIEYearComboBox_CACHEITEM, False, False))
                End If
                .FEIEYearComboBox.Initialize(SCREENDATA.FEIEYearComboBox_CACHEITEM.Data, Silos.CalendarYear.Fields.CALENDARYEAR, Silos.CalendarYear.Fields.CALENDARYEAR)
            Else
                .FEIEYearComboBox.ControlPermissions.DependencyPermissionType = PermissionType.NotAccessible
            End If
            If .TaxReturnID IsNot Nothing Then .FEIEYearComboBox.SelectedValue =
                    SCREENDATA.CacheItem.GetSingleValue(Of Int32?)(Silos.TaxReturn_FEIE.Fields.FEIEYEAR, True)

            If .TaxReturnID IsNot Nothing Then
                .SpouseFEIEYearComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Editable
                SCREENDATA.SpouseFEIEYearComboBox_CACHEITEM = RENNONOR.DataLayer.CalendarYear.Get(True, False, False, False,
                                                                                              True, False, False,
                                                                                              .TaxReturnID, False, False, Nothing)
                If Not SCREENDATA.SpouseFEIEYearComboBox_CACHEITEM.Success Then
                    Throw (New ScreenDataException(SCREENDATA.SpouseFEIEYearComboBox_CACHEITEM, False, False))
                End If
                .SpouseFEIEYearComboBox.Initialize(SCREENDATA.SpouseFEIEYearComboBox_CACHEITEM.Data, Silos.CalendarYear.Fields.CALENDARYEAR,
                                                   Silos.CalendarYear.Fields.CALENDARYEAR)
            Else
                .SpouseFEIEYearComboBox.ControlPermissions.DependencyPermissionType = PermissionType.NotAccessible
            End If
            If .TaxReturnID IsNot Nothing Then .SpouseFEIEYearComboBox.SelectedValue =
                    SCREENDATA.CacheItem.GetSingleValue(Of Int32?)(Silos.TaxReturn_FEIE.Fields.SPOUSEFEIEYEAR, True)

            ' Suppression ends only after every combo has its options and selection. IsDirty is
            ' cleared last so the values just loaded count as the unchanged state.
            WFSV.IsSuppressEvents = False

            Me.IsDirty = False
        End With
    End Sub

    Public Sub SetControlInitialValues()
    End Sub

#Region " Specific Validation "
    ''' <summary>
    ''' Collects messages into errors, shows any of them together in one OK message box joined by
    ''' newlines, and returns True only when the list is empty. Main_Save does no checking of its
    ''' own.
    ''' </summary>
    Public Function Main_PreSave() As Boolean
        With _cfg.Fields
            ' Collect Errors here and display them consolidated in a MessageBox and return false

            Dim errors As New List(Of String)
            If errors.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbNewLine, errors), False)

            Return (errors.Count = 0)
        End With
    End Function
#End Region

#Region " Save "
    ''' <summary>
    ''' Sends the current ID, which is Nothing for a new return, together with the two answer and
    ''' two year selections.
    ''' </summary>
    Public Function Main_Save() As Boolean
        With _cfg.Fields
            Dim procResult As ProcResult = RENNONOR.DataLayer.TaxReturn_FEIE.Save(
                .TaxReturnID,
                .FEIEYNAnswerIDComboBox.SelectedValue,
                .FEIEYearComboBox.SelectedValue,
                .SpouseFEIEYNAnswerIDComboBox.SelectedValue,
                .SpouseFEIEYearComboBox.SelectedValue,
                Nothing,
                Nothing
                )
            ' On success the returned value becomes TaxReturnID, so the next RefreshControls loads
            ' the saved row and enables the year combos. On failure the ID and IsDirty are left
            ' unchanged.
            If procResult.Success Then
                .TaxReturnID = procResult.ReturnValue
                Me.IsDirty = False
            Else
                ' Only failures that are not validation failures are logged, but the user message
                ' is shown for every failure.
                If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)
                MessageBoxHelper.ShowOK(procResult.UserErrorMessage(Nothing, Nothing), False)
            End If
            ' Copied whether or not the save succeeded, so the configuration always reflects the
            ' latest save attempt.
            _cfg.HasRowVersionValidation = procResult.HasRowVersionValidation
            Return procResult.Success
        End With
    End Function
#End Region

End Class
End Namespace
