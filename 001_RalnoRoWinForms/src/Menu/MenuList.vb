Namespace Menu
''' <summary>
''' A list of menu items that can also be read by Name, e.g. menu("Main").
''' </summary>
Public Class MenuList(Of T As MenuItemBase) : Inherits List(Of T)
    ''' <summary>The item with this Name; a name that was never added is an error.</summary>
    Default Public Overloads ReadOnly Property Item(name As String) As T
        Get
            Dim found As T = Me.FirstOrDefault(Function(i) String.Equals(i.Name, name, StringComparison.OrdinalIgnoreCase))
            If found Is Nothing Then Throw New KeyNotFoundException(String.Format("No menu item named '{0}'.", name))
            Return found
        End Get
    End Property
End Class
End Namespace
