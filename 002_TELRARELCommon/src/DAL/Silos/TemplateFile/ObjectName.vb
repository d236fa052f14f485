Namespace DAL.Silos.TemplateFile
''' <summary>
''' The IDs this silo names ObjectName: DBProcData IDs of its procedures (usp_DeleteTemplateFile, usp_GetTemplateFile, usp_SaveTemplateFile) for
''' GetQueryTimeout, GetCacheExpiryMins, GetMaxRows, DBWebCacheExpiry.Save and the change log.
''' </summary>
Friend Enum ObjectName
    TemplateFile_Get = 21450
    TemplateFile_Save = 21451
    TemplateFile_Delete = 21449
End Enum
End Namespace
