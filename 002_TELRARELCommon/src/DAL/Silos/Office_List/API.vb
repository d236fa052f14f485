Namespace DAL.Silos.Office_List
Partial Public Class API : Inherits DALBaseNoGet(Of Common.LookupModels.Office_List)

  ''' <summary>
  ''' AppDBService.Office_List builds this on first access. The connection goes to the no-get base
  ''' exactly as received.
  ''' </summary>
  Public Sub New(Credentials As DBConnection)
    MyBase.New(Credentials)
  End Sub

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
