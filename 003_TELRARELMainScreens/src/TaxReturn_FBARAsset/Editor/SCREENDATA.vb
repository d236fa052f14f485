' Holds the cached data for the FBAR asset editor: one main cache item plus four cache items for
' the yes/no answer combo boxes. Because this is a Module, these properties are shared by every
' caller in the process. IsValid checks the main item first and then each combo item in a fixed
' order. The first stale item it finds is set to Nothing, so a caller that gets False knows to
' reload that data.
Namespace TaxReturn_FBARAsset.Editor
    Module SCREENDATA

        ''' <summary>
        '''   Contains the main data cacheItem
        ''' </summary>
        ''' <value>The CacheItem</value>
        ''' <returns>The IDAL.Framework</returns>
        ''' <remarks>
        ''' </remarks>
        Property CacheItem As Common.DAL.Framework.CacheItem

        ''' <summary>
        ''' Returns False as soon as one check fails, so a single call clears at most one stale item
        ''' and leaves later ones unchecked until the next call. A combo item that is Nothing is not
        ''' an error here; only the main item is required.
        ''' </summary>
        Public Function IsValid() As Boolean
            If CacheItem Is Nothing Then
                Return False
            ElseIf Not Common.Helpers.RENNONOR.DataLayer.TaxReturn_FBARAsset.CacheExists(CacheItem.CacheItemID) OrElse CacheItem.ExpiryDateTime <= Date.Now Then
                CacheItem = Nothing
                Return False
            ElseIf FBARAssetYNAnswerIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not Common.Helpers.RENNONOR.DataLayer.YNAnswer.CacheExists(FBARAssetYNAnswerIDComboBox_CACHEITEM.CacheItemID) OrElse FBARAssetYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                FBARAssetYNAnswerIDComboBox_CACHEITEM = Nothing
                Return False
            ElseIf FBARFiledYNAnswerIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not Common.Helpers.RENNONOR.DataLayer.YNAnswer.CacheExists(FBARFiledYNAnswerIDComboBox_CACHEITEM.CacheItemID) OrElse FBARFiledYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                FBARFiledYNAnswerIDComboBox_CACHEITEM = Nothing
                Return False
            ElseIf FBARFilingReqYNAnswerIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not Common.Helpers.RENNONOR.DataLayer.YNAnswer.CacheExists(FBARFilingReqYNAnswerIDComboBox_CACHEITEM.CacheItemID) OrElse FBARFilingReqYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                FBARFilingReqYNAnswerIDComboBox_CACHEITEM = Nothing
                Return False
            ElseIf ForeignAccountYNAnswerIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not Common.Helpers.RENNONOR.DataLayer.YNAnswer.CacheExists(ForeignAccountYNAnswerIDComboBox_CACHEITEM.CacheItemID) OrElse ForeignAccountYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                ForeignAccountYNAnswerIDComboBox_CACHEITEM = Nothing
                Return False
            Else
                ' Reached only when the main item is present and live and every combo item is
                ' either Nothing or still live.
                Return True

            End If
        End Function

        ''' <summary>
        ''' These four combo box cache items are checked by IsValid in the order they are declared.
        ''' </summary>
        Property FBARAssetYNAnswerIDComboBox_CACHEITEM As Common.DAL.Framework.CacheItem

        Property FBARFiledYNAnswerIDComboBox_CACHEITEM As Common.DAL.Framework.CacheItem

        Property FBARFilingReqYNAnswerIDComboBox_CACHEITEM As Common.DAL.Framework.CacheItem

        Property ForeignAccountYNAnswerIDComboBox_CACHEITEM As Common.DAL.Framework.CacheItem

        ''End ComboBox Cache Items''

    End Module
End Namespace
