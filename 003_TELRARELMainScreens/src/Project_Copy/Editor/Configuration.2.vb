' Holds the shared state of the project copy editor and builds its parts. The constructor creates
' the Fields controls and spawn parameters, then the data binder, business logic and controller.
' Each part is given this same configuration, so they reach one another through it. The three
' flags are read and written by those parts during a refresh or save, not by this class.
Namespace Project_Copy.Editor
Public Class Configuration
    Implements RalnoRo.WinForms.Interfaces.IConfiguration

#Region " IConfiguration Interface Fields& Properties "

    Private ReadOnly _Fields As Fields
    Public ReadOnly Property Fields As Fields
        Get
            Return _Fields
        End Get
    End Property
    ''' <summary>
    ''' Exposes the same Fields instance through the interface type, so callers using IConfiguration
    ''' see the controls the editor uses.
    ''' </summary>
    Private ReadOnly Property IConfiguration_Fields As RalnoRo.WinForms.Interfaces.IFields Implements RalnoRo.WinForms.Interfaces.IConfiguration.Fields
        Get
            Return _Fields
        End Get
    End Property

    Private ReadOnly _SpawnParameters As SpawnParameters
    Public ReadOnly Property SpawnParameters As SpawnParameters
        Get
            Return _SpawnParameters
        End Get
    End Property
    Private Property IConfiguration_SpawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters Implements RalnoRo.WinForms.Interfaces.IConfiguration.SpawnParameters
        Get
            Return _SpawnParameters
        End Get
        Set(value As RalnoRo.WinForms.Interfaces.ISpawnParameters)
        End Set
    End Property

    Private _IsInitialised As Boolean
    ''' <summary>
    ''' When False, DataBinder.RefreshControls clears the project, client and both tax years, and
    ''' takes ClientID from the spawn parameters.
    ''' </summary>
    Public Property IsInitialised As Boolean Implements RalnoRo.WinForms.Interfaces.IConfiguration.IsInitialised
        Get
            Return _IsInitialised
        End Get
        Set(value As Boolean)
            _IsInitialised = value
        End Set
    End Property

    Private _HasRowVersionValidation As Boolean
    Public Property HasRowVersionValidation As Boolean Implements RalnoRo.WinForms.Interfaces.IConfiguration.HasRowVersionValidation
        Get
            Return _HasRowVersionValidation
        End Get
        Set(value As Boolean)
            _HasRowVersionValidation = value
        End Set
    End Property

    Private _IsAbortAndClose As Boolean
    ''' <summary>
    ''' RefreshControls checks this right after LoadScreenData; when True, the refresh stops before
    ''' any client or tax year values are loaded.
    ''' </summary>
    Public Property IsAbortAndClose As Boolean Implements RalnoRo.WinForms.Interfaces.IConfiguration.IsAbortAndClose
        Get
            Return _IsAbortAndClose
        End Get
        Set(value As Boolean)
            _IsAbortAndClose = value
        End Set
    End Property

#End Region

    Public Controller As Editor.Controller
    Public DataBinder As Editor.DataBinder
    Public BusinessLogic As Editor.BusinessLogic

    ''' <summary>
    ''' Controller is built last because its constructor hooks events on Fields controls to
    ''' BusinessLogic methods, so both must already exist.
    ''' </summary>
    Public Sub New()
        _Fields = New Fields(Me)
        _SpawnParameters = New SpawnParameters
        DataBinder = New Editor.DataBinder(Me)
        BusinessLogic = New Editor.BusinessLogic(Me)
        Controller = New Editor.Controller(Me)
    End Sub

End Class
End Namespace
