' Supplies editor hooks for a project action screen: a pre-save check that asks for confirmation
' before assigning a Preparer who was also the Frontloader, and a routine that picks a default
' assignee for the chosen team role. Both read and write the field set held by the configuration
' given to the constructor, and each returns a success, cancel or error result.
Imports RalnoRo.WinForms.Helpers
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Enums
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports TELRAREL.Main.Screens.ProjectAction
Imports TELRAREL.Main.Screens.ProjectAction.Editor

Namespace ProjectAction.Editor
Public Class CustomMethods
    Inherits RalnoRo.WinForms.Base.CustomMethods

    Private ReadOnly _cfg As Configuration

    Friend Sub New(ByVal config As Configuration)
        MyBase.New()
        _cfg = config
    End Sub

    ''' <summary>
    '''     Things that occur before save
    ''' </summary>
    ''' <remarks>Can cancel the save</remarks>
    Friend Function Main_PreSave(ByVal sender As Object,
                                 ByVal e As System.EventArgs) As ICustomMethodResult

        With _cfg.Fields
            'JOB/PROJECT ACTION ASSIGNMENTS
            If .AssignToTeamRoleID = TELRAREL.Common.DAL.Constants.Enums.TeamRole.Preparer AndAlso If(.PrevAssignToTeamRoleID, -1) <> .AssignToTeamRoleID Then
                ' The prompt runs only when the role is Preparer and differs from the previous
                ' role; a null previous role counts as -1, so a first assignment counts as a
                ' change.
                If .AssignToUID = .FrontloaderUID Then
                    ' Any answer other than Yes returns a cancel result, the only path here that
                    ' vetoes the save.
                    If MessageBoxHelper.ShowYesNo("Are you sure you want to assign this Preparer? This User was also the Frontloader on this Project.", False) <> DialogResult.Yes Then
                        Return New CustomMethodCancel()
                    End If
                End If
            End If
        End With

        Return New CustomMethodSuccess()

    End Function

    ''' <summary>
    '''     Set default UID if nessesary, and set the fields, after the WorkflowActions are loaded (see DataBinder)
    ''' </summary>
    Friend Function SetAssignedToUID(ByVal sender As Object, e As System.EventArgs) As ICustomMethodResult
        With _cfg.Fields
            ' A default is looked up only when a team role and a workflow action are both chosen
            ' and the action is not complete; otherwise the assignee is cleared.
            If .AssignToTeamRoleID IsNot Nothing AndAlso .WorkflowActionIDComboBox.SelectedValue IsNot Nothing AndAlso .IsNotComplete Then
                Dim result As CacheItem = RENNONOR.DataLayer.DBUser_Search.Get(Nothing, .ProjectID, .AssignToTeamRoleID, Nothing, True)
                ' A failed lookup returns an error before the assignee or the display is changed.
                If Not result.Success Then Return New CustomMethodError(result)
                If Not result.IsEmpty Then
                    ' The first matching row supplies the user ID, and any further matches are
                    ' ignored.
                    .AssignToUID = result.Data.Rows(0).Field(Of Int32?)(DBUser_Search.Fields.DBUSERID)
                Else
                    .AssignToUID = Nothing
                End If
            Else
                .AssignToUID = Nothing
            End If
        End With

        ' The selector's shown text is refreshed after the assignee is set or cleared.
        _cfg.DataBinder.AssignToUIDSelector_SetDisplayValue()

        Return New CustomMethodSuccess
    End Function

End Class
End Namespace
