Namespace DAL.Silos.Overnight
Partial Public Class API : Inherits DALBaseNoGet(Of Common.LookupModels.Overnight)

  ''' <summary>
  ''' Builds the silo from a connection's AppDbCredentials; AppDBService builds it with the
  ''' credentials themselves (API.Cache.vb).
  ''' </summary>
  Public Sub New(cred As DBConnection)
    MyBase.New(cred)
    _appDbCredentials = cred.AppDbCredentials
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
