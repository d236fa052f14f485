' Client detail screen hooks that check and confirm actions before an export, before a save and
' after a save, and return an ICustomMethodResult such as a success, a validation message, a
' cancel or an error. All of them read the screen's current and previous field values through the
' Configuration given to the constructor. The pre-save hook runs three checks in order and returns
' at the first one that fails or is declined. The post-save hook runs only when the tab saved, and
' it may copy the client name onto open tax questionnaires.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Settings

Namespace Client.Details
    Public Class CustomMethods
        Inherits RalnoRo.WinForms.Base.CustomMethods

        ''' <summary>
        ''' Screen configuration whose Fields supply every value the methods read; it is set once in
        ''' the constructor.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

#Region "Overrides"

#Region "INITIALIZE"

        Friend Sub New(config As Configuration)
            _cfg = config
        End Sub

#End Region

#Region "PRE-NAVIGATION"

        ''' <summary>
        ''' Gate for the send-to-CCH button: a validation result blocks the action and success lets
        ''' it continue. Checks run in order and only the first failure is reported.
        ''' </summary>
        Friend Function MARKASREADYTOSENDTOCCHBUTTON_PreNav(sender As Object, e As EventArgs) As Common.Structures.ICustomMethodResult
            With _cfg.Fields
                ' Outside database ID 172 only training offices may export; on database 172 this
                ' check always passes.
                If WFSV.CurrentUser.DatabaseID <> 172 AndAlso Not .IsTrainingOffice Then
                    Return New Common.Structures.CustomMethodValidation("Only the live database can export a non-training office Client")
                Else
                    ' Social Security No is checked before Client ID, so when both are empty only
                    ' the Social Security message is shown.
                    If .CompositeSocialSecurityNoTextBox.Value Is Nothing Then
                        Return New Common.Structures.CustomMethodValidation("Please enter Social Security No before exporting to CCH")
                    ElseIf .ClientRefTextBox.Value Is Nothing Then
                        Return New Common.Structures.CustomMethodValidation("Please enter Client ID before exporting to CCH")
                    Else
                        Return New TELRAREL.Common.Structures.CustomMethodSuccess
                    End If
                End If
            End With
        End Function

#End Region

#Region "PRE-SAVE"

        Friend Function Main_PreSave(ByVal sender As Object, ByVal e As EventArgs) As TELRAREL.Common.Structures.ICustomMethodResult
            With _cfg.Fields
                ' Runs only when the web-user box was unchecked at load and is checked now, so a
                ' client who is already a web user is not checked again here.
                If .PrevHasUser = False AndAlso .HasUserCheckBox.IsChecked = True Then
                    If .CompositeEmailAddressTextBox.Value Is Nothing Then
                        Return New Common.Structures.CustomMethodValidation("An Email Address is required for a web user")
                    ElseIf .CompositeSocialSecurityNoTextBox.Value Is Nothing AndAlso
                            .ClientRefTextBox.Value Is Nothing Then
                        Return New Common.Structures.CustomMethodValidation("At least one of 'Social Security No' / 'Client ID' is required for a web user")
                    Else
                        ' Both required fields are present, so the user confirms the invite; any
                        ' answer other than Yes returns a cancel and the later checks never run.
                        Dim answer = RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowYesNo("Are you sure you want to add this Client as a Web User?" & vbCrLf &
                                                                                                vbCrLf &
                                                                                                "An email will be sent inviting them to log in to the web app.",
                                                                                                False)
                        If answer <> Windows.Forms.DialogResult.Yes Then
                            Return New Common.Structures.CustomMethodCancel
                        End If
                    End If
                End If

                'ask the question if Workflow status is changed in the next save
                If .ClientID IsNot Nothing AndAlso
                    Not Common.Helpers.GeneralHelpers.ExactMatch(.PrevOfficeID, .OfficeIDComboBox.SelectedValue) Then

                    ' Reached only for an existing client whose office combo differs from the
                    ' office it had at load. Asks the data layer how many open projects would have
                    ' their workflow status reset by the new office.
                    Dim ci = Common.Helpers.RENNONOR.DataLayer.Project_HasWorkFlowTypeChangedCount.Get(.ClientID, .OfficeIDComboBox.SelectedValue)
                    ' A failed call or an empty result stops the save with an error result that
                    ' carries the method name.
                    If Not ci.Success Then
                        Return New Common.Structures.CustomMethodError(ci, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Custom\Client.Details\CustomMethods.vb", "Main_PreSave")
                    ElseIf ci.IsEmpty Then
                        Return New Common.Structures.CustomMethodEmptyDataError(ci, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Custom\Client.Details\CustomMethods.vb", "Main_PreSave")
                    Else
                        Dim WorkflowTypeChangedCount As Integer? = ci.Data.Rows(0).Field(Of Integer)(Common.DAL.Silos.Project_HasWorkFlowTypeChangedCount.Fields.WORKFLOWTYPECHANGEDCOUNT)
                        ' For example, a count of 3 asks the user about 3 projects, while a count
                        ' of 0 saves without asking.
                        If WorkflowTypeChangedCount > 0 Then
                            Dim answer = RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowYesNo("Are you sure you want to change the Client Office? " &
                                                                                                $"Workflow Status on {WorkflowTypeChangedCount} open Project(s) will be reset", False)
                            If answer <> Windows.Forms.DialogResult.Yes Then
                                Return New Common.Structures.CustomMethodCancel
                            End If
                        End If
                    End If
                End If

                ' True only for a web user who has an email entered. If IsWebUser is Nothing the
                ' result can be Nothing, which the If below does not treat as True, so no prompt
                ' is shown.
                Dim notaUserNow As Boolean? = .IsWebUser AndAlso .CompositeEmailAddressTextBox.Value IsNot Nothing
                If notaUserNow <> False AndAlso
                    .PrevEmailAddress <> .CompositeEmailAddressTextBox.Value Then

                    ' The email differs from the one loaded, so the user confirms the change
                    ' before the save goes ahead.
                    Dim answer = RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowYesNo("Are you sure you want to change this user's email address? The user will be sent an email asking them to verify the new address.", False)

                    If answer <> Windows.Forms.DialogResult.Yes Then
                        Return New Common.Structures.CustomMethodCancel
                    End If
                End If

                ' Every check passed or was confirmed, so the save proceeds.
                Return New TELRAREL.Common.Structures.CustomMethodSuccess
            End With
        End Function

#End Region

#Region "POST-SAVE"

        ''' <summary>
        ''' Runs after the save; when isTabSuccess is False it returns a cancel without touching the
        ''' database.
        ''' </summary>
        Friend Function Main_PostSave(ByVal sender As Object, ByVal e As EventArgs, ByVal isTabSuccess As Boolean) As TELRAREL.Common.Structures.ICustomMethodResult
            With _cfg.Fields
                If Not isTabSuccess Then
                    Return New Common.Structures.CustomMethodCancel
                Else
                    'check for name mismatch and update tax return name
                    Dim ci = Common.Helpers.RENNONOR.DataLayer.Client.Get(.ClientID, Nothing)
                    ' The client is reloaded by ID, and anything other than exactly one row is
                    ' treated as an error.
                    If Not ci.Success Then
                        Return New Common.Structures.CustomMethodError(ci, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Custom\Client.Details\CustomMethods.vb", "Main_PostSave")
                    ElseIf Not ci.IsSingleRow Then
                        Return New Common.Structures.CustomMethodSingleRowDataError(ci, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Custom\Client.Details\CustomMethods.vb", "Main_PostSave")
                    Else
                        ' The prompt is shown only when the stored name-mismatch flag is set,
                        ' because AndAlso skips the message box otherwise.
                        If ci.Data.Rows(0).Field(Of Boolean)(Common.DAL.Silos.Client.Fields.HASNAMEMISMATCH) AndAlso
                           RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowYesNo("The user name does not match the name on open Tax Questionnaire(s). Do you want to update the open Tax Questionnaire(s)?", False) = Windows.Forms.DialogResult.Yes Then

                            Dim ap = Common.Helpers.RENNONOR.DataLayer.TaxReturn_UpdateName.Execute(.ClientID, Nothing)
                            If Not ap.Success Then
                                Return New Common.Structures.CustomMethodError(ap, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Custom\Client.Details\CustomMethods.vb", "Main_PostSave")
                            End If
                        End If
                        ' Reached when there is no mismatch, when the user declines, or when the
                        ' name update succeeded.
                        Return New Common.Structures.CustomMethodSuccess
                    End If
                End If
            End With
        End Function

#End Region

#End Region

    End Class
End Namespace
