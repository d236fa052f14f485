Namespace Security
''' <summary>
''' The signed-in user (Settings.WFSV.CurrentUser), set by the main program at login.
''' </summary>
Public Class CurrentUser
    Public Property UserID As Integer?
    Public Property DisplayName As String
    Public Property UserRole As String
    Public Property UserRoleID As Integer?
    Public Property DatabaseID As Integer?
    ''' <summary>Screens that check it run their access check only when it is on.</summary>
    Public Property AccessDeniedDebugMode As Boolean
    Public ReadOnly Property SecurityContext As New SecurityContext
End Class
End Namespace
