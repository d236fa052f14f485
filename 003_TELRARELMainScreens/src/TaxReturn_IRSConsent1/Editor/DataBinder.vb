' Moves one tax return's IRS consent data between the data layer and the editor's controls.
' RefreshControls resets the fields on first use, calls LoadScreenData to fill the shared
' SCREENDATA.CacheItem, then copies cached values into Fields and fills the consent combo box from
' the yes/no answer list. Main_Save writes the edited values back and takes the returned ID into
' TaxReturnID. IsDirty is cleared after each load and each successful save.
#Region "Usings"

Imports TELRAREL.Common.DAL
Imports TELRAREL.Common
Imports TELRAREL.Common.Enums
Imports TELRAREL.Common.Helpers
Imports Telerik.WinControls.UI
Imports TELRAREL.Common.DAL.Silos.TaxReturn_IRSConsent1
Imports TELRAREL.Common.WinForms
Imports TELRAREL.Common.Structures
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Forms
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Interfaces
Imports TELRAREL.Common.Substance

#End Region


Namespace TaxReturn_IRSConsent1.Editor

    Public Class DataBinder

#Region "Constructor"
        Private ReadOnly _cfg As Configuration


        Public Sub New(configuration As Configuration)
            IsDirty = False
            _cfg = configuration
            IsDirty = False
        End Sub

#End Region


#Region "Methods"

        ''' <summary>
        ''' Fills CacheItem for the current TaxReturnID, or clears it when there is none. A failed
        ''' call throws ScreenDataException with its second flag False; a successful call that does
        ''' not return exactly one row throws with that flag True.
        ''' </summary>
        Private Sub LoadScreenData()
            With _cfg.Fields

                ' load data parent/children/grandchildren data...etc from the server
                If .TaxReturnID IsNot Nothing Then
                    Dim s = RENNONOR.DataLayer.TaxReturn_IRSConsent1.Get(.TaxReturnID, Nothing)
                    If Not s.Success Then
                        Throw New ScreenDataException(s, False, False)
                    Else
                        If Not s.IsSingleRow Then
                            Throw New ScreenDataException(s, True, False)
                        Else
                            CacheItem = s
                        End If
                    End If
                Else
                    CacheItem = Nothing
                End If
            End With

        End Sub

        ''' <summary>
        ''' Events stay suppressed until the controls are filled, so the TextChanged and
        ''' SelectedValueChanged handlers wired by Controller do not react to values set here.
        ''' </summary>
        Public Sub RefreshControls()
            With _cfg.Fields

                ' suppress events while binding the form 
                WFSV.IsSuppressEvents = True

                ' set defaults
                If Not _cfg.IsInitialised Then
                    .ClientID = Nothing
                    .TaxReturnID = Nothing
                    .TaxReturnStatusID_IsFinal = False
                    .VersionNo = Nothing

                    .IRSConsent1DateTimeTextBox.Value = Nothing
                    .IRSConsent1FirstNameTextBox.Value = Nothing
                    .IRSConsent1LastNameTextBox.Value = Nothing
                    .IRSConsent1YNAnswerIDComboBox.SelectedValue = Nothing
                    ' defaults from spawn
                    .TaxReturnID = _cfg.SpawnParameters.TaxReturnID
                End If

                ' fill any cache
                LoadScreenData()

                ' Suppression is lifted before leaving early so events are not left switched off.
                If _cfg.IsAbortAndClose Then
                    WFSV.IsSuppressEvents = False
                    Exit Sub
                End If

                ' Each cache read is guarded by TaxReturnID, matching LoadScreenData, which fills
                ' CacheItem only when TaxReturnID is set.
                If .TaxReturnID IsNot Nothing Then .ClientID = CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn_IRSConsent1.Fields.CLIENTID, True)
                If .TaxReturnID IsNot Nothing Then .TaxReturnStatusID_IsFinal = CacheItem.GetSingleValue(Of Boolean)(Silos.TaxReturn_IRSConsent1.Fields.TAXRETURNSTATUSID_ISFINAL, True)
                If .TaxReturnID Is Nothing AndAlso Not _cfg.IsInitialised Then .TaxReturnStatusID_IsFinal = False
                If .TaxReturnID IsNot Nothing Then .VersionNo = CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn_IRSConsent1.Fields.VERSIONNO, True)

                If .TaxReturnID IsNot Nothing Then .IRSConsent1DateTimeTextBox.Value = CacheItem.GetSingleValue(Of Date?)(Silos.TaxReturn_IRSConsent1.Fields.IRSCONSENT1DATETIME, True)
                If .TaxReturnID IsNot Nothing Then .IRSConsent1FirstNameTextBox.Value = CacheItem.GetSingleValue(Of String)(Silos.TaxReturn_IRSConsent1.Fields.IRSCONSENT1FIRSTNAME, True)
                If .TaxReturnID IsNot Nothing Then .IRSConsent1LastNameTextBox.Value = CacheItem.GetSingleValue(Of String)(Silos.TaxReturn_IRSConsent1.Fields.IRSCONSENT1LASTNAME, True)

                ' The answer list is fetched on every refresh and loaded with the answer ID as
                ' value and its name as text before SelectedValue is set, so the stored ID has an
                ' item to match.
                IRSConsent1YNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
                If Not IRSConsent1YNAnswerIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(IRSConsent1YNAnswerIDComboBox_CACHEITEM, False, False)
                .IRSConsent1YNAnswerIDComboBox.Initialize(IRSConsent1YNAnswerIDComboBox_CACHEITEM.Data, Silos.YNAnswer.Fields.YNANSWERID, Silos.YNAnswer.Fields.YNANSWERNAME)
                If .TaxReturnID IsNot Nothing Then .IRSConsent1YNAnswerIDComboBox.SelectedValue = CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn_IRSConsent1.Fields.IRSCONSENT1YNANSWERID, True)


                ' Values set above are not user edits, so IsDirty is cleared.
                WFSV.IsSuppressEvents = False
                IsDirty = False
            End With
        End Sub

        Public Sub SetControlInitialValues()

        End Sub

        ''' <summary>
        ''' Returns True only when no validation message was collected; any messages are shown
        ''' together in one box, one per line.
        ''' </summary>
        Public Function Main_PreSave() As Boolean
            With _cfg.Fields
                Dim validationMessages As List(Of String) = New List(Of String)

                If validationMessages.Count > 0 Then
                    MessageBoxHelper.ShowOK(String.Join(vbNewLine, validationMessages), False)
                End If

                Return validationMessages.Count = 0
            End With
        End Function


        ''' <summary>
        ''' Sends TaxReturnID, both names and the selected answer ID; the date box is not sent. On
        ''' success the returned value becomes TaxReturnID, so the next save targets the stored
        ''' record. Non-validation errors are logged, and the user sees the message on every
        ''' failure. The row-version flag is copied to the configuration either way.
        ''' </summary>
        Public Function Main_Save() As Boolean

            With _cfg.Fields
                Dim r = RENNONOR.DataLayer.TaxReturn_IRSConsent1.Save(.TaxReturnID, CStr(.IRSConsent1FirstNameTextBox.Value), CStr(.IRSConsent1LastNameTextBox.Value), .IRSConsent1YNAnswerIDComboBox.SelectedValue, Nothing, Nothing)

                If r.Success Then
                    ' if the main record was saved then ensure that the form creates a new child!!! (IsDirty=false)
                    .TaxReturnID = r.ReturnValue

                    IsDirty = False
                Else
                    If r.IsNotValidation Then
                        MainForm.LogScreenProcResultError(r)
                    End If
                    MessageBoxHelper.ShowOK(r.UserErrorMessage(Nothing, Nothing), False)
                End If

                _cfg.HasRowVersionValidation = r.HasRowVersionValidation

                Return r.Success
            End With
        End Function

#End Region

#Region "Properties"
        ''' <summary>
        ''' True while the form holds unsaved edits; cleared by the constructor, each
        ''' RefreshControls and each successful Main_Save.
        ''' </summary>
        Public Property IsDirty As Boolean

#End Region

    End Class
End Namespace
