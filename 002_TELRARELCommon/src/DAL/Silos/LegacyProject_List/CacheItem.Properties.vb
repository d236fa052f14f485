Namespace DAL.Silos.LegacyProject_List

Partial Public Class CacheItem


      ''' <summary>
      ''' Each property here is nullable, so a value of Nothing stays distinct from 0 and can be
      ''' told apart from a real value.
      ''' </summary>
      Public Property AdminUID As Integer?
      Public Property FileHolderUID As Integer?
      Public Property ProjectComplexityID As Integer?
      Public Property ProjectTypeID As Integer?
      Public Property TaxContactUID As Integer?
      Public Property FilterTaxYear As Integer?
      Public Property ClientID As Integer?
      Public Property OfficeID As Integer?
      Public Property LegacyProjectStatusID As Integer?
      ''' <summary>
      ''' IsConvertible is a nullable Boolean, so it has three states: True, False and Nothing.
      ''' </summary>
      Public Property IsConvertible As Boolean?
      Public Property TeamMemberUID As Integer?
End Class

End Namespace
