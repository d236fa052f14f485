' Passes the screen configuration straight to the shared editor business-logic base, adding no
' behaviour of its own.
Imports System.Windows.Forms
Imports RalnoRo.WinForms.Base
Imports TELRAREL.Common.Diagnostics
Imports TELRAREL.Common.Structures

Namespace CCHTaxReturnExportLog.Editor
Public Class BusinessLogic
	Inherits RalnoRo.WinForms.Screens.Editor.BusinessLogic

	Friend Sub New(ByVal config As Configuration)

		MyBase.New(config)

	End Sub

End Class
End Namespace
