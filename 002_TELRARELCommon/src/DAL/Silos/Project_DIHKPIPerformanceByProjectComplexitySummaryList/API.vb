Namespace DAL.Silos.Project_DIHKPIPerformanceByProjectComplexitySummaryList
Partial Public Class API : Inherits DALBaseNoGet(Of Common.LookupModels.Project_DIHKPIPerformanceByProjectComplexitySummaryList)

    ''' <summary>
    ''' AppDBService creates one instance on the first read of its matching property and reuses it,
    ''' so this runs once per service object.
    ''' </summary>
    Public Sub New(ByVal Credentials As DBConnection)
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
