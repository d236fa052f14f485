' Handles the error-message button in the import log details grid by showing the clicked row's
' user error message in an OK message box. The column key comes from the configuration passed to
' the constructor.
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Helpers
Imports TELRAREL.Common.Structures


Namespace CCHTaxReturnImportLog.Details
    Public Class CustomMethods

        Inherits RalnoRo.WinForms.Base.CustomMethods


        Private ReadOnly _cfg As Screens.CCHTaxReturnImportLog.Details.Configuration

        Friend Sub New(config As Screens.CCHTaxReturnImportLog.Details.Configuration)
            _cfg = config
        End Sub


        Friend Function Grid_ShowErrorMessageButton_Click(sender As Object, row As GridRow) As ICustomMethodResult
            Dim f As Screens.CCHTaxReturnImportLog.Details.Fields = _cfg.Fields
            MessageBoxHelper.ShowOK(row.Value(f.Grid_Columns.UserErrorMessage), True)
            ' This handler has no failure path; it returns success once the message box call
            ' returns.
            Return New CustomMethodSuccess
        End Function

    End Class
End Namespace
