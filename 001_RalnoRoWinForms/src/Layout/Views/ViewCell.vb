Namespace Layout.Views
''' <summary>
''' A cell of a row: holds one control, or a report shown in a report viewer, or nothing (a gap).
''' </summary>
Public Class ViewCell : Inherits BaseViewItem
    Public Property Control As Control
    Public Property Report As Global.RalnoRo.Reporting.Interfaces.IReport
End Class
End Namespace
