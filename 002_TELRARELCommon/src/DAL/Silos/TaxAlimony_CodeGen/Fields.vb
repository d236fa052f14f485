' Holds the TaxAlimony_CodeGen column names. ApplyLinq reads ISPAID, ISRECEIVED, ISACTIVE and
' ISNOTACTIVE as Boolean columns, so each must exist whenever its flag is set.
Namespace DAL.Silos.TaxAlimony_CodeGen
Public Module Fields

    Public AGREEMENTDATEUSTEXT As String = "AGREEMENTDATEUSTEXT"
    Public ISPAID As String = "ISPAID"
    Public ISRECEIVED As String = "ISRECEIVED"
    Public PAGENO As String = "PAGENO"
    Public SOCIALSECURITYNO As String = "SOCIALSECURITYNO"
    Public TAXRETURNID As String = "TAXRETURNID"
    Public USDALIMONYAMT As String = "USDALIMONYAMT"
    Public CCHTSJTYPENAME As String = "CCHTSJTYPENAME"
    Public ISACTIVE As String = "ISACTIVE"
    Public ISNOTACTIVE As String = "ISNOTACTIVE"
End Module
End Namespace
