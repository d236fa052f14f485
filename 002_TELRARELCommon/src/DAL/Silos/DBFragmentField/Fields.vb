' Column names of the DBFragmentField result set, used to read fields from its DataRows; ApplyLinq
' filters on FRAGMENTFIELDID, FRAGMENTID and SCREENCONTROLID.
Namespace DAL.Silos.DBFragmentField

    Public Module Fields

        Public BUSINESSLOGICTEXT As String = "BUSINESSLOGICTEXT"
        Public CONTROLCAPTION As String = "CONTROLCAPTION"
        Public FRAGMENTFIELDFULLNAME As String = "FRAGMENTFIELDFULLNAME"
        ''' <summary>
        ''' These strings must match the proc's result column names, because row.Field looks columns
        ''' up by them.
        ''' </summary>
        Public FRAGMENTFIELDID As String = "FRAGMENTFIELDID"
        Public FRAGMENTID As String = "FRAGMENTID"
        Public ISCOMPLETE As String = "ISCOMPLETE"
        Public SCREENCAPTION As String = "SCREENCAPTION"
        Public SCREENCONTROLID As String = "SCREENCONTROLID"
        Public SHORTBUSINESSLOGICTEXT As String = "SHORTBUSINESSLOGICTEXT"
        Public SORTORDER As String = "SORTORDER"
        Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
        Public WORKSHEETNAME As String = "WORKSHEETNAME"

    End Module

End Namespace
