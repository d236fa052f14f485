' Root part of the screen's BusinessLogic class: it holds the screen configuration shared by all
' handlers and the State last computed by RefreshState.
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Main
Imports System.Windows.Forms

Namespace TaxReturn_NonUSTaxPaid.Editor

Public Class BusinessLogic

#Region "Constructor"

Public Sub New(config As Configuration)
	MyBase.New()
	_cfg = config
End Sub

#End Region

#Region "Members"

''' <summary>
''' Every handler works through this configuration: its fields, data binder, dialog form and flags.
''' </summary>
Private ReadOnly _cfg As Configuration
''' <summary>
''' Set only by RefreshState, so it is Nothing until RefreshState first runs.
''' </summary>
Private _currentState As State

#End Region

#Region "Properties"

Friend ReadOnly Property CurrentState() As State
	Get
		Return _currentState
	End Get
End Property

#End Region

End Class
End Namespace
