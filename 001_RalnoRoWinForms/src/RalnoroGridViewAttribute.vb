''' <summary>
''' Marks a Fields member (e.g. a grid's column structure) that describes a grid view.
''' </summary>
<AttributeUsage(AttributeTargets.All)>
Public Class RalnoroGridViewAttribute : Inherits Attribute
End Class
