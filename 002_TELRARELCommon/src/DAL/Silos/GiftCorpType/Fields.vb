Namespace DAL.Silos.GiftCorpType
''' <summary>
''' Column names read from usp_GetGiftCorpType rows.
''' </summary>
Public Module Fields
    Public GIFTCORPTYPEID As String = "GIFTCORPTYPEID"
    Public GIFTCORPTYPENAME As String = "GIFTCORPTYPENAME"
End Module
End Namespace
