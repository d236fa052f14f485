' Exposes one public string per report field, each value the same as its member name, so callers
' can refer to fields by symbol rather than by literal text. The members fall into groups: client
' and return details with their notes, then counts, flags and user names, then yes/no answer
' names. These are plain fields rather than constants, so any code can assign a new value to one.
Namespace DAL.Silos.TaxReturn_FrontloadChecklistReport
Public Module Fields

    ''' <summary>
    ''' Ids, names, status names and free-text notes for the client and the return.
    ''' </summary>
    Public CHILDTAXCREDITNOTES As String = "CHILDTAXCREDITNOTES"
    Public CLIENTID As String = "CLIENTID"
    Public CLIENTNAME As String = "CLIENTNAME"
    Public CLIENTREF As String = "CLIENTREF"
    Public COUNTRYNAME As String = "COUNTRYNAME"
    Public FILINGNOTES As String = "FILINGNOTES"
    Public FILINGSTATUSNAME As String = "FILINGSTATUSNAME"
    Public FIRSTNAME As String = "FIRSTNAME"
    Public FOREIGNTAXNOTES As String = "FOREIGNTAXNOTES"
    Public FOREIGNTAXSTATUSNAME As String = "FOREIGNTAXSTATUSNAME"
    Public LASTNAME As String = "LASTNAME"
    Public RESIDENCENOTES As String = "RESIDENCENOTES"
    Public RESIDENCESTATUSNAME As String = "RESIDENCESTATUSNAME"
    Public TAXRETURNID As String = "TAXRETURNID"
    Public TAXRETURNNOTES As String = "TAXRETURNNOTES"
    Public TAXYEAR As String = "TAXYEAR"


    ''' <summary>
    ''' Counts end in QTY, flags start with IS, and the user display names sit beside names for
    ''' office, complexity and return type.
    ''' </summary>
    Public ADMINUSERDISPLAYNAME As String = "ADMINUSERDISPLAYNAME"
    Public CAPITALGAINQTY As String = "CAPITALGAINQTY"
    Public FBARQTY As String = "FBARQTY"
    Public FORM3520QTY As String = "FORM3520QTY"
    Public FORM5471QTY As String = "FORM5471QTY"
    Public FORM8621QTY As String = "FORM8621QTY"
    Public FORM8858QTY As String = "FORM8858QTY"
    Public FORM8865QTY As String = "FORM8865QTY"
    Public FORM8938QTY As String = "FORM8938QTY"
    Public FTCPAYMENTTYPENAME As String = "FTCPAYMENTTYPENAME"
    Public ISSTREAMLINEPROCESS As String = "ISSTREAMLINEPROCESS"
    Public ISTREATYRESOURCING As String = "ISTREATYRESOURCING"
    Public OFFICENAME As String = "OFFICENAME"
    Public PROJECTCOMPLEXITYNAME As String = "PROJECTCOMPLEXITYNAME"
    Public RENTALPROPERTYQTY As String = "RENTALPROPERTYQTY"
    Public SELFEMPLOYMENTQTY As String = "SELFEMPLOYMENTQTY"
    Public SIGNERUSERDISPLAYNAME As String = "SIGNERUSERDISPLAYNAME"
    Public TAXCONTACTUSERDISPLAYNAME As String = "TAXCONTACTUSERDISPLAYNAME"
    Public TAXRETURNTYPENAME As String = "TAXRETURNTYPENAME"
    Public MISSINGINFONOTES As String = "MISSINGINFONOTES"


    ''' <summary>
    ''' Answer names per topic end in _YNANSWERNAME. After them come the child tax credit status
    ''' name and a workflow type id.
    ''' </summary>
    Public CAPITALGAIN_YNANSWERNAME As String = "CAPITALGAIN_YNANSWERNAME"
    Public FBAR_YNANSWERNAME As String = "FBAR_YNANSWERNAME"
    Public FORM3520_YNANSWERNAME As String = "FORM3520_YNANSWERNAME"
    Public FORM5471_YNANSWERNAME As String = "FORM5471_YNANSWERNAME"
    Public FORM8621_YNANSWERNAME As String = "FORM8621_YNANSWERNAME"
    Public FORM8858_YNANSWERNAME As String = "FORM8858_YNANSWERNAME"
    Public FORM8865_YNANSWERNAME As String = "FORM8865_YNANSWERNAME"
    Public FORM8938_YNANSWERNAME As String = "FORM8938_YNANSWERNAME"
    Public OTHERFILE_YNANSWERNAME As String = "OTHERFILE_YNANSWERNAME"
    ''' <summary>
    ''' Spelled RENTALPROPERT, unlike RENTALPROPERTYQTY. Any lookup must use this exact text.
    ''' </summary>
    Public RENTALPROPERT_YNANSWERNAME As String = "RENTALPROPERT_YNANSWERNAME"
    Public SELFEMPLOYMENT_YNANSWERNAME As String = "SELFEMPLOYMENT_YNANSWERNAME"
    Public STATEFILING_YNANSWERNAME As String = "STATEFILING_YNANSWERNAME"
    Public CHILDTAXCREDITSTATUSNAME As String = "CHILDTAXCREDITSTATUSNAME"
    Public WORKFLOWTYPEID As String = "WORKFLOWTYPEID"

    ''' <summary>
    ''' Follows the same _YNANSWERNAME pattern as the block above.
    ''' </summary>
    Public IRSCONSENT2_YNANSWERNAME As String = "IRSCONSENT2_YNANSWERNAME"

End Module
End Namespace
