Imports TELRAREL.Main.Screens
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Grids
Imports TELRAREL.Common
Imports TELRAREL.Common.Enumerations
Imports TELRAREL.Common.Structures
Imports System.Data.SqlClient
Namespace Global.TELRAREL.Main.Bll.Batches.CCHLaca


    Partial Public Class [Process]

        ''' <summary>
        ''' Holds the configuration that both properties read; it stays Nothing until one of the
        ''' Set_Configuration overloads runs.
        ''' </summary>
        Private _cfg As TELRAREL.Main.Bll.Batches.CCHLaca.Configuration

        Public ReadOnly Property Configuration As TELRAREL.Main.Bll.Batches.CCHLaca.Configuration
            Get
                ' Fails fast with a clear message when Set_Configuration has not been called.
                If _cfg Is Nothing Then
                    Throw New Exception("Configuration is not set.")
                End If
                Return _cfg
            End Get
        End Property
        Public ReadOnly Property Fields As TELRAREL.Main.Bll.Batches.CCHLaca.Fields
            Get
                ' Reads _cfg directly rather than through Configuration, so the Nothing check in
                ' that getter does not apply here.
                Return _cfg.Fields
            End Get
        End Property

        Public Sub Set_Configuration(config As TELRAREL.Main.Bll.Batches.CCHLaca.Configuration)
            ' Stores the given instance and replaces any earlier one; passing Nothing returns the
            ' class to the unset state, so Configuration throws again.
            _cfg = config
        End Sub

        ''' <summary>
        ''' Replaces any earlier configuration with a new default one.
        ''' </summary>
        Public Sub Set_Configuration()
            ' Each call builds a fresh Configuration, so any changes made to the previous instance
            ' are no longer seen here.
            Me.Set_Configuration(New TELRAREL.Main.Bll.Batches.CCHLaca.Configuration())
        End Sub

    End Class
End Namespace
