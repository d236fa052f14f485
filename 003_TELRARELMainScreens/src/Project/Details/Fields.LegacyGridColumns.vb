' Declares the columns of the legacy project grid as shared GridColumn properties on a nested
' structure inside the Fields class, which implements the library's IFields interface.
Imports RalnoRo.WinForms.Controls.Grids

Namespace Project.Details
Partial Public Class Fields

    Implements RalnoRo.WinForms.Interfaces.IFields

    Partial Friend Structure LegacyProjectGrid_Columns

        ''' <summary>
        ''' Every column is Shared, so all code sees one set of column objects, and each stays
        ''' Nothing until other code assigns it; instances of the structure carry no state of their
        ''' own.
        ''' </summary>
        Public Shared Property ProjectID As GridColumn
        Public Shared Property TaxYearText As GridColumn
        Public Shared Property TaxAuthorityName As GridColumn
        Public Shared Property ProjectTypeCode As GridColumn
        Public Shared Property ProjectName As GridColumn
        Public Shared Property OfficeName As GridColumn
        Public Shared Property TaxContactUserDisplayName As GridColumn
        Public Shared Property AdminUserDisplayName As GridColumn
        Public Shared Property FrontloaderUserDisplayName As GridColumn
        Public Shared Property PreparerUserDisplayName As GridColumn
        Public Shared Property ReviewerUserDisplayName As GridColumn
        Public Shared Property SignerUserDisplayName As GridColumn
        Public Shared Property ProjectComplexityName As GridColumn
        Public Shared Property HasProject As GridColumn
        Public Shared Property EditProjectButton As GridColumn

    End Structure

End Class
End Namespace
