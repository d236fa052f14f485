' Moves data between the HSA contribution editor's controls and the data layer. RefreshControls
' resets the fields on first load and has LoadScreenData read the tax return's HSA row into
' SCREENDATA.CacheItem. It then fills both combo boxes from their lookup lists and copies the
' stored values into the controls, with WFSV.IsSuppressEvents held True throughout. Main_PreSave
' checks the amount against its minimum, and Main_Save writes the values and keeps the returned
' TaxReturnID. IsDirty is cleared after each completed load and each successful save.
#Region "Imports"

Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Helpers

Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos

#End Region

Namespace TaxReturn_HSAContribution.Editor
    Public Class DataBinder

#Region "Variables"

        Private ReadOnly _cfg As Configuration

#End Region

#Region "State"

        ''' <summary>
        ''' Configuration.Refresh calls RefreshControls again when this is True, even on an already
        ''' initialised screen.
        ''' </summary>
        Public Property IsDirty As Boolean = False

#End Region

#Region "Constructor"

        Public Sub New(configuration As Configuration)

            Me._cfg = configuration

            Me.IsDirty = False

        End Sub

#End Region

#Region "LoadScreenData"

        ''' <summary>
        ''' A Nothing TaxReturnID means add mode, so the cache is cleared rather than fetched.
        ''' Otherwise a failed fetch, or one that does not return exactly one row, throws
        ''' ScreenDataException, and Configuration catches it and aborts the screen.
        ''' </summary>
        Private Sub LoadScreenData()

            Dim screenFields As Fields = Me._cfg.Fields

            If screenFields.TaxReturnID IsNot Nothing Then
                Dim cacheItem As CacheItem = RENNONOR.DataLayer.TaxReturn_HSAContribution.Get(screenFields.TaxReturnID, Nothing)
                If Not cacheItem.Success Then
                    Throw New ScreenDataException(cacheItem, False, False)
                ElseIf Not cacheItem.IsSingleRow Then
                    Throw New ScreenDataException(cacheItem, True, False)
                End If
                SCREENDATA.CacheItem = cacheItem
            Else
                ' Add
                SCREENDATA.CacheItem = Nothing
            End If

        End Sub

#End Region

#Region "RefreshControls"

        Public Sub RefreshControls()

            Dim screenFields As Fields = Me._cfg.Fields

            ' This is set before the Try so that the Finally resets it even when a lookup fetch
            ' throws partway through.
            WFSV.IsSuppressEvents = True
            Try

            ' Only the first load clears the fields and takes TaxReturnID from the spawn
            ' parameters. Later refreshes reuse the TaxReturnID already held in Fields, which
            ' Main_Save may have replaced with the saved row's ID.
            If Not Me._cfg.IsInitialised Then

                ' by default, when the Screen is shown, initialise control values
                screenFields.IsNotValidNationality = False

                screenFields.TaxReturnID = Nothing
                screenFields.TaxReturnStatusID_IsFinal = False

                screenFields.HSAContributionAmtTextBox.Value = Nothing
                screenFields.HSAContributionYNAnswerIDComboBox.SelectedValue = Nothing
                screenFields.HSACoverageTypeIDComboBox.SelectedValue = Nothing

                screenFields.TaxReturnID = Me._cfg.SpawnParameters.TaxReturnID

            End If

            Me.LoadScreenData()

            ' This stops before any control is filled if the configuration is already flagged to
            ' abort and close.
            If Me._cfg.IsAbortAndClose Then
                WFSV.IsSuppressEvents = False
                Exit Sub
            End If

            ' set checkbox control's value
            If screenFields.TaxReturnID IsNot Nothing Then screenFields.IsNotValidNationality = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.TaxReturn_HSAContribution.Fields.ISNOTVALIDNATIONALITY, True)
            ' Each stored value is copied only when editing, so in add mode the controls keep the
            ' Nothing values set by the reset above.
            If screenFields.TaxReturnID IsNot Nothing Then screenFields.TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.TaxReturn_HSAContribution.Fields.TAXRETURNSTATUSID_ISFINAL, True)

            If screenFields.TaxReturnID IsNot Nothing Then screenFields.HSAContributionAmtTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Nullable(Of Decimal))(TELRAREL.Common.DAL.Silos.TaxReturn_HSAContribution.Fields.HSACONTRIBUTIONAMT, True)

            ' The lookup lists are fetched on every refresh in both add and edit mode, and a
            ' failed fetch throws before the combo box is touched. Initialize runs before
            ' SelectedValue is assigned, so the stored ID is applied to a list that is already
            ' populated.
            SCREENDATA.HSAContributionYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
            If Not SCREENDATA.HSAContributionYNAnswerIDComboBox_CACHEITEM.Success Then
                Throw New ScreenDataException(SCREENDATA.HSAContributionYNAnswerIDComboBox_CACHEITEM, False, False)
            End If
            screenFields.HSAContributionYNAnswerIDComboBox.Initialize(SCREENDATA.HSAContributionYNAnswerIDComboBox_CACHEITEM.Data, YNAnswer.Fields.YNANSWERID, YNAnswer.Fields.YNANSWERNAME)
            If screenFields.TaxReturnID IsNot Nothing Then screenFields.HSAContributionYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Nullable(Of Integer))(TELRAREL.Common.DAL.Silos.TaxReturn_HSAContribution.Fields.HSACONTRIBUTIONYNANSWERID, True)
            SCREENDATA.HSACoverageTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.HSACoverageType.Get(Nothing, Nothing)
            If Not SCREENDATA.HSACoverageTypeIDComboBox_CACHEITEM.Success Then
                Throw New ScreenDataException(SCREENDATA.HSACoverageTypeIDComboBox_CACHEITEM, False, False)
            End If
            screenFields.HSACoverageTypeIDComboBox.Initialize(SCREENDATA.HSACoverageTypeIDComboBox_CACHEITEM.Data, HSACoverageType.Fields.HSACOVERAGETYPEID, HSACoverageType.Fields.HSACOVERAGETYPENAME)
            If screenFields.TaxReturnID IsNot Nothing Then screenFields.HSACoverageTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Nullable(Of Integer))(TELRAREL.Common.DAL.Silos.TaxReturn_HSAContribution.Fields.HSACOVERAGETYPEID, True)

            Finally
                WFSV.IsSuppressEvents = False
            End Try

            ' This line is reached only when the load finishes without an exception, so a failed
            ' refresh leaves IsDirty unchanged.
            Me.IsDirty = False

        End Sub

#End Region

#Region "SetControlInitialValues"

        ''' <summary>
        ''' Configuration.ShowScreen calls this after Refresh. The body is empty, so the only
        ''' starting values are those set in RefreshControls.
        ''' </summary>
        Public Sub SetControlInitialValues()


        End Sub

#End Region

#Region "Save"

        ''' <summary>
        ''' An empty amount passes, and only a value below MinValue fails. For example, if MinValue
        ''' were 0, a value of -5 adds "* Amount in USD is less than the minimum value (0)" and the
        ''' function returns False.
        ''' </summary>
        Public Function Main_PreSave() As Boolean

            Dim screenFields As Fields = Me._cfg.Fields

            Dim ErrorMessages As New List(Of String)

            If screenFields.HSAContributionAmtTextBox.Value IsNot Nothing AndAlso screenFields.HSAContributionAmtTextBox.Value < screenFields.HSAContributionAmtTextBox.MinValue Then
                ErrorMessages.Add($"* Amount in USD is less than the minimum value ({screenFields.HSAContributionAmtTextBox.MinValue})")
            End If

            If ErrorMessages.Count > 0 Then
                ' All failures are joined with line breaks and shown together in a single message
                ' box.
                RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Join(vbCrLf, ErrorMessages), False)
            End If

            Return (ErrorMessages.Count = 0)

        End Function

        ''' <summary>
        ''' On success, the returned ReturnValue becomes the TaxReturnID, so the next refresh loads
        ''' the saved row. On failure, the result is logged only when IsNotValidation is true, but
        ''' the user message is always shown. HasRowVersionValidation is copied to the configuration
        ''' in both cases.
        ''' </summary>
        Public Function Main_Save() As Boolean

            Dim screenFields As Fields = Me._cfg.Fields
            Dim result As ProcResult = RENNONOR.DataLayer.TaxReturn_HSAContribution.Save(screenFields.TaxReturnID, screenFields.HSAContributionYNAnswerIDComboBox.SelectedValue, DirectCast(screenFields.HSAContributionAmtTextBox.Value, Decimal?), screenFields.HSACoverageTypeIDComboBox.SelectedValue, Nothing, Nothing)

            If result.Success Then
                screenFields.TaxReturnID = result.ReturnValue
                Me.IsDirty = False
            Else
                If result.IsNotValidation Then
                    MainForm.LogScreenProcResultError(result)
                End If

                RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
            End If

            Me._cfg.HasRowVersionValidation = result.HasRowVersionValidation

            Return result.Success

        End Function

#End Region

    End Class
End Namespace
