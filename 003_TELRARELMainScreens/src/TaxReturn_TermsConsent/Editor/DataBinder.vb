' Loads one tax return's terms-consent record into the screen's fields and saves the chosen
' consent answer back. RefreshControls clears the fields on first load and takes the ID from the
' spawn parameters. It then calls LoadScreenData to put the record into the SCREENDATA module's
' shared cache item, copies client, final status, version and the consent answer out of it, and
' fills the combo box from the yes/no answer list. Main_PreSave runs before Main_Save, which
' stores the returned ID. SCREENDATA.IsValid drops whichever cache item has expired or no longer
' exists in its data layer.
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers

Namespace TaxReturn_TermsConsent.Editor
''' <summary>
''' Data layer and data bind to controls for TaxReturn_TermsConsent.Editor.Integer
''' </summary>
Public Class DataBinder

    ''' <summary>
    ''' declares the configuration for the screen.Integer
    ''' </summary>
    ''' <remarks>Instance of this class should be thread specific to the screen.</remarks>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Cleared by the constructor, by a completed RefreshControls and by a successful Main_Save; no
    ''' code here sets it to True.
    ''' </summary>
    Public Property IsDirty As Boolean = False
    Public Sub New(configuration As Configuration)

        '-Following line must be placed first'---------------------------------------------
        _cfg = configuration
        IsDirty = False
        '----------------------------------------------------------------------------------

    End Sub

    ''' <summary>
    ''' Reads the record for the current TaxReturnID into SCREENDATA.CacheItem, or sets it to
    ''' Nothing when there is no ID. A failed read, or one returning other than a single row, throws
    ''' ScreenDataException and leaves the previous cache item in place.
    ''' </summary>
    Private Sub LoadScreenData()

        With _cfg.Fields
            If .TaxReturnID IsNot Nothing Then
                Dim item As Framework.CacheItem = RENNONOR.DataLayer.TaxReturn_TermsConsent.Get(.TaxReturnID, Nothing)
                If Not item.Success Then Throw New Structures.ScreenDataException(item, False, False) 'don't display an error immediately
                If Not item.IsSingleRow Then Throw New Structures.ScreenDataException(item, True, False) 'check it was only single row - always display an error if this is compromised
                SCREENDATA.CacheItem = item
            Else
                SCREENDATA.CacheItem = Nothing
            End If
        End With

    End Sub

    ''' <summary>
    ''' Events are suppressed while values are pushed into the controls, and the Finally resets the
    ''' flag even when a ScreenDataException escapes part-way through.
    ''' </summary>
    Public Sub RefreshControls()

        With _cfg.Fields
            WFSV.IsSuppressEvents = True
            Try

            ' On first load every bound value is reset and the ID comes from the spawn parameters,
            ' so a Nothing spawn ID leaves the screen with no record loaded.
            If Not _cfg.IsInitialised Then ' screen not initialised
                .ClientID = Nothing
                .TaxReturnID = Nothing
                .TaxReturnStatusID_IsFinal = False
                .VersionNo = Nothing
                .TermsConsentYNAnswerIDComboBox.SelectedValue = Nothing
                .TaxReturnID = _cfg.SpawnParameters.TaxReturnID
            End If

            LoadScreenData()

            ' Stops before anything is read from the cache item or the combo box is filled.
            If _cfg.IsAbortAndClose Then
                WFSV.IsSuppressEvents = False
                Exit Sub
            End If


            ' Each field is read from the cached row only when an ID exists, because
            ' LoadScreenData leaves CacheItem as Nothing otherwise.
            If .TaxReturnID IsNot Nothing Then
                .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn_TermsConsent.Fields.CLIENTID, True)
            End If
            If .TaxReturnID IsNot Nothing Then
                .TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxReturn_TermsConsent.Fields.TAXRETURNSTATUSID_ISFINAL, True)
            End If
            If .TaxReturnID Is Nothing AndAlso Not _cfg.IsInitialised Then
                .TaxReturnStatusID_IsFinal = False
            End If
            If .TaxReturnID IsNot Nothing Then
                .VersionNo = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn_TermsConsent.Fields.VERSIONNO, True)
            End If
            ' The answer list is fetched on every refresh, even with no record, so the combo box
            ' always gets its choices; only the selection depends on a loaded record.
            SCREENDATA.TermsConsentYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
            If Not SCREENDATA.TermsConsentYNAnswerIDComboBox_CACHEITEM.Success Then Throw New Structures.ScreenDataException(SCREENDATA.TermsConsentYNAnswerIDComboBox_CACHEITEM, False, False) 'don't display an error immediately
            .TermsConsentYNAnswerIDComboBox.Initialize(SCREENDATA.TermsConsentYNAnswerIDComboBox_CACHEITEM.Data, Silos.YNAnswer.Fields.YNANSWERID, Silos.YNAnswer.Fields.YNANSWERNAME)
            If .TaxReturnID IsNot Nothing Then
                .TermsConsentYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn_TermsConsent.Fields.TERMSCONSENTYNANSWERID, True)
            End If

            WFSV.IsSuppressEvents = False
            IsDirty = False
            Finally
                WFSV.IsSuppressEvents = False
            End Try
        End With

    End Sub

    Public Sub SetControlInitialValues()
        'N/A
    End Sub

    ''' <summary>
    ''' The message list starts empty and nothing adds to it, so this returns True. Any message
    ''' added would be shown in one box, one per line, and would make the result False.
    ''' </summary>
    Public Function Main_PreSave() As Boolean

        With _cfg.Fields
            Dim validationMsgs As New List(Of String)

            'any validation messages?
            If validationMsgs.Count > 0 Then
                MessageBoxHelper.ShowOK(String.Join(vbNewLine, validationMsgs), False)
            End If

            Return validationMsgs.Count = 0 'return pass/fail
        End With

    End Function

    ''' <summary>
    ''' Sends the current ID and the selected answer. On success the returned value replaces
    ''' TaxReturnID, so a save made with no ID leaves the screen holding the ID the save returned.
    ''' Non-validation failures are logged before the user sees the message.
    ''' </summary>
    Public Function Main_Save() As Boolean

        With _cfg.Fields
            Dim rtn As ProcResult = RENNONOR.DataLayer.TaxReturn_TermsConsent.Save(.TaxReturnID, .TermsConsentYNAnswerIDComboBox.SelectedValue, Nothing, Nothing)

            If rtn.Success Then
                .TaxReturnID = rtn.ReturnValue
                IsDirty = False
            Else
                If rtn.IsNotValidation Then MainForm.LogScreenProcResultError(rtn, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_TermsConsent\TaxReturn_TermsConsent.Editor\DataBinder.vb", "Main_Save")
                MessageBoxHelper.ShowOK(rtn.UserErrorMessage(Nothing, Nothing), False)
            End If
            'use the following for optimistic lock handling
            _cfg.HasRowVersionValidation = rtn.HasRowVersionValidation

            Return rtn.Success

        End With

    End Function

End Class

'################################################################################################################
#Region " SCREENDATA "
'################################################################################################################
Friend Module SCREENDATA

    ''' <remarks>Thread-specific to screen</remarks>
    Public Property CacheItem As Framework.CacheItem

    ''' <remarks>Thread-specific to screen</remarks>
    Public Property TermsConsentYNAnswerIDComboBox_CACHEITEM As Framework.CacheItem

    ''' <summary>
    ''' Returns False when no record is cached. It also clears a cache item and returns False when
    ''' the item is gone from its data layer or its ExpiryDateTime is at or before now. The
    ''' answer-list item is checked only when set. Or evaluates both sides, so the expiry is read
    ''' even when the existence check already failed.
    ''' </summary>
    Public Function IsValid() As Boolean

        If CacheItem Is Nothing Then Return False

        'Check thread-specific cache still okay.
        If Not RENNONOR.DataLayer.TaxReturn_TermsConsent.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
            CacheItem = Nothing 'points to cache used by other threads
            Return False
        End If
        If TermsConsentYNAnswerIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not RENNONOR.DataLayer.YNAnswer.CacheExists(TermsConsentYNAnswerIDComboBox_CACHEITEM.CacheItemID) Or TermsConsentYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
            TermsConsentYNAnswerIDComboBox_CACHEITEM = Nothing 'points to cache used by other threads
            Return False
        End If

        Return True

    End Function

End Module
#End Region

End Namespace
