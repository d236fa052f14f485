' Holds the cache handles for the screen's main data and its yes/no combo box list, and checks
' both for staleness. A stale handle is set to Nothing, so callers see False and the handle is
' gone.
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.Helpers

Namespace TaxReturn_StateFiling.Editor
Friend Module SCREENDATA

#Region "Variables/Properties"

    Public Property CacheItem As Framework.CacheItem
    Public Property StateFilingYNAnswerIDComboBox_CACHEITEM As Framework.CacheItem

#End Region

#Region "Functions"

    ''' <summary>
    ''' The main handle is checked first; the combo handle only counts when it exists. Example: a
    ''' valid main entry with a Nothing combo handle returns True. The same valid entry with an
    ''' expired combo handle clears that handle and returns False.
    ''' </summary>
    Public Function IsValid() As Boolean

        If CacheItem Is Nothing Then
            Return False
        ElseIf Not RENNONOR.DataLayer.TaxReturn_StateFiling.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
            CacheItem = Nothing
            Return False
        ElseIf StateFilingYNAnswerIDComboBox_CACHEITEM IsNot Nothing Then
            If Not RENNONOR.DataLayer.YNAnswer.CacheExists(StateFilingYNAnswerIDComboBox_CACHEITEM.CacheItemID) Or StateFilingYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
                StateFilingYNAnswerIDComboBox_CACHEITEM = Nothing
                Return False
            Else
                Return True
            End If
        Else
            Return True
        End If

    End Function

#End Region

End Module
End Namespace
