Namespace DAL.Silos.QuestionInfoStatus

    ''' <summary>
    ''' QuestionInfoStatus Fields
    ''' </summary>
    Public Module Fields

        ''' <summary>
        ''' QUESTIONINFOSTATUSID
        ''' </summary>
        Public QUESTIONINFOSTATUSID As String = "QUESTIONINFOSTATUSID"

        ''' <summary>
        ''' QUESTIONINFOSTATUSNAME
        ''' </summary>
        Public QUESTIONINFOSTATUSNAME As String = "QUESTIONINFOSTATUSNAME"

    End Module

End Namespace
