Namespace DAL.Silos.TemplateSection
''' <summary>
''' Column names read from usp_GetTemplateSection rows.
''' </summary>
Public Module Fields
    Public TEMPLATESECTIONID As String = "TEMPLATESECTIONID"
    Public TEMPLATESECTIONNAME As String = "TEMPLATESECTIONNAME"
End Module
End Namespace
