Imports Telerik.WinControls
Namespace Helpers
''' <summary>
''' The program's message boxes, captioned with the application title.
''' </summary>
Public Class MessageBoxHelper
    ''' <summary>Width beyond which a long text (isLongText) is wrapped.</summary>
    Private Const LONG_TEXT_WIDTH As Integer = 700

    ''' <summary>
    ''' Shows a message with an OK button. A long text (e.g. a list of import errors) gets a wider
    ''' box.
    ''' </summary>
    Public Shared Sub ShowOK(message As String, Optional isLongText As Boolean = False)
        Show(message, MessageBoxButtons.OK, MessageBoxIcon.Information, isLongText)
    End Sub
    ' The same, under the argument names some callers use.
    Public Shared Sub ShowOK(message As Object, ShortText As Boolean)
        ShowOK(CStr(message), Not ShortText)
    End Sub
    Public Shared Sub ShowOK(message As Object, showProcessingMessage As Boolean?)
        ShowOK(CStr(message))
    End Sub
    ''' <summary>Asks a question with Yes and No buttons.</summary>
    Public Shared Function ShowYesNo(message As String, Optional isLongText As Boolean = False) As DialogResult
        Return Show(message, MessageBoxButtons.YesNo, MessageBoxIcon.Question, isLongText)
    End Function

    Private Shared Function Show(message As String, buttons As MessageBoxButtons, icon As MessageBoxIcon, isLongText As Boolean) As DialogResult
        Using box As New RadMessageBoxForm With {.Text = Settings.WFSV.AppTitle, .MessageText = message, .ButtonsConfiguration = buttons}
            If isLongText Then box.Width = LONG_TEXT_WIDTH
            Dim owner As Form = Base.App.MainForm?.CurrentForm
            Return If(owner IsNot Nothing AndAlso owner.Visible, box.ShowDialog(owner), box.ShowDialog())
        End Using
    End Function
End Class
End Namespace
