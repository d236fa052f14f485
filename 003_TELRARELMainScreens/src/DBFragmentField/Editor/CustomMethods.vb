' Keeps a reference to the editor's Configuration, which passes itself in when it creates this
' object.
Imports RalnoRo.WinForms.Helpers
Imports TELRAREL.Common.Structures

Namespace DBFragmentField.Editor
Class CustomMethods
    Inherits RalnoRo.WinForms.Base.CustomMethods

    Private ReadOnly _cfg As Configuration

    Friend Sub New(config As Configuration)
        _cfg = config
    End Sub

End Class
End Namespace
