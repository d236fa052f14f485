Imports RalnoRo.WinForms.Controls.Grids
Imports TELRAREL.Common.Structures

Namespace TeamLeave.List
  ''' <summary>
  ''' Checks made before the team leave list opens the approval editor or un-approves a leave: the grid
  ''' row carries the leave approver and the alternative approver of the team member.
  ''' </summary>
  Public Class CustomMethods
    Inherits RalnoRo.WinForms.Base.CustomMethods

    Private ReadOnly _cfg As Configuration

    Friend Sub New(config As Configuration)
      _cfg = config
    End Sub

    Friend Function Grid_EditTeamLeave_ApprovalButton_PreNav(sender As Object, row As GridRow) As ICustomMethodResult
      If Not IsApproverOf(row) Then Return New CustomMethodValidation("Only the team member's leave approver can approve this leave.")
      Return New CustomMethodSuccess
    End Function

    Friend Function Grid_TeamLeave_UnApproveButton_PreNav(sender As Object, row As GridRow) As ICustomMethodResult
      If Not IsApproverOf(row) Then Return New CustomMethodValidation("Only the team member's leave approver can un-approve this leave.")
      Return New CustomMethodSuccess
    End Function

    ''' <summary>
    ''' True when the signed-in user is the row's leave approver or alternative leave approver.
    ''' </summary>
    Private Function IsApproverOf(row As GridRow) As Boolean
      Dim userID As Integer? = RalnoRo.WinForms.Settings.WFSV.CurrentUser.UserID
      If Not userID.HasValue OrElse row Is Nothing Then Return False
      Dim approverUID = row.Value(Fields.Grid_Columns.LeaveApproverUID)
      Dim alternativeUID = row.Value(Fields.Grid_Columns.AlternativeLeaveApproverUID)
      Return (approverUID IsNot Nothing AndAlso approverUID IsNot DBNull.Value AndAlso CInt(approverUID) = userID.Value) OrElse
             (alternativeUID IsNot Nothing AndAlso alternativeUID IsNot DBNull.Value AndAlso CInt(alternativeUID) = userID.Value)
    End Function

  End Class
End Namespace
