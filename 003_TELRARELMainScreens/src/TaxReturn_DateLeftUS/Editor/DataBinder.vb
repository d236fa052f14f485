' Loads one tax return's date-left-US record into the editor's field controls and writes it back
' through the data layer. RefreshControls resets constants and control values the first time,
' takes TaxReturnID from the spawn parameters, and calls LoadScreenData to fetch the row into
' SCREENDATA.CacheItem. It then fills four yes/no combo boxes with their answer lists and copies
' the row's values into fields and controls, with WFSV.IsSuppressEvents set throughout.
' SetControlInitialValues snapshots the date pickers' values. Main_PreSave and Main_Save turn
' collected messages or the save result into a Boolean, and a successful save clears IsDirty and
' stores the returned ID.
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Helpers

Namespace TaxReturn_DateLeftUS.Editor
Public Class DataBinder


#Region "State"

    ''' <summary>
    ''' Holds the screen's Fields, the IsInitialised and IsAbortAndClose flags, SpawnParameters and
    ''' HasRowVersionValidation, all of which this class reads or writes; the reference is fixed by
    ''' the constructor.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' This class only ever clears the flag: at construction, at the end of RefreshControls and
    ''' after a successful save.
    ''' </summary>
    Public Property IsDirty As Boolean = False

#End Region 'State

#Region "New"

    Public Sub New(ByVal configuration As Configuration)
        _cfg = configuration
        IsDirty = False
    End Sub

#End Region 'New

#Region "LoadScreenData"

    ''' <summary>
    ''' Sets SCREENDATA.CacheItem from TaxReturnID, which must already be assigned. A failed fetch
    ''' and a result that is not exactly one row each throw ScreenDataException, differing in the
    ''' second argument. With no ID the cache item is set to Nothing so a row from an earlier load
    ''' is not reused.
    ''' </summary>
    Private Sub LoadScreenData()
        With _cfg.Fields
            'CacheItem - Make sure to null things out first
            If .TaxReturnID IsNot Nothing Then
                Dim oCacheItem As DAL.Framework.CacheItem = RENNONOR.DataLayer.TaxReturn_DateLeftUS.Get(.TaxReturnID, Nothing)
                If Not oCacheItem.Success Then
                    Throw New ScreenDataException(oCacheItem, False, False)
                End If
                If Not oCacheItem.IsSingleRow Then
                    Throw New ScreenDataException(oCacheItem, True, False)
                End If
                SCREENDATA.CacheItem = oCacheItem
            Else
                SCREENDATA.CacheItem = Nothing
            End If

        End With
    End Sub 'LoadScreenData

#End Region 'LoadScreenData

#Region "RefreshControls"

    ''' <summary>
    ''' Binds data to the controls; it must run before SetControlInitialValues can capture loaded
    ''' values. Any ScreenDataException thrown here leaves the fields partly bound.
    ''' </summary>
    Public Sub RefreshControls()
        With _cfg.Fields
            ' Set so that the many programmatic assignments below do not run change handlers as if
            ' the user had edited them.
            WFSV.IsSuppressEvents = True
            Try

            'This is set at the time the form is initialised
            If Not _cfg.IsInitialised Then
                'Hardcoded any constants
                .ClientID = Nothing
                .InclSpouse_IsNo = False
                .IsNotValidNationality = False
                .IsProformaLivedInUS = False
                .IsProformaSpouseLivedInUS = False
                .TaxReturnID = Nothing
                .TaxReturnStatusID_IsFinal = False
                .VersionNo = Nothing

                'Hardcode defaults on new record
                .LivedInUSYNAnswerIDComboBox.SelectedValue = Nothing

                'Hardcode defaults on new record
                .SpouseLivedInUSYNAnswerIDComboBox.SelectedValue = Nothing


                'Hardcode defaults on new record
                .SpouseUSDepartureDateDatePicker.Value = Nothing

                'Hardcode defaults on new record
                .SpouseUSReturnDateDatePicker.Value = Nothing


                'Hardcode defaults on new record
                .SpouseUSReturnYNAnswerIDComboBox.SelectedValue = Nothing


                'Hardcode defaults on new record
                .USDepartureDateDatePicker.Value = Nothing

                'Hardcode defaults on new record
                .USDepartureTextTextBox.Value = Nothing

                'Hardcode defaults on new record
                .USReturnDateDatePicker.Value = Nothing


                'Hardcode defaults on new record
                .USReturnYNAnswerIDComboBox.SelectedValue = Nothing



                ' Reset to Nothing above, then replaced by the spawn parameter. If that parameter
                ' is Nothing the screen is a new record: LoadScreenData sets the cache item to
                ' Nothing and every guarded read below is skipped, leaving the cleared defaults.
                .TaxReturnID = _cfg.SpawnParameters.TaxReturnID

            End If

            'Retrieve any data that the controls need
            LoadScreenData()

            'Did the LoadScreenData() process request that we immediately abort?
            '   (meaning, "Don't bind any data, close the form, and prevent a form inside a window from opening")
            If _cfg.IsAbortAndClose Then
                WFSV.IsSuppressEvents = False
                ' Leaves before any control is bound, after restoring event handling; the Finally
                ' block restores it again.
                Exit Sub
            End If

            'Set control values
            If .TaxReturnID IsNot Nothing Then
                .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TaxReturn_DateLeftUS.Fields.CLIENTID, True)
            End If
            If .TaxReturnID IsNot Nothing Then
                .InclSpouse_IsNo = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.TaxReturn_DateLeftUS.Fields.INCLSPOUSE_ISNO, True)
            End If
            If .TaxReturnID IsNot Nothing Then
                .IsNotValidNationality = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.TaxReturn_DateLeftUS.Fields.ISNOTVALIDNATIONALITY, True)
            End If
            If .TaxReturnID IsNot Nothing Then
                .IsProformaLivedInUS = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.TaxReturn_DateLeftUS.Fields.ISPROFORMALIVEDINUS, True)
            End If
            If .TaxReturnID IsNot Nothing Then
                .IsProformaSpouseLivedInUS = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.TaxReturn_DateLeftUS.Fields.ISPROFORMASPOUSELIVEDINUS, True)
            End If
            If .TaxReturnID IsNot Nothing Then
                .TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.TaxReturn_DateLeftUS.Fields.TAXRETURNSTATUSID_ISFINAL, True)
            End If
            If .TaxReturnID IsNot Nothing Then
                .VersionNo = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TaxReturn_DateLeftUS.Fields.VERSIONNO, True)
            End If
            ' Each of the four combo boxes fetches its own copy of the yes/no answer list, with
            ' the same arguments, and keeps it in its own SCREENDATA slot.
            SCREENDATA.LivedInUSYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
            If Not SCREENDATA.LivedInUSYNAnswerIDComboBox_CACHEITEM.Success Then
                Throw New ScreenDataException(SCREENDATA.LivedInUSYNAnswerIDComboBox_CACHEITEM, False, False)
            End If
            ' The list is loaded with YNANSWERID as value and YNANSWERNAME as display text before
            ' SelectedValue is assigned, so the stored answer ID is applied to a filled list.
            .LivedInUSYNAnswerIDComboBox.Initialize(SCREENDATA.LivedInUSYNAnswerIDComboBox_CACHEITEM.Data, DAL.Silos.YNAnswer.Fields.YNANSWERID, DAL.Silos.YNAnswer.Fields.YNANSWERNAME)
            If .TaxReturnID IsNot Nothing Then
                .LivedInUSYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TaxReturn_DateLeftUS.Fields.LIVEDINUSYNANSWERID, True)
            End If
            SCREENDATA.SpouseLivedInUSYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
            If Not SCREENDATA.SpouseLivedInUSYNAnswerIDComboBox_CACHEITEM.Success Then
                Throw New ScreenDataException(SCREENDATA.SpouseLivedInUSYNAnswerIDComboBox_CACHEITEM, False, False)
            End If
            .SpouseLivedInUSYNAnswerIDComboBox.Initialize(SCREENDATA.SpouseLivedInUSYNAnswerIDComboBox_CACHEITEM.Data, DAL.Silos.YNAnswer.Fields.YNANSWERID, DAL.Silos.YNAnswer.Fields.YNANSWERNAME)
            If .TaxReturnID IsNot Nothing Then
                .SpouseLivedInUSYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TaxReturn_DateLeftUS.Fields.SPOUSELIVEDINUSYNANSWERID, True)
            End If
            If .TaxReturnID IsNot Nothing Then
                .SpouseUSDepartureDateDatePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of DateTime?)(DAL.Silos.TaxReturn_DateLeftUS.Fields.SPOUSEUSDEPARTUREDATE, True)
            End If
            If .TaxReturnID IsNot Nothing Then
                .SpouseUSReturnDateDatePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of DateTime?)(DAL.Silos.TaxReturn_DateLeftUS.Fields.SPOUSEUSRETURNDATE, True)
            End If
            SCREENDATA.SpouseUSReturnYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
            If Not SCREENDATA.SpouseUSReturnYNAnswerIDComboBox_CACHEITEM.Success Then
                Throw New ScreenDataException(SCREENDATA.SpouseUSReturnYNAnswerIDComboBox_CACHEITEM, False, False)
            End If
            .SpouseUSReturnYNAnswerIDComboBox.Initialize(SCREENDATA.SpouseUSReturnYNAnswerIDComboBox_CACHEITEM.Data, DAL.Silos.YNAnswer.Fields.YNANSWERID, DAL.Silos.YNAnswer.Fields.YNANSWERNAME)
            If .TaxReturnID IsNot Nothing Then
                .SpouseUSReturnYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TaxReturn_DateLeftUS.Fields.SPOUSEUSRETURNYNANSWERID, True)
            End If
            If .TaxReturnID IsNot Nothing Then
                .USDepartureDateDatePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of DateTime?)(DAL.Silos.TaxReturn_DateLeftUS.Fields.USDEPARTUREDATE, True)
            End If
            If .TaxReturnID IsNot Nothing Then
                ' The text box is loaded as a String, matching the CStr applied to it when saving.
                .USDepartureTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.TaxReturn_DateLeftUS.Fields.USDEPARTURETEXT, True)
            End If
            If .TaxReturnID IsNot Nothing Then
                .USReturnDateDatePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of DateTime?)(DAL.Silos.TaxReturn_DateLeftUS.Fields.USRETURNDATE, True)
            End If
            SCREENDATA.USReturnYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
            If Not SCREENDATA.USReturnYNAnswerIDComboBox_CACHEITEM.Success Then
                Throw New ScreenDataException(SCREENDATA.USReturnYNAnswerIDComboBox_CACHEITEM, False, False)
            End If
            .USReturnYNAnswerIDComboBox.Initialize(SCREENDATA.USReturnYNAnswerIDComboBox_CACHEITEM.Data, DAL.Silos.YNAnswer.Fields.YNANSWERID, DAL.Silos.YNAnswer.Fields.YNANSWERNAME)
            If .TaxReturnID IsNot Nothing Then
                .USReturnYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TaxReturn_DateLeftUS.Fields.USRETURNYNANSWERID, True)
            End If


            'If something was updated in RefreshControls, we don't want the form to think it is dirty
            WFSV.IsSuppressEvents = False
            IsDirty = False
            Finally
                ' Also runs when a ScreenDataException escapes, so the screen never stays with
                ' events suppressed; IsDirty is not cleared on that path.
                WFSV.IsSuppressEvents = False
            End Try
        End With 'Fields
    End Sub 'RefreshControls

#End Region 'RefreshControls

#Region "SetControlInitialValues"

    ''' <summary>
    ''' Copies only the four date pickers' current values into their InitialValue; the combo boxes
    ''' and the text box are not snapshotted here.
    ''' </summary>
    Public Sub SetControlInitialValues()
        With _cfg.Fields
            .SpouseUSDepartureDateDatePicker.InitialValue = .SpouseUSDepartureDateDatePicker.Value
            .SpouseUSReturnDateDatePicker.InitialValue = .SpouseUSReturnDateDatePicker.Value
            .USDepartureDateDatePicker.InitialValue = .USDepartureDateDatePicker.Value
            .USReturnDateDatePicker.InitialValue = .USReturnDateDatePicker.Value
        End With
    End Sub 'SetControlInitialValues

#End Region 'SetControlInitialValues


    ''' <summary>
    ''' Gathers validation messages into a list, shows them together and returns True only when the
    ''' list is empty.
    ''' </summary>
    Public Function Main_PreSave() As Boolean

        With _cfg.Fields
            Dim oMsgs As New List(Of String)

            'Return the validation results
            If oMsgs.Count > 0 Then
                ' All messages appear in one OK box, one per line.
                MessageBoxHelper.ShowOK(String.Join(vbCrLf, oMsgs), False)
            End If
            Return oMsgs.Count = 0
        End With


    End Function ' Main_PreSave

    ''' <summary>
    ''' Sends every control value in the data layer's parameter order, with Nothing for the last two
    ''' arguments. For a new record TaxReturnID is Nothing; on success the returned value becomes
    ''' TaxReturnID, so the next save passes that ID instead of creating another record.
    ''' </summary>
    Public Function Main_Save() As Boolean
        With _cfg.Fields
            Dim oResults As DAL.Framework.ProcResult = RENNONOR.DataLayer.TaxReturn_DateLeftUS.Save(.TaxReturnID, _
                                                                                          .LivedInUSYNAnswerIDComboBox.SelectedValue, _
                                                                                          .USDepartureDateDatePicker.Value, _
                                                                                          .USReturnYNAnswerIDComboBox.SelectedValue, _
                                                                                          CStr(.USDepartureTextTextBox.Value), _
                                                                                          .USReturnDateDatePicker.Value, _
                                                                                          .SpouseLivedInUSYNAnswerIDComboBox.SelectedValue, _
                                                                                          .SpouseUSDepartureDateDatePicker.Value, _
                                                                                          .SpouseUSReturnDateDatePicker.Value, _
                                                                                          .SpouseUSReturnYNAnswerIDComboBox.SelectedValue, _
                                                                                          Nothing, _
                                                                                          Nothing)
            If oResults.Success Then
                .TaxReturnID = oResults.ReturnValue
                IsDirty = False
            Else
                ' Only failures flagged as not from validation are logged, but the user is shown
                ' the error message in every failure case.
                If oResults.IsNotValidation Then MainForm.LogScreenProcResultError(oResults)
                MessageBoxHelper.ShowOK(oResults.UserErrorMessage(Nothing, Nothing), False)
            End If
            ' Copied whether or not the save succeeded, so the configuration always reflects the
            ' latest save attempt.
            _cfg.HasRowVersionValidation = oResults.HasRowVersionValidation
            Return oResults.Success
        End With 'Fields
    End Function 'Main_Save


End Class 'DataBinder

End Namespace
