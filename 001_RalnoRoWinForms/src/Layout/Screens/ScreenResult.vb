Namespace Layout.Screens
''' <summary>
''' What a dialog opened with MainForm.OpenDialog returns to its caller.
''' </summary>
Public Class ScreenResult
    Public Property Result As DialogResult = DialogResult.Cancel
    ''' <summary>The dialog met a row-version failure (e.g. a deleted child row): the caller refreshes even after Cancel.</summary>
    Public Property HasRowVersionValidation As Boolean
    ''' <summary>The dialog's Fields, to read the edited values.</summary>
    Public Property Fields As Object
End Class
End Namespace
