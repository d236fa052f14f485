' Moves ISA tax-return data between the data layer and the editor controls. RefreshControls resets
' fields on first load, loads the record for TaxReturnID through LoadScreenData, fills both combo
' boxes from lookup lists, and copies record values into Fields while events are suppressed.
' Main_Save writes control values back and stores the returned ID. IsDirty is cleared after each
' load and each successful save, and Configuration.Refresh uses it to decide whether to reload.
Option Explicit On
Option Strict On

Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Helpers
Imports TELRAREL.Common.Structures

Namespace TaxReturn_ISA.Editor
Public Class DataBinder

#Region " Private Variables "

    ''' <summary>
    ''' Shared configuration, used to reach Fields, SpawnParameters and the abort and initialisation
    ''' flags.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

#End Region

#Region " Properties "

    ''' <summary>
    ''' Configuration.Refresh reloads the controls whenever this is True.
    ''' </summary>
    Public Property IsDirty As Boolean = False

#End Region

    Sub New(configuration As Configuration)

        _cfg = configuration

        IsDirty = False

    End Sub

#Region " Screen Load Methods "

    Private Sub LoadScreenData()

        With _cfg.Fields

            If .TaxReturnID IsNot Nothing Then

                ' Fetches the record for the current TaxReturnID.
                Dim cacheItem As CacheItem = RENNONOR.DataLayer.TaxReturn_ISA.Get(.TaxReturnID, Nothing)

                ' A failed fetch, or one that does not return exactly one row, throws
                ' ScreenDataException with different flags; Configuration.Refresh catches it and
                ' sets the abort flag.
                If cacheItem.Success = False Then
                    Throw New ScreenDataException(cacheItem, False, False)
                End If
                If cacheItem.IsSingleRow = False Then
                    Throw New ScreenDataException(cacheItem, True, False)
                End If

                SCREENDATA.CacheItem = cacheItem

            Else

                ' With no ID there is no record to show, so the cache is cleared.
                SCREENDATA.CacheItem = Nothing

            End If

        End With

    End Sub

#End Region

#Region " Screen Datasource Methods "

    Public Sub RefreshControls()

        WFSV.IsSuppressEvents = True

        With _cfg.Fields

            ' Reset happens only on first load; afterwards TaxReturnID comes from the spawn
            ' parameters, and Nothing there means a new record.
            If _cfg.IsInitialised = False Then

                'Initialise new screen parameters

                .ClientID = Nothing
                .IsNotValidNationality = False
                .TaxReturnID = Nothing
                .TaxReturnStatusID_IsFinal = False
                .VersionNo = Nothing

                .ISANotesTextBox.Value = Nothing

                .ISATypeIDComboBox.SelectedValue = Nothing
                .ISAYNAnswerIDComboBox.SelectedValue = Nothing

                .TaxReturnID = _cfg.SpawnParameters.TaxReturnID

            End If

            LoadScreenData()

            ' Events are switched back on before leaving early so the screen is not left with them
            ' suppressed.
            If _cfg.IsAbortAndClose Then
                WFSV.IsSuppressEvents = False
                Exit Sub
            End If

            '--------------------------------------------------------------------------------------------------------

            If .TaxReturnID IsNot Nothing Then .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn_ISA.Fields.CLIENTID, True)

            ' Record values are copied only when an ID exists; for a new record these fields keep
            ' the values set in the first-load reset.
            If .TaxReturnID IsNot Nothing Then .IsNotValidNationality = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxReturn_ISA.Fields.ISNOTVALIDNATIONALITY, True)

            If .TaxReturnID IsNot Nothing Then .TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxReturn_ISA.Fields.TAXRETURNSTATUSID_ISFINAL, True)

            If .TaxReturnID IsNot Nothing Then .VersionNo = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn_ISA.Fields.VERSIONNO, True)

            '--------------------------------------------------------------------------------------------------------

            If .TaxReturnID IsNot Nothing Then .ISANotesTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.TaxReturn_ISA.Fields.ISANOTES, True)

            ' The ISA type list is fetched on every refresh, whether or not there is an ID, and a
            ' failed fetch throws.
            SCREENDATA.ISATypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.ISAType.Get(Nothing, Nothing)

            If SCREENDATA.ISATypeIDComboBox_CACHEITEM.Success = False Then
                Throw New ScreenDataException(SCREENDATA.ISATypeIDComboBox_CACHEITEM, False, False)
            End If

            .ISATypeIDComboBox.Initialize(SCREENDATA.ISATypeIDComboBox_CACHEITEM.Data, ISAType.Fields.ISATYPEID, ISAType.Fields.ISATYPENAME)

            ' The selection is set after Initialize so the value can be matched against the bound
            ' list.
            If .TaxReturnID IsNot Nothing Then .ISATypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn_ISA.Fields.ISATYPEID, True)

            '--------------------------------------------------------------------------------------------------------

            SCREENDATA.ISAYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)

            ' A failed Y/N answer lookup throws in the same way as the type lookup.
            If SCREENDATA.ISAYNAnswerIDComboBox_CACHEITEM.Success = False Then
                Throw New ScreenDataException(SCREENDATA.ISAYNAnswerIDComboBox_CACHEITEM, False, False)
            End If

            .ISAYNAnswerIDComboBox.Initialize(SCREENDATA.ISAYNAnswerIDComboBox_CACHEITEM.Data, YNAnswer.Fields.YNANSWERID, YNAnswer.Fields.YNANSWERNAME)

            If .TaxReturnID IsNot Nothing Then .ISAYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn_ISA.Fields.ISAYNANSWERID, True)

            '--------------------------------------------------------------------------------------------------------

        End With

        ' Events are switched back on and the binder is marked clean only after every control has
        ' been filled.
        WFSV.IsSuppressEvents = False

        IsDirty = False

    End Sub

#End Region

#Region " Screen Control Initial Value Methods "

    Public Sub SetControlInitialValues()

    End Sub

#End Region

#Region " Screen Save Trigger Methods "

    ''' <summary>
    ''' Shows any collected messages joined by line breaks in one OK box, and returns True only when
    ''' there are none.
    ''' </summary>
    Public Function Main_PreSave() As Boolean

        With _cfg.Fields

            Dim errorMessageList As New List(Of String)

            If errorMessageList.Count > 0 Then

                MessageBoxHelper.ShowOK(String.Join(vbCrLf, errorMessageList), False)

            End If

            Return (errorMessageList.Count = 0)

        End With

    End Function

    Public Function Main_Save() As Boolean

        With _cfg.Fields

            ' A Nothing TaxReturnID is passed for a new record; the combo selections and notes
            ' text go straight to the data layer.
            Dim saveResult As TELRAREL.Common.DAL.Framework.ProcResult = RENNONOR.DataLayer.TaxReturn_ISA.Save(.TaxReturnID,
                                                                                                 .ISAYNAnswerIDComboBox.SelectedValue,
                                                                                                 .ISATypeIDComboBox.SelectedValue,
                                                                                                 CStr(.ISANotesTextBox.Value),
                                                                                                 Nothing,
                                                                                                 Nothing)

            If saveResult.Success = True Then
                ' Keeping the returned ID means later saves and reloads work on the same record.
                .TaxReturnID = saveResult.ReturnValue
                IsDirty = False
            Else
                ' Only non-validation failures are logged, but the user message is shown in every
                ' failure case.
                If saveResult.IsNotValidation Then
                    MainForm.LogScreenProcResultError(saveResult)
                End If
                MessageBoxHelper.ShowOK(saveResult.UserErrorMessage(Nothing, Nothing), False)
            End If

            ' The row-version flag is copied to the configuration after both successful and failed
            ' saves.
            _cfg.HasRowVersionValidation = saveResult.HasRowVersionValidation

            Return saveResult.Success

        End With

    End Function

#End Region

End Class
End Namespace
