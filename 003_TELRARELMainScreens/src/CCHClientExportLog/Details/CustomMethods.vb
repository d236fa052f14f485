Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Helpers
Imports TELRAREL.Common.Structures

Namespace CCHClientExportLog.Details
    ''' <summary>
    ''' Screen hooks of the CCH client export log, written like the import log's.
    ''' </summary>
    Public Class CustomMethods
        Inherits RalnoRo.WinForms.Base.CustomMethods

        Private ReadOnly _cfg As Configuration

        Friend Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Shows the full export error message of the clicked row; the grid only shows its short form.
        ''' </summary>
        Friend Function Grid_ShowErrorMessageButton_Click(sender As Object, row As GridRow) As ICustomMethodResult
            MessageBoxHelper.ShowOK(row.Value(Fields.Grid_Columns.ErrorMessage), True)
            Return New CustomMethodSuccess
        End Function

    End Class
End Namespace
