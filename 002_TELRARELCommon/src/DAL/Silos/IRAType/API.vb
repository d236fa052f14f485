Namespace DAL.Silos.IRAType
Partial Public Class API : Inherits DALBaseStaticList(Of Common.LookupModels.IRAType) : Implements ILookupListDAL(Of Common.LookupModels.IRAType)

#Region "File-specific Properties and Features"

#Region "Custom Popup Methods"
#End Region

#End Region

#Region "Create, Copy and New Methods"
#End Region

#Region "File-specific Retrieval Methods"
#End Region

#Region "Save Methods"
#End Region

#Region "Delete Methods"
#End Region

#Region " Custom Public Methods "
#End Region

#Region " Custom Private Methods "
#End Region

End Class
End Namespace
