' Keeps a catalogue of tax-return import field descriptors and answers questions about which
' worksheets, sections, subsections and grids the catalogue covers. The parameterless constructor
' fills a fixed built-in list, and the other constructor adopts a list supplied by the caller.
' Each query scans the whole list with Exists or Where and filters on WorksheetName,
' WorksheetSectionName, WorksheetSubSectionName and GridName. Results therefore reflect the list
' as it stands at call time, including changes made through the exposed property. A second class
' holds string constants for element names.
Namespace Helpers.CCHAxcess.Models.TaxReturnImport
    Public Class TaxReturnImportTemplate
        ''' <summary>
        ''' Only the constructors assign this, but the list stays mutable. Every query calls Equals
        ''' on WorksheetName and WorksheetSectionName, so each stored field needs non-Nothing values
        ''' there or the query throws.
        ''' </summary>
        Private _TaxReturnImportFields As List(Of TaxReturnImportField)

        ''' <summary>
        ''' ReadOnly only stops the list from being replaced. Callers can still Add or Remove
        ''' entries, and later lookups see those changes.
        ''' </summary>
        Public ReadOnly Property TaxReturnImportFields As List(Of TaxReturnImportField)
            Get
                Return _TaxReturnImportFields
            End Get
        End Property

        Public Sub New()
            _TaxReturnImportFields = New List(Of TaxReturnImportField)

            ' Lookups compare these strings with String.Equals, which is exact and case-sensitive,
            ' so each text must match the queried name character for character. The last two
            ' arguments are optional qualifiers and stay Nothing for this first group.
            TaxReturnImportFields.Add(New TaxReturnImportField("Federal\General\Basic Data", "General", "Occupation - TP", Nothing, Nothing))
            TaxReturnImportFields.Add(New TaxReturnImportField("Federal\General\Basic Data", "General", "First name - SP", Nothing, Nothing))
            TaxReturnImportFields.Add(New TaxReturnImportField("Federal\General\Basic Data", "General", "Last name - SP", Nothing, Nothing))
            TaxReturnImportFields.Add(New TaxReturnImportField("Federal\General\Basic Data", "General", "Social security number - SP", Nothing, Nothing))
            TaxReturnImportFields.Add(New TaxReturnImportField("Federal\General\Basic Data", "General", "Date of birth - SP", Nothing, Nothing))
            TaxReturnImportFields.Add(New TaxReturnImportField("Federal\General\Basic Data", "General", "Street address", Nothing, Nothing))
            TaxReturnImportFields.Add(New TaxReturnImportField("Federal\General\Basic Data", "General", "Apartment number", Nothing, Nothing))
            TaxReturnImportFields.Add(New TaxReturnImportField("Federal\General\Basic Data", "General", "City", Nothing, Nothing))
            TaxReturnImportFields.Add(New TaxReturnImportField("Federal\General\Basic Data", "General", "Foreign province or county", Nothing, Nothing))
            TaxReturnImportFields.Add(New TaxReturnImportField("Federal\General\Basic Data", "General", "State", Nothing, Nothing))
            TaxReturnImportFields.Add(New TaxReturnImportField("Federal\General\Basic Data", "General", "ZIP code", Nothing, Nothing))
            TaxReturnImportFields.Add(New TaxReturnImportField("Federal\General\Basic Data", "General", "Foreign country", Nothing, Nothing))
            TaxReturnImportFields.Add(New TaxReturnImportField("Federal\General\Basic Data", "General", "Foreign postal code", Nothing, Nothing))
            TaxReturnImportFields.Add(New TaxReturnImportField("Federal\General\Basic Data", "General", "Primary email addres", Nothing, Nothing))
            TaxReturnImportFields.Add(New TaxReturnImportField("Federal\General\Basic Data", "General", "Foreign phone number - TP", Nothing, Nothing))
            TaxReturnImportFields.Add(New TaxReturnImportField("Federal\General\Basic Data", "General", "Virtual currency", Nothing, Nothing))

            ' These entries and the direct-deposit group below set the fourth argument and leave
            ' the fifth as Nothing. They qualify the fields beyond worksheet and section, so
            ' lookups that pass a matching subsection or grid value select them.
            TaxReturnImportFields.Add(New TaxReturnImportField("Federal\General\Basic Data", "Dependents", "First name", "Dependents", Nothing))
            TaxReturnImportFields.Add(New TaxReturnImportField("Federal\General\Basic Data", "Dependents", "Last name", "Dependents", Nothing))
            TaxReturnImportFields.Add(New TaxReturnImportField("Federal\General\Basic Data", "Dependents", "SSN", "Dependents", Nothing))
            TaxReturnImportFields.Add(New TaxReturnImportField("Federal\General\Basic Data", "Dependents", "Relationship", "Dependents", Nothing))
            TaxReturnImportFields.Add(New TaxReturnImportField("Federal\General\Basic Data", "Dependents", "Dependent option", "Dependents", Nothing))
            TaxReturnImportFields.Add(New TaxReturnImportField("Federal\General\Basic Data", "Dependents", "Date of birth", "Dependents", Nothing))

            TaxReturnImportFields.Add(New TaxReturnImportField("Federal\General\Basic Data", "Direct Deposit/Electronic Funds Withdrawal", "RTN", "Direct Deposit / Electronic Funds Withdrawal", Nothing))
            TaxReturnImportFields.Add(New TaxReturnImportField("Federal\General\Basic Data", "Direct Deposit/Electronic Funds Withdrawal", "DAN", "Direct Deposit / Electronic Funds Withdrawal", Nothing))
            TaxReturnImportFields.Add(New TaxReturnImportField("Federal\General\Basic Data", "Direct Deposit/Electronic Funds Withdrawal", "Type of account", "Direct Deposit / Electronic Funds Withdrawal", Nothing))

            ' The same field name appears under two section titles, so a section lookup by either
            ' title finds it.
            TaxReturnImportFields.Add(New TaxReturnImportField("Federal\General\Return Options", "Preparer Information - Overrides Office Manager", "Individual preparer code", Nothing, Nothing))
            TaxReturnImportFields.Add(New TaxReturnImportField("Federal\General\Return Options", "Preparer Information - Overrides Office Manager/RCS", "Individual preparer code", Nothing, Nothing))

            TaxReturnImportFields.Add(New TaxReturnImportField("Federal\General\Notes", "Federal and State Footnotes", "FS", Nothing, Nothing))
            ' Only this entry sets the fifth argument, which marks it apart from the plain "FS"
            ' entry in the same section.
            TaxReturnImportFields.Add(New TaxReturnImportField("Federal\General\Notes", "Federal and State Footnotes", "Footnote", Nothing, "Federal and State Footnotes"))

        End Sub

        ''' <summary>
        ''' Stores the caller's list reference, not a copy, so both sides see later changes. Passing
        ''' Nothing makes every later query throw when it calls Exists or Where.
        ''' </summary>
        Public Sub New(taxReturnImportFields As List(Of TaxReturnImportField))
            _TaxReturnImportFields = taxReturnImportFields
        End Sub

        ''' <summary>
        ''' True when at least one field belongs to the worksheet, whatever its section, subsection
        ''' or grid.
        ''' </summary>
        Public Function HasWorksheetTemplate(worksheet As String) As Boolean
            Return TaxReturnImportFields.Exists(Function(x) x.WorksheetName.Equals(worksheet))
        End Function

        Public Function IsWorksheetSectionTemplate(worksheet As String, worksheetSection As String) As Boolean
            Return TaxReturnImportFields.Exists(Function(x) x.WorksheetName.Equals(worksheet) AndAlso x.WorksheetSectionName.Equals(worksheetSection))
        End Function

        ''' <summary>
        ''' Unlike the grid and section methods, this one compares the subsection through
        ''' GeneralHelpers.ExactMatch rather than the "BLANK" substitution used below.
        ''' </summary>
        Public Function IsWorksheetSubSectionTemplate(worksheet As String, worksheetSection As String, worksheetSubSection As String) As Boolean
            Return TaxReturnImportFields.Exists(Function(x) x.WorksheetName.Equals(worksheet) AndAlso x.WorksheetSectionName.Equals(worksheetSection) AndAlso GeneralHelpers.ExactMatch(x.WorksheetSubSectionName, worksheetSubSection))
        End Function

        ''' <summary>
        ''' Nothing on either side of the subsection test is turned into "BLANK" before comparing.
        ''' For example, a field with no subsection queried with no subsection gives "BLANK" =
        ''' "BLANK" and matches, but the same field queried with "Dependents" does not. Fields
        ''' without a grid name are excluded before the grid name is compared.
        ''' </summary>
        Public Function IsGridTemplate(worksheet As String, worksheetSection As String, gridName As String, Optional worksheetSubSection As String = Nothing) As Boolean
            Return TaxReturnImportFields.Exists(Function(x) x.WorksheetName.Equals(worksheet) AndAlso x.WorksheetSectionName.Equals(worksheetSection) AndAlso If(x.WorksheetSubSectionName, "BLANK").Equals(If(worksheetSubSection, "BLANK")) AndAlso x.GridName IsNot Nothing AndAlso x.GridName?.Equals(gridName))
        End Function

        ''' <summary>
        ''' True when the worksheet has at least one field that has neither a subsection nor a grid
        ''' name, that is, a field addressed by section alone.
        ''' </summary>
        Public Function HasWorksheetSectionTemplate(worksheet As String) As Boolean
            Return TaxReturnImportFields.Exists(Function(x) x.WorksheetName.Equals(worksheet) AndAlso x.WorksheetSubSectionName Is Nothing AndAlso x.GridName Is Nothing)
        End Function

        ''' <summary>
        ''' Ignores section and grid, and is true if any field of the worksheet carries a subsection
        ''' name.
        ''' </summary>
        Public Function HasWorksheetSubSectionTemplate(worksheet As String) As Boolean
            Return TaxReturnImportFields.Exists(Function(x) x.WorksheetName.Equals(worksheet) AndAlso x.WorksheetSubSectionName IsNot Nothing)
        End Function

        ''' <summary>
        ''' Same filter as IsGridTemplate, but without a specific grid name. It asks whether the
        ''' section, narrowed by the optional subsection, has any grid field at all.
        ''' </summary>
        Public Function HasGridTemplate(worksheet As String, worksheetSection As String, Optional worksheetSubSection As String = Nothing) As Boolean
            Return TaxReturnImportFields.Exists(Function(x) x.WorksheetName.Equals(worksheet) AndAlso x.WorksheetSectionName.Equals(worksheetSection) AndAlso If(x.WorksheetSubSectionName, "BLANK").Equals(If(worksheetSubSection, "BLANK")) AndAlso x.GridName IsNot Nothing)
        End Function

        ''' <summary>
        ''' Returns a new list of every matching field, grid fields included, keeping catalogue
        ''' order. An unknown combination gives an empty list rather than Nothing. Omitting
        ''' worksheetSubSection returns only fields whose subsection is Nothing.
        ''' </summary>
        Public Function GetWorksheetSectionTemplate(worksheet As String, worksheetSection As String, Optional worksheetSubSection As String = Nothing) As List(Of TaxReturnImportField)
            Return TaxReturnImportFields.Where(Function(x) x.WorksheetName.Equals(worksheet) AndAlso x.WorksheetSectionName.Equals(worksheetSection) AndAlso If(x.WorksheetSubSectionName, "BLANK").Equals(If(worksheetSubSection, "BLANK"))).ToList
        End Function

        ''' <summary>
        ''' Returns a new list filtered like GetWorksheetSectionTemplate and then narrowed to one
        ''' grid name. It is empty when nothing matches.
        ''' </summary>
        Public Function GetGridTemplate(worksheet As String, worksheetSection As String, gridName As String, Optional worksheetSubSection As String = Nothing) As List(Of TaxReturnImportField)
            Return TaxReturnImportFields.Where(Function(x) x.WorksheetName.Equals(worksheet) AndAlso x.WorksheetSectionName.Equals(worksheetSection) AndAlso If(x.WorksheetSubSectionName, "BLANK").Equals(If(worksheetSubSection, "BLANK")) AndAlso x.GridName IsNot Nothing AndAlso x.GridName.Equals(gridName)).ToList
        End Function

    End Class

    ''' <summary>
    ''' Each constant's value is case-specific and cannot be derived from its constant name. For
    ''' example, WORKSHEET is "Worksheet" while WORKSHEETSECTION is "WorkSheetSection" with a
    ''' capital S, so change the values only together with whatever they are compared against.
    ''' </summary>
    Public Class TaxReturnImportTemplateField
        Public Const TAXRETURN As String = "TaxReturn"
        Public Const RETURNHEADER As String = "ReturnHeader"
        Public Const CLIENTID As String = "ClientID"
        Public Const TAXYEAR As String = "TaxYear"
        Public Const RETURNTYPE As String = "ReturnType"
        Public Const RETURNGROUPNAME As String = "ReturnGroupName"
        Public Const COUNTRY As String = "Country"
        Public Const OFFICENAME As String = "OfficeName"
        Public Const BUSINESSUNITNAME As String = "BusinessUnitName"
        Public Const CONFIGURATIONSET As String = "ConfigurationSet"
        Public Const RETURNVERSION As String = "ReturnVersion"
        Public Const EINORSSN As String = "EINorSSN"
        Public Const CONTROLNUMBER As String = "ControlNumber"
        Public Const VIEW As String = "View"
        Public Const WORKSHEET As String = "Worksheet"
        Public Const IDENTIFIER As String = "Identifier"
        Public Const CONTROLS As String = "Controls"
        Public Const ENTITY As String = "Entity"
        Public Const WORKSHEETSECTION As String = "WorkSheetSection"
        Public Const NAME As String = "Name"
        Public Const PAGENUMBER As String = "PageNumber"
        Public Const GRIDDATA As String = "GridData"
        Public Const DETAIL As String = "Detail"
        Public Const DESCRIPTION As String = "Description"
        Public Const FIELDDATA As String = "FieldData"
        Public Const VALUE As String = "Value"
        Public Const FIELDINDEX As String = "FieldIndex"
        Public Const ROWVALUE As String = "RowValue"
        Public Const ROW As String = "Row"
        Public Const LOCATION As String = "Location"
        Public Const FIELDHEADER As String = "FieldHeader"
        Public Const FIELDS As String = "Fields"
    End Class

End Namespace
