Namespace DAL.Silos.TemplateFragment
''' <summary>
''' Column names read from usp_GetTemplateFragment rows.
''' </summary>
Public Module Fields
    Public TEMPLATEFRAGMENTID As String = "TEMPLATEFRAGMENTID"
    Public TEMPLATEFRAGMENTNAME As String = "TEMPLATEFRAGMENTNAME"
End Module
End Namespace
