Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Panels
Namespace Base
''' <summary>
''' Base of every screen's Configuration. The host (MainFormBase.OpenDialog or OpenScreen) calls
''' Initialise, GetScreenView, ApplyInitialPermissions and ShowScreen in that order; a screen that
''' sets abort-and-close on the way is not shown, or is closed.
''' </summary>
Public MustInherit Class Configuration

#Region "Declarations"
    ''' <summary>The screen's Fields; each screen's own Fields property returns it typed.</summary>
    Protected _fields As Object
    Public ReadOnly Property Fields As Object
        Get
            Return _fields
        End Get
    End Property
    Public Property SpawnParameters As ISpawnParameters

    ''' <summary>False while the screen loads; True once ShowScreen has run. Refresh reloads while it is False.</summary>
    Public Property IsInitialised As Boolean
    ''' <summary>True once the content panel shows data; passed to Collapse/ExpandFilterPanel.</summary>
    Public Property IsContentShowing As Boolean
    ''' <summary>Set by OpenDialog for a dialog screen.</summary>
    Public Property DialogForm As Layout.Screens.DialogForm
    ''' <summary>Set by OpenScreen for a docked screen.</summary>
    Public Property ScreenWindow As Layout.Screens.ScreenWindow
    Public Property DialogWidth As Integer = 800
    Public Property DialogHeight As Integer = 600
    ''' <summary>e.g. "ClientPrice.Editor"</summary>
    Public Property ScreenName As String
    ''' <summary>e.g. "Client Service Fee"; the tab caption of a docked screen.</summary>
    Public Property ScreenTitle As String
    Public ReadOnly Property FullName As String
        Get
            Return If(String.IsNullOrEmpty(ScreenName), Me.GetType.FullName, ScreenName)
        End Get
    End Property
    ''' <summary>The control SelectInitialControl focuses; Nothing selects the first control.</summary>
    Public Property InitialControl As Control
    ''' <summary>Copied into ScreenResult.HasRowVersionValidation.</summary>
    Public Property HasRowVersionValidation As Boolean
    Public ReadOnly Property TabFilterEventTally As New Structures.EventTally
#End Region

#Region "Overridable screen cycle"
    Public Overridable Sub Initialise(spawnParameters As ISpawnParameters)
        Me.SpawnParameters = spawnParameters
    End Sub
    Public Overridable Sub ApplyInitialPermissions()
    End Sub
    Public Overridable Sub ShowScreen()
    End Sub
    Public Overridable Sub Refresh()
    End Sub
    Public Overridable Function GetScreenView() As LayoutPanel
        Return Nothing
    End Function
    Public Overridable Sub SelectInitialControl()
        If InitialControl IsNot Nothing Then
            InitialControl.Focus()
            InitialControl.Select()
        End If
    End Sub
    Public Overridable Sub KeyDown(key As KeyEventArgs)
    End Sub
    Public Overridable Sub SelectNext()
    End Sub
    Public Overridable Sub SelectPrevious()
    End Sub
    ''' <summary>Runs once the window has been shown.</summary>
    Public Overridable Sub PostShowScreen()
    End Sub
    ''' <summary>Runs once the window has closed.</summary>
    Public Overridable Sub ScreenClosed()
    End Sub
#End Region

#Region "Abort and close"
    Private _isAbortAndClose As Boolean
    Private _isNotValidation As Boolean

    ''' <summary>Set when the screen must close; read in every Finally.</summary>
    Public ReadOnly Property IsAbortAndClose As Boolean
        Get
            Return _isAbortAndClose
        End Get
    End Property
    ''' <summary>True when the close is caused by a failure, to be reported as a critical screen error.</summary>
    Public ReadOnly Property IsNotValidation As Boolean
        Get
            Return _isNotValidation
        End Get
    End Property
    ''' <summary>True when the close is caused by AccessDenied.</summary>
    Public ReadOnly Property IsAccessDenied As Boolean
    ''' <summary>The message the host shows for AccessDenied.</summary>
    Public ReadOnly Property AccessDeniedMessage As String

    ' What the failure recorded, for the main program's critical error report.
    Public ReadOnly Property AbortException As Exception
    Public ReadOnly Property AbortMessage As String
    Public ReadOnly Property AbortParameterText As String
    Public ReadOnly Property AbortUserErrorMessage As String
    Public ReadOnly Property AbortScreenData As Object
    Public ReadOnly Property AbortSourceFile As String
    Public ReadOnly Property AbortMethodName As String

    ''' <summary>
    ''' Records a failure (for a ScreenDataException its Message, ParameterText and
    ''' UserErrorMessage) and marks the screen to close with a critical error.
    ''' </summary>
    Public Sub SetAbortAndClose(exception As Exception, Optional message As String = Nothing, Optional parameterText As String = Nothing, Optional userErrorMessage As String = Nothing, Optional screenData As Object = Nothing, Optional sourceFile As String = Nothing, Optional methodName As String = Nothing)
        _AbortException = exception
        _AbortMessage = If(message, exception?.Message)
        _AbortParameterText = parameterText
        _AbortUserErrorMessage = userErrorMessage
        _AbortScreenData = screenData
        _AbortSourceFile = sourceFile
        _AbortMethodName = methodName
        _isAbortAndClose = True
        _isNotValidation = True
    End Sub
    ' The same, under the argument names some callers use.
    Public Sub SetAbortAndClose(sda As Object, Optional errorMessage As String = Nothing, Optional parameterText As String = Nothing, Optional userErrorMessage As String = Nothing, Optional screenData As Object = Nothing, Optional callerMemberName As String = Nothing, Optional currentMethod As String = Nothing)
        SetAbortAndClose(TryCast(sda, Exception), errorMessage, parameterText, userErrorMessage, screenData, methodName:=If(currentMethod, callerMemberName))
    End Sub
    ''' <summary>No abort from an earlier run carries over.</summary>
    Public Sub ClearAbortAndClose()
        _isAbortAndClose = False
        _isNotValidation = False
        _IsAccessDenied = False
        _AccessDeniedMessage = Nothing
        _AbortException = Nothing
        _AbortMessage = Nothing
        _AbortParameterText = Nothing
        _AbortUserErrorMessage = Nothing
        _AbortScreenData = Nothing
        _AbortSourceFile = Nothing
        _AbortMethodName = Nothing
    End Sub
    ''' <summary>Closes after a validation message; not reported as a critical error.</summary>
    Public Sub ValidateAndClose()
        _isAbortAndClose = True
        _isNotValidation = False
    End Sub
    ''' <summary>
    ''' The user may not open the screen: logs the message and marks the screen to close; the host
    ''' shows the display message and does not show the screen.
    ''' </summary>
    Public Sub AccessDenied(message As String, Optional displayMessage As String = Nothing, Optional methodName As String = Nothing)
        Settings.WFSV.LogUserActivity.Invoke(If(String.IsNullOrEmpty(methodName), message, String.Format("{0} ({1}.{2})", message, FullName, methodName)))
        _IsAccessDenied = True
        _AccessDeniedMessage = If(displayMessage, "You do not have permission to access to this screen")
        _AbortMethodName = methodName
        _isAbortAndClose = True
        _isNotValidation = False
    End Sub
#End Region
End Class
End Namespace
