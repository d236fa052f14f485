Namespace DAL.Silos.HelpText
Partial Public Class API : Inherits DALBaseStaticList(Of Common.LookupModels.HelpText)

''' <summary>
''' AppDBService.HelpText builds this once, on first read, passing DBConnection.AppDbCredentials
''' straight to the static-list base.
''' </summary>
Public Sub New(ByVal cred As DBConnection)
  MyBase.New(cred)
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
