' Keeps the editor's cached record and yes/no answer list in module-level properties, shared by
' every use of the editor, and checks whether they are still usable.
#Region "Usings"
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports Telerik.WinControls.UI
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
#End Region

Namespace TaxReturn_IRSConsent1.Editor


    Module SCREENDATA

#Region "Cache Paramters set in the Params region"
        Public Property CacheItem As CacheItem

        Public Property IRSConsent1YNAnswerIDComboBox_CACHEITEM As CacheItem


#End Region

        ''' <summary>
        ''' Returns False and clears an entry when the data layer no longer has it or its expiry is
        ''' not after now; an expiry equal to now counts as expired, since Date.Compare then returns
        ''' 0. The answer list is only checked once loaded.
        ''' </summary>
        Public Function IsValid() As Boolean

            If CacheItem Is Nothing Then Return False
            If Not RENNONOR.DataLayer.TaxReturn_IRSConsent1.CacheExists(SCREENDATA.CacheItem.CacheItemID) Or Date.Compare(SCREENDATA.CacheItem.ExpiryDateTime, Date.Now) <= 0 Then
                SCREENDATA.CacheItem = Nothing
                Return False
            End If

            If SCREENDATA.IRSConsent1YNAnswerIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not RENNONOR.DataLayer.YNAnswer.CacheExists(SCREENDATA.IRSConsent1YNAnswerIDComboBox_CACHEITEM.CacheItemID) Or Date.Compare(SCREENDATA.IRSConsent1YNAnswerIDComboBox_CACHEITEM.ExpiryDateTime, Date.Now) <= 0) Then
                SCREENDATA.IRSConsent1YNAnswerIDComboBox_CACHEITEM = Nothing
                Return False
            End If

            Return True
        End Function


    End Module
End Namespace
