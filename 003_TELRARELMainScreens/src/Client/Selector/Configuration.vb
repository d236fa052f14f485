Namespace Client.Selector
    ''' <summary>
    ''' The client search dialog, written like the TDO submission selector: the caller reads the chosen
    ''' ClientID and ClientName from Fields after an OK result.
    ''' </summary>
    Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration

        ''' <summary>
        ''' Each part is built once in Initialise and reused by later Initialise calls.
        ''' </summary>
        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller

        Property SpawnParameters As SpawnParameters

#Region "Properties"
        ''' <summary>
        ''' The dialog form is typed as Object, so the SelectNextControl call on it is late bound.
        ''' </summary>
        Friend ReadOnly Property Screen As Object
            Get
                Return MyBase.DialogForm
            End Get
        End Property

        Friend ReadOnly Property BusinessLogic As BusinessLogic
            Get
                Return _businessLogic
            End Get
        End Property

        Friend ReadOnly Property DataBinder As DataBinder
            Get
                Return _dataBinder
            End Get
        End Property

        ''' <summary>
        ''' Shadows the base Fields with a typed view of _fields. DirectCast throws if _fields holds
        ''' a different type.
        ''' </summary>
        Friend Shadows ReadOnly Property Fields As Fields
            Get
                Return DirectCast(_fields, Fields)
            End Get
        End Property
#End Region

        Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
            ' DirectCast throws when the caller passes another ISpawnParameters type.
            Me.SpawnParameters = DirectCast(spawnParameters, SpawnParameters)
            ' Clearing the flag makes the next Refresh rebind the controls and reload the grid.
            IsInitialised = False
            ClearAbortAndClose()
            DialogWidth = 820
            DialogHeight = 476
            ScreenName = "Client.Selector"
            ScreenTitle = "Client"

            Try
                ' Fields is created first, before the other parts that are handed this
                ' configuration.
                If _fields Is Nothing Then _fields = New Selector.Fields(Me)
                If _dataBinder Is Nothing Then _dataBinder = New Selector.DataBinder(Me)
                If _businessLogic Is Nothing Then _businessLogic = New Selector.BusinessLogic(Me)
                If _controller Is Nothing Then _controller = New Selector.Controller(Me)
                If _view Is Nothing Then _view = New Selector.View(Me)

            Catch ex As TELRAREL.Common.Structures.ScreenDataException
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception
                SetAbortAndClose(ex)

            Finally
                If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
            End Try
        End Sub

        Public Overrides Sub ApplyInitialPermissions()
            With Me.Fields
                .SearchTextBox.ControlPermissions.ApplyPermissionType()
                .MainCancelButton.ControlPermissions.ApplyPermissionType()
                .MainClearButton.ControlPermissions.ApplyPermissionType()
            End With
        End Sub

        Public Overrides Sub ShowScreen()
            ' IsInitialised is still False here, so Refresh rebinds the controls and fetches the
            ' grid. The flag is set only after that load.
            Grid_DATA.CacheItem = Nothing
            Fields.Grid.Clear()
            Refresh()
            IsInitialised = True

            ' WinForms clicks the form's CancelButton when Escape is pressed, so Escape closes the
            ' dialog through the cancel path.
            DialogForm.CancelButton = Me.Fields.MainCancelButton.ButtonControl
        End Sub

        Public Overrides Sub Refresh()
            Try
                IsContentShowing = True

                ' Controls are bound only on the first show, and the grid is initialised before
                ' any data is loaded into it.
                If Not IsInitialised Then _dataBinder.RefreshControls()
                If Not Fields.Grid.IsInitialised Then Fields.Grid.Initialise()
                ' OrElse short-circuits, so Grid_DATA.IsValid is called only when the screen is
                ' initialised and the grid is not dirty.
                If Not IsInitialised OrElse Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid() Then
                    _dataBinder.Refresh_Grid()
                End If
                SelectInitialControl()

            Catch ex As TELRAREL.Common.Structures.ScreenDataException
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception
                SetAbortAndClose(ex)

            Finally
                If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
            End Try
        End Sub

        Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
            Return _view.CreateScreen
        End Function

        Public Overrides Sub KeyDown(key As KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub

        Public Overrides Sub SelectInitialControl()
            SelectFirstControl()
        End Sub

        Friend Sub SelectFirstControl()
            ' With nested and wrap set, focus lands on the first tab-stop control anywhere in the
            ' dialog, including controls inside nested panels.
            Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub
    End Class
End Namespace
