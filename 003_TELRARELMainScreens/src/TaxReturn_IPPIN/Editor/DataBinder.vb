' Moves IPPIN data between the data layer and the editor's controls. LoadScreenData fetches the
' tax-return row into SCREENDATA.CacheItem. RefreshControls resets Fields on first load, calls
' LoadScreenData, then copies the flags and control values out of that cache and loads the yes/no
' lookup lists. Main_PreSave and Main_Save send the control values back to the data layer. IsDirty
' is cleared after each completed refresh and each successful save, and Configuration.Refresh
' reads it to decide whether to reload.
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Structures

Namespace TaxReturn_IPPIN.Editor

    Public Class DataBinder
        Private ReadOnly _cfg As Configuration

#Region "Properties"
        Public Property IsDirty As Boolean = False
#End Region 'Properties

#Region "Constructors"

        Public Sub New(configuration As Configuration)
            _cfg = configuration
            IsDirty = False
        End Sub

#End Region 'Constructors

#Region "Core Functions"

        ''' <summary>
        ''' With no TaxReturnID the cache is set to Nothing, which is why every cache read in
        ''' RefreshControls is guarded by TaxReturnID.HasValue. A failed call, or a result that is
        ''' not a single row, throws ScreenDataException, with True passed in the second case.
        ''' Configuration.Refresh turns that exception into an abort.
        ''' </summary>
        Private Sub LoadScreenData()
            With _cfg.Fields
                If .TaxReturnID.HasValue Then

                    Dim result = Helpers.RENNONOR.DataLayer.TaxReturn_IPPIN.Get(.TaxReturnID)
                    If Not result.Success Then Throw New ScreenDataException(result)
                    If Not result.IsSingleRow Then Throw New ScreenDataException(result, True)
                    SCREENDATA.CacheItem = result

                Else
                    SCREENDATA.CacheItem = Nothing
                End If
            End With
        End Sub

        Public Sub RefreshControls()

            With _cfg.Fields
                WFSV.IsSuppressEvents = True 'Prevent Control changed events firing
                ' The Finally turns events back on even when a data call throws.
                Try

                'Form level initialisation
                If Not _cfg.IsInitialised Then
                    ' First load only: every flag and control is cleared, then TaxReturnID is
                    ' taken from the spawn parameters so LoadScreenData knows which row to fetch.
                    .ClientID = Nothing
                    .InclSpouse_IsNo = False
                    .IsNotValidNationality = False
                    .TaxReturnID = Nothing
                    .TaxReturnStatusID_IsFinal = False
                    .IPPINTextBox.Value = Nothing
                    .IPPINYNAnswerIDComboBox.SelectedValue = Nothing

                    .SpouseIPPINTextBox.Value = Nothing
                    .SpouseIPPINYNAnswerIDComboBox.SelectedValue = Nothing

                    ' Values based on spawn parameters - used mainly on 'Add' screens, but can be used to initialise values on editor screens also


                    .TaxReturnID = _cfg.SpawnParameters.TaxReturnID

                End If

                LoadScreenData()

                ' If the screen is already flagged to abort, stop here before reading the cache.
                If _cfg.IsAbortAndClose Then
                    WFSV.IsSuppressEvents = False
                    Return
                End If

                ' Each value is read from the cached row only when a TaxReturnID exists. Without
                ' an ID, the first load forces the three flags to False, and later refreshes keep
                ' whatever values the flags already hold.
                If .TaxReturnID.HasValue Then .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.TaxReturn_IPPIN.Fields.CLIENTID)
                If .TaxReturnID.HasValue Then .InclSpouse_IsNo = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.TaxReturn_IPPIN.Fields.INCLSPOUSE_ISNO)

                If Not .TaxReturnID.HasValue AndAlso Not _cfg.IsInitialised Then .InclSpouse_IsNo = False

                If .TaxReturnID.HasValue Then .IsNotValidNationality = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.TaxReturn_IPPIN.Fields.ISNOTVALIDNATIONALITY)

                If Not .TaxReturnID.HasValue AndAlso Not _cfg.IsInitialised Then .IsNotValidNationality = False

                If .TaxReturnID.HasValue Then .TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.TaxReturn_IPPIN.Fields.TAXRETURNSTATUSID_ISFINAL)

                If Not .TaxReturnID.HasValue AndAlso Not _cfg.IsInitialised Then .TaxReturnStatusID_IsFinal = False

                If .TaxReturnID.HasValue Then .IPPINTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.TaxReturn_IPPIN.Fields.IPPIN)

                ' The yes/no list is fetched on every refresh and bound with YNANSWERID as the
                ' value and YNANSWERNAME as the text. The stored answer is selected only after
                ' Initialize, so the list it picks from is already loaded.
                SCREENDATA.IPPINYNAnswerIDComboBox_CACHEITEM = Helpers.RENNONOR.DataLayer.YNAnswer.Get()
                If Not SCREENDATA.IPPINYNAnswerIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.IPPINYNAnswerIDComboBox_CACHEITEM)
                .IPPINYNAnswerIDComboBox.Initialize(SCREENDATA.IPPINYNAnswerIDComboBox_CACHEITEM.Data, YNAnswer.Fields.YNANSWERID, YNAnswer.Fields.YNANSWERNAME)
                If .TaxReturnID.HasValue Then .IPPINYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.TaxReturn_IPPIN.Fields.IPPINYNANSWERID)

                If .TaxReturnID.HasValue Then .SpouseIPPINTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.TaxReturn_IPPIN.Fields.SPOUSEIPPIN)

                ' The spouse combo gets its own fetch of the same list, held in a separate cache
                ' slot.
                SCREENDATA.SpouseIPPINYNAnswerIDComboBox_CACHEITEM = Helpers.RENNONOR.DataLayer.YNAnswer.Get()
                If Not SCREENDATA.SpouseIPPINYNAnswerIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.SpouseIPPINYNAnswerIDComboBox_CACHEITEM)
                .SpouseIPPINYNAnswerIDComboBox.Initialize(SCREENDATA.SpouseIPPINYNAnswerIDComboBox_CACHEITEM.Data, YNAnswer.Fields.YNANSWERID, YNAnswer.Fields.YNANSWERNAME)
                If .TaxReturnID.HasValue Then .SpouseIPPINYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.TaxReturn_IPPIN.Fields.SPOUSEIPPINYNANSWERID)

                Finally
                    WFSV.IsSuppressEvents = False
                End Try

                ' Reached only when no exception escaped, so a failed load leaves IsDirty
                ' unchanged.
                IsDirty = False
            End With
        End Sub
        Public Sub SetControlInitialValues()
            With _cfg.Fields 'Control initial values are not bound with a cache item
            End With
        End Sub

        ''' <summary>
        ''' Returns True only when the errors list is empty; otherwise all messages are shown in one
        ''' box, one per line, and False is returned.
        ''' </summary>
        Public Function Main_PreSave() As Boolean
            With _cfg.Fields
                Dim errors As List(Of String) = New List(Of String)

                If errors.Count > 0 Then
                    MessageBoxHelper.ShowOK(String.Join(ControlChars.NewLine, errors))
                End If
                Return errors.Count = 0
            End With
        End Function

        Public Function Main_Save() As Boolean

            With _cfg.Fields
                ' TaxReturnID is passed even when it has no value. On success the returned value
                ' becomes the current TaxReturnID and IsDirty is cleared.
                Dim callSuccess = Helpers.RENNONOR.DataLayer.TaxReturn_IPPIN.Save(
               .TaxReturnID,
               .IPPINYNAnswerIDComboBox.SelectedValue,
               .IPPINTextBox.Value,
               .SpouseIPPINYNAnswerIDComboBox.SelectedValue,
               .SpouseIPPINTextBox.Value)

                If callSuccess.Success Then
                    .TaxReturnID = callSuccess.ReturnValue
                    IsDirty = False
                Else
                    ' Only failures that are not validation failures are logged to the main form,
                    ' but the user message is shown for every failure.
                    If callSuccess.IsNotValidation Then MainForm.LogScreenProcResultError(callSuccess)

                    MessageBoxHelper.ShowOK(callSuccess.UserErrorMessage())
                End If
                ' Copied to the configuration whether the save succeeded or failed.
                _cfg.HasRowVersionValidation = callSuccess.HasRowVersionValidation
                Return callSuccess.Success
            End With
        End Function

#End Region 'Core Functions

    End Class

End Namespace
