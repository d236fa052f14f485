' Keeps one busy flag per area of work (data access, UI, reporting, process, email, custom) and
' shows the wait cursor on the first open form while any flag is busy. Each Show/Hide pair sets
' its own flag and then calls ApplyCursor, which combines the flags through CurrentCursor.
' ApplyCursor touches the form only on the main thread and only when the combined state has
' changed. Flags set from other threads are kept and take effect on the next main-thread call.
Imports Telerik.WinControls
Imports RalnoRo.WinForms.Base

Namespace Helpers
Public Class MousePointerHelper
    ''' <summary>
    ''' The combined cursor last pushed to a form; ApplyCursor compares against it to skip repeat
    ''' work.
    ''' </summary>
    Friend Shared Property LastCursor As CursorType
    Private Shared _dalCursor As CursorType
    Private Shared _uiCursor As CursorType
    Private Shared _reportingCursor As CursorType
    Private Shared _processCursor As CursorType
    Private Shared _emailCursor As CursorType
    Private Shared _customCursor As CursorType
#Disable Warning IDE1006 ' Naming Styles
    Public Shared ReadOnly Property CurrentCursor As CursorType
#Enable Warning IDE1006 ' Naming Styles
        Get
            ' Because Active is declared before HourGlass, Max is HourGlass as soon as any one
            ' flag is busy, and Active only when all six are idle.
            Return New List(Of CursorType) From {_dalCursor, _uiCursor, _reportingCursor, _processCursor, _emailCursor, _customCursor}.Max
        End Get
    End Property
    Public Shared Sub ShowDALHourGlass()
        _dalCursor = CursorType.HourGlass
        ApplyCursor()
    End Sub
    Public Shared Sub HideDALHourGlass()
        _dalCursor = CursorType.Active
        ApplyCursor()
    End Sub
    Public Shared Sub ShowUIHourGlass()
        _uiCursor = CursorType.HourGlass
        ApplyCursor()
    End Sub
    Public Shared Sub HideUIHourGlass()
        _uiCursor = CursorType.Active
        ApplyCursor()
    End Sub
    Public Shared Sub ShowReportingHourGlass()
        _reportingCursor = CursorType.HourGlass
        ApplyCursor()
    End Sub
    Public Shared Sub HideReportingHourGlass()
        _reportingCursor = CursorType.Active
        ApplyCursor()
    End Sub
    Public Shared Sub ShowProcessHourGlass()
        _processCursor = CursorType.HourGlass
        ApplyCursor()
    End Sub
    Public Shared Sub HideProcessHourGlass()
        _processCursor = CursorType.Active
        ApplyCursor()
    End Sub
    Public Shared Sub ShowEmailHourGlass()
        _emailCursor = CursorType.HourGlass
        ApplyCursor()
    End Sub
    Public Shared Sub HideEmailHourGlass()
        _emailCursor = CursorType.Active
        ApplyCursor()
    End Sub
    Public Shared Sub ShowCustomHourGlass()
        _customCursor = CursorType.HourGlass
        ApplyCursor()
    End Sub
    Public Shared Sub HideCustomHourGlass()
        _customCursor = CursorType.Active
        ApplyCursor()
    End Sub
    ''' <summary>
    ''' Declaration order matters: CurrentCursor relies on HourGlass comparing greater than Active.
    ''' </summary>
    Enum CursorType
        Active
        HourGlass
    End Enum
    Private Shared Sub ApplyCursor()
        ' Don't attempt to reset cursor when background thread is active
        '   otherwise cross-threading exceptions can be thrown
        If Settings.WFSV.MainThreadId.HasValue Then
            ' Without a recorded main thread id, or off that thread, the flags change but no
            ' cursor is set.
            If System.Threading.Thread.CurrentThread.ManagedThreadId = Settings.WFSV.MainThreadId Then
                If LastCursor <> CurrentCursor Then
                    ' LastCursor is updated before the form is touched, so if setting the cursor
                    ' throws, the same state is not retried until the flags change again.
                    LastCursor = CurrentCursor
                    Try
                        Dim topMostWindow As Form = System.Windows.Forms.Application.OpenForms?.Cast(Of Form)?.FirstOrDefault
                        ' Message boxes are left alone, and an empty OpenForms collection leaves
                        ' nothing to update.
                        If TypeOf topMostWindow IsNot RadMessageBoxForm AndAlso topMostWindow IsNot Nothing Then
                            If CurrentCursor = CursorType.HourGlass Then
                                topMostWindow.Cursor = Cursors.WaitCursor
                            Else
                                topMostWindow.Cursor = Cursors.Default
                            End If
                        End If
                    Catch
                        ' Occurs when manipulating cursor for windows with form handles created on different threads (for example in background threads)
                        '   e.g. https://stackoverflow.com/questions/10775367/cross-thread-operation-not-valid-control-textbox1-accessed-from-a-thread-othe
                        ' Cannot use De/BeginInvoke here as in background tasks multiple operations can be enqueued quite quickly
                        '   which can result in long deferred recursion loops and massive overload to the user interface
                    End Try
                End If
            End If
        End If
    End Sub
End Class
End Namespace
