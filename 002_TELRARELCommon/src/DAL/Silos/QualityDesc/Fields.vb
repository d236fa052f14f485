Namespace DAL.Silos.QualityDesc

    ''' <summary>
    ''' QualityDesc Fields
    ''' </summary>
    Public Module Fields

        ''' <summary>
        ''' QUALITYDESCID
        ''' </summary>
        Public QUALITYDESCID As String = "QUALITYDESCID"

        ''' <summary>
        ''' TEAMROLEID
        ''' </summary>
        Public TEAMROLEID As String = "TEAMROLEID"

        ''' <summary>
        ''' TEAMROLENAME
        ''' </summary>
        Public TEAMROLENAME As String = "TEAMROLENAME"

        ''' <summary>
        ''' JOBTITLEGROUPID
        ''' </summary>
        Public JOBTITLEGROUPID As String = "JOBTITLEGROUPID"

        ''' <summary>
        ''' JOBTITLEGROUPNAME
        ''' </summary>
        Public JOBTITLEGROUPNAME As String = "JOBTITLEGROUPNAME"

        ''' <summary>
        ''' COMMSQUALITYDESC
        ''' </summary>
        Public COMMSQUALITYDESC As String = "COMMSQUALITYDESC"

        ''' <summary>
        ''' PAPERQUALITYDESC
        ''' </summary>
        Public PAPERQUALITYDESC As String = "PAPERQUALITYDESC"

        ''' <summary>
        ''' SHORTCOMMSQUALITYDESC
        ''' </summary>
        Public SHORTCOMMSQUALITYDESC As String = "SHORTCOMMSQUALITYDESC"

        ''' <summary>
        ''' SHORTPAPERQUALITYDESC
        ''' </summary>
        Public SHORTPAPERQUALITYDESC As String = "SHORTPAPERQUALITYDESC"

        ''' <summary>
        ''' SHORTWORKQUALITYDESC
        ''' </summary>
        Public SHORTWORKQUALITYDESC As String = "SHORTWORKQUALITYDESC"

        ''' <summary>
        ''' WORKQUALITYDESC
        ''' </summary>
        Public WORKQUALITYDESC As String = "WORKQUALITYDESC"

    End Module

End Namespace
