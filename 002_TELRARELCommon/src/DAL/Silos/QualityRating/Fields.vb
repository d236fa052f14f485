Namespace DAL.Silos.QualityRating

    ''' <summary>
    ''' QualityRating Fields
    ''' </summary>
    Public Module Fields

        ''' <summary>
        ''' QUALITYRATINGID
        ''' </summary>
        Public QUALITYRATINGID As String = "QUALITYRATINGID"

        ''' <summary>
        ''' RATING
        ''' </summary>
        Public RATING As String = "RATING"

    End Module

End Namespace
