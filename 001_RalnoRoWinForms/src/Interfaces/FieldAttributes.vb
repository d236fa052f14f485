Namespace Interfaces
''' <summary>
''' Marks what a Fields property is for (the header labels, the main buttons, the key field...).
''' </summary>
<AttributeUsage(AttributeTargets.Property Or AttributeTargets.Field)>
Public Class IFieldProperty : Inherits Attribute
    Public Enum SPECIALPURPOSES
        None = 0
        PanelTitle
        PanelSubTitle
        PanelUserInfo
        AppScreenID
        KeyField
        MainGrid
        SaveButton
        CancelButton
    End Enum
    Public Property SpecialPurpose As SPECIALPURPOSES
End Class
End Namespace

Namespace Attributes
''' <summary>
''' How a Fields property's control is laid out with its label.
''' </summary>
Public Enum LayoutTypeEnum
    None = 0
    LabelOnTopAnchorLeftRight
End Enum
<AttributeUsage(AttributeTargets.Property Or AttributeTargets.Field)>
Public Class LayoutAttribute : Inherits Attribute
    Public ReadOnly Property LayoutType As LayoutTypeEnum
    Public Sub New(layoutType As LayoutTypeEnum)
        Me.LayoutType = layoutType
    End Sub
End Class
End Namespace
