' Keeps module-level cache items for the project row and the two year lists, shared by the editor,
' and checks whether they are still usable.
Imports RalnoRo.WinForms.Settings
Imports RalnoRo
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers
Imports Cache = TELRAREL.Common.DAL.Framework.CacheItem

Namespace Project_Copy.Editor
Module SCREENDATA

    Public Property CacheItem As Cache
    Public Property CopyFromTaxYearComboBox_CACHEITEM As Cache
    Public Property CopyToTaxYearComboBox_CACHEITEM As Cache

    ''' <summary>
    ''' The project item must exist, while the year items are checked only when set. Checks stop at
    ''' the first stale item, which is cleared before False is returned; for example, an expired
    ''' from-year item is cleared and the to-year item is not examined.
    ''' </summary>
    Public Function IsValid() As Boolean
        If CacheItem Is Nothing Then
            Return False

        ElseIf Not RENNONOR.DataLayer.Project.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
            CacheItem = Nothing
            Return False

        ElseIf CopyFromTaxYearComboBox_CACHEITEM IsNot Nothing AndAlso
                (Not RENNONOR.DataLayer.CalendarYear.CacheExists(CopyFromTaxYearComboBox_CACHEITEM.CacheItemID) Or CopyFromTaxYearComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
            CopyFromTaxYearComboBox_CACHEITEM = Nothing
            Return False

        ElseIf CopyToTaxYearComboBox_CACHEITEM IsNot Nothing AndAlso
                (Not RENNONOR.DataLayer.CalendarYear.CacheExists(CopyToTaxYearComboBox_CACHEITEM.CacheItemID) Or CopyToTaxYearComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
            CopyToTaxYearComboBox_CACHEITEM = Nothing
            Return False

        Else
            Return True
        End If

    End Function

End Module
End Namespace
