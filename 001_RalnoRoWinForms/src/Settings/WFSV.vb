Namespace Settings
''' <summary>
''' WinForms system variables: state the framework and the screens share. The main program fills
''' the values at start-up and login. A Module, so that callers can use the members bare.
''' </summary>
Public Module WFSV
    ''' <summary>Set True while code writes controls, so their change events are not raised.</summary>
    Public Property IsSuppressEvents As Boolean
    ''' <summary>The signed-in user with its security context.</summary>
    Public Property CurrentUser As Security.CurrentUser
    ''' <summary>User option: collapse a screen's filter panel once its content shows.</summary>
    Public Property IsAutoCollapseFilterPanel As Boolean
    ''' <summary>The cursor is changed only on this thread.</summary>
    Public Property MainThreadId As Integer?
    ''' <summary>Caption of dialogs and message boxes.</summary>
    Public Property AppTitle As String = String.Empty
    ''' <summary>With Ctrl, closes the current tab or dialog.</summary>
    Public Property CloseTabKeys As Keys = Keys.W
    ''' <summary>
    ''' Writes a line of user activity. The main program supplies it; it is never Nothing, because
    ''' callers invoke it without checking.
    ''' </summary>
    Public Property LogUserActivity As Action(Of String)
        Get
            Return _logUserActivity
        End Get
        Set(value As Action(Of String))
            _logUserActivity = If(value, Sub(text As String)
                                          End Sub)
        End Set
    End Property
    Private _logUserActivity As Action(Of String) = Sub(text As String)
                                                    End Sub
End Module
End Namespace
