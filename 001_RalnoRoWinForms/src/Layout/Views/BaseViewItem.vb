Namespace Layout.Views
''' <summary>
''' Size, colours, padding and Id shared by the parts of a view (section, column, row, cell).
''' Unset sizes take an equal share of the space that is left (100 percent).
''' </summary>
Public MustInherit Class BaseViewItem
    ''' <summary>Id of the panel built for this item, found again with FindPanelById.</summary>
    Public Property Id As String
    Public Property WidthSizeType As SizeType = SizeType.Percent
    Public Property Width As Single = 100
    Public Property HeightSizeType As SizeType = SizeType.Percent
    Public Property Height As Single = 100
    Public Property ForeColor As Color?
    Public Property BackColor As Color?
    Public Property Padding As Padding?
End Class
End Namespace
