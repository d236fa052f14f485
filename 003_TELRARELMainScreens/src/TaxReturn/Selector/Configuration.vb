' Owns one selector dialog's state and wires its parts together. Initialise resets the flags, sets
' the dialog size and titles, and creates Fields, DataBinder, BusinessLogic, Controller and View,
' each only if not already present. ShowScreen clears cached grid data and calls Refresh. On the
' first pass, Refresh loads controls from the spawn parameters, initialises the grid and runs the
' search. IsInitialised is set only after that first Refresh, so the DataBinder's first-load steps
' run only during that pass.
Namespace TaxReturn.Selector
    Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration

        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller

        Property MainTab_IsInitialised As Boolean = False
        Property IsDisplayOnLoad As Boolean = False

        Property SpawnParameters As SpawnParameters

#Region "Properties"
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

        Friend Shadows ReadOnly Property Fields As Fields
            Get
                Return DirectCast(MyBase.Fields, Fields)
            End Get
        End Property

        Friend ReadOnly Property View As View
            Get
                Return _view
            End Get
        End Property
#End Region

        Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
            Me.SpawnParameters = spawnParameters
            IsInitialised = False
            MainTab_IsInitialised = False
            ClearAbortAndClose()
            DialogWidth = 620
            DialogHeight = 476
            ScreenName = "TaxReturn.Selector"
            ScreenTitle = "TDO Submission"

            Try
                ' Order matters: Controller's constructor reads Fields and BusinessLogic to attach
                ' handlers, and View reads Fields, so those must exist first. The Nothing checks
                ' keep a repeated Initialise from creating a second Controller and attaching every
                ' handler twice.
                If _fields Is Nothing Then _fields = New Selector.Fields(Me)
                If _dataBinder Is Nothing Then _dataBinder = New Selector.DataBinder(Me)
                If _businessLogic Is Nothing Then _businessLogic = New Selector.BusinessLogic(Me)
                If _controller Is Nothing Then _controller = New Selector.Controller(Me)
                If _view Is Nothing Then _view = New Selector.View(Me)

            Catch ex As Common.Structures.ScreenDataException
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception
                SetAbortAndClose(ex)

            Finally
                ' Errors above are only recorded here. The critical-error screen is raised once,
                ' whichever path set the abort flag.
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
            ' Dropping the cached result and emptying the grid means no rows from an earlier
            ' opening remain before Refresh reloads.
            Grid_DATA.CacheItem = Nothing
            Fields.Grid.Clear()
            Refresh()
            IsInitialised = True

            ' Setting the form's CancelButton makes Escape click the cancel button, which sets
            ' DialogResult to Cancel.
            DialogForm.CancelButton = Me.Fields.MainCancelButton.ButtonControl
        End Sub

        Public Overrides Sub Refresh()
            Try
                IsContentShowing = True

                If Not IsInitialised Then _dataBinder.RefreshControls()
                If Not Fields.Grid.IsInitialised Then Fields.Grid.Initialise()
                ' The grid is reloaded on the first pass, when the grid reports itself dirty, or
                ' when the cached search result is not valid.
                If Not IsInitialised OrElse Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid() Then
                    If IsContentShowing Then _dataBinder.Refresh_Grid()
                End If
                SelectInitialControl()

            Catch ex As Common.Structures.ScreenDataException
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
            ' Screen is typed Object, so this call is bound at run time to the dialog form.
            ' Starting from the form itself with wrap on moves focus to its first tab-stop
            ' control.
            Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub
    End Class
End Namespace
