Namespace DAL.Silos.ProjectType_SimpleList
	''' <summary>
	''' Cache definition class - which are used in cache objects
	''' </summary>
	Public Class CacheExpiry
#Region "  Constants"

		' Nothing here

#End Region
	End Class

End Namespace
