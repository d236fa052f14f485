Imports TELRAREL.Common.Helpers

Namespace TaxReturn_USRetirement.Editor
''' <summary>
''' Module state is shared by every instance of this screen in the process.
''' </summary>
Module SCREENDATA

    'Main PARENT TaxReturn_USRetirement cache item
    Public Property CacheItem As TELRAREL.Common.DAL.Framework.CacheItem
    
    'COMBO BOXES
    Public Property USRetirementYNAnswerIDComboBox_CACHEITEM As TELRAREL.Common.DAL.Framework.CacheItem
    
    ''' <summary>
    ''' Clearing a stale item here makes the next refresh reload it.
    ''' </summary>
    Public Function IsValid() As Boolean
        
        'If the primary TaxReturn_USRetirement data is null return false
        
        If CacheItem Is Nothing Then
            Return False
        End If
        
        'If the cache indicates that the TaxReturn_USRetirement data needs a refresh return false
        'Note the case statements. Guarantees that all tests are carried out with no short circuiting.

        Select Case True
            
            ' Or evaluates both tests even when the first is already true. The first matching Case
            ' returns, so a stale parent skips the list check.
            Case Not RENNONOR.DataLayer.TaxReturn_USRetirement.CacheExists(CacheItem.CacheItemID) Or
                 CacheItem.ExpiryDateTime <= Date.Now
                
                CacheItem = Nothing

                Return False
                
            ' A list cache that is Nothing counts as valid here.
            Case USRetirementYNAnswerIDComboBox_CACHEITEM IsNot Nothing AndAlso
                 (Not RENNONOR.DataLayer.YNAnswer.CacheExists(USRetirementYNAnswerIDComboBox_CACHEITEM.CacheItemID) Or
                 USRetirementYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now)
                
                USRetirementYNAnswerIDComboBox_CACHEITEM = Nothing

                Return False
                
            Case Else
                
                Return True

        End Select
        
    End Function
    
End Module
End Namespace
