Namespace Menu
''' <summary>
''' What the menus show: sections hold subsections and options, subsections hold options. The
''' same tree feeds the top menu (TopCaption, where an ampersand marks the access key) and the
''' left menu (LeftCaption, leaving out items with IsExcludeLeftMenu).
''' </summary>
Public MustInherit Class MenuItemBase
    ''' <summary>Found again by this in a MenuList; for an option, the screen key the program opens.</summary>
    Public Property Name As String
    Public Property TopCaption As String
    Public Property LeftCaption As String
    Public Property IsExcludeLeftMenu As Boolean
    Public Property ShortCutKeyMapping As Keys = Keys.None
    Public Property ShortCutKeyModifier As Keys = Keys.None
    ''' <summary>The shortcut as one Keys value, or Keys.None.</summary>
    Public ReadOnly Property ShortCutKeys As Keys
        Get
            If ShortCutKeyMapping = Keys.None Then Return Keys.None
            Return ShortCutKeyMapping Or ShortCutKeyModifier
        End Get
    End Property
End Class

Public Class MenuOption : Inherits MenuItemBase
End Class

Public Class MenuSubSection : Inherits MenuItemBase
    Public ReadOnly Property MenuOptions As New MenuList(Of MenuOption)
    Public Sub AddMenuOption(menuOption As MenuOption)
        MenuOptions.Add(menuOption)
    End Sub
End Class

Public Class MenuSection : Inherits MenuItemBase
    Private ReadOnly _items As New List(Of MenuItemBase)
    Public ReadOnly Property MenuSubSections As New MenuList(Of MenuSubSection)
    ''' <summary>Options placed directly on the section, e.g. Tools, Change Password.</summary>
    Public ReadOnly Property MenuOptions As New MenuList(Of MenuOption)
    ''' <summary>Subsections and options in the order they were added.</summary>
    Public ReadOnly Property Items As IReadOnlyList(Of MenuItemBase)
        Get
            Return _items
        End Get
    End Property
    Public Sub AddSubSection(subSection As MenuSubSection)
        MenuSubSections.Add(subSection)
        _items.Add(subSection)
    End Sub
    Public Sub AddMenuOption(menuOption As MenuOption)
        MenuOptions.Add(menuOption)
        _items.Add(menuOption)
    End Sub
End Class

''' <summary>
''' Carries the chosen option; Name is the option's Name.
''' </summary>
Public Class MenuOptionClickedEventArgs : Inherits EventArgs
    Public ReadOnly Property MenuOption As MenuOption
    Public ReadOnly Property Name As String
        Get
            Return MenuOption.Name
        End Get
    End Property
    Public Sub New(menuOption As MenuOption)
        Me.MenuOption = menuOption
    End Sub
End Class
End Namespace
