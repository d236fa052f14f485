Namespace DAL.Silos.TaxReturn_NonUSTrust

#Region " Fields "

    ''' <summary>
    ''' Column names of the result table, used as keys in Field(Of T) lookups.
    ''' </summary>
    Public Module Fields
        '---END_SUPPRESS_CHECKSUM---

        Public CLIENTID As String = "CLIENTID"
        ''' <summary>
        ''' Each value repeats its field name exactly, so renaming a column means changing both
        ''' together, or Field(Of T) lookups will miss it.
        ''' </summary>
        Public NONUSTRUSTYNANSWERID As String = "NONUSTRUSTYNANSWERID"
        Public TAXRETURNID As String = "TAXRETURNID"
        Public TAXYEAR As String = "TAXYEAR"
        Public TAXRETURNTYPEID As String = "TAXRETURNTYPEID"
        Public ISNOTVALIDNATIONALITY As String = "ISNOTVALIDNATIONALITY"
        ''' <summary>
        ''' These two keys share the TAXRETURNSTATUSID prefix but name separate columns, so each is
        ''' read on its own.
        ''' </summary>
        Public TAXRETURNSTATUSID_ISFINAL As String = "TAXRETURNSTATUSID_ISFINAL"
        Public WINSCREENID As String = "WINSCREENID"
        Public TAXRETURNSTATUSID_ISNOTOPEN As String = "TAXRETURNSTATUSID_ISNOTOPEN"
        Public TAXRETURNFULLNAME As String = "TAXRETURNFULLNAME"
        ''' <summary>
        ''' This differs from NONUSTRUSTYNANSWERID only by QUESTIONNAIRE, so the two keys must not
        ''' be swapped.
        ''' </summary>
        Public NONUSTRUSTQUESTIONNAIREYNANSWERID As String = "NONUSTRUSTQUESTIONNAIREYNANSWERID"

        '---START_SUPPRESS_CHECKSUM---

    End Module

#End Region

End Namespace
