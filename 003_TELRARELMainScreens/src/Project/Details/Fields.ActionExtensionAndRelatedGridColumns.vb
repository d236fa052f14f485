' These three Friend structures act as name tables for the columns of three grids: one for project
' actions, one for client extension types and one for related projects that are not parents. Each
' member is a Shared auto-implemented GridColumn property. So it holds one value for the whole
' application rather than one per structure instance, and it reads Nothing until some code assigns
' it. The structures carry no instance data and no methods. Code reads a column through its
' structure and member name, such as ProjectActionGrid_Columns.DeleteButton. All three structures
' begin with the same six status and error columns, followed by the grid's own data, separator and
' button columns.
Imports RalnoRo.WinForms.Controls.Grids
Imports TELRAREL.Common

Namespace Project.Details
    Partial Public Class Fields
        Implements RalnoRo.WinForms.Interfaces.IFields


#Region " ACTION ADMIN GRID COLUMN INDICES "

        ''' <summary>
        ''' Every member is Shared, so a ProjectActionGrid_Columns value holds no column data of its
        ''' own, and the properties are reached through the type name.
        ''' </summary>
        Friend Structure ProjectActionGrid_Columns
            ''' <summary>
            ''' These six status and error columns appear under the same names and in the same order
            ''' in all three structures. Code that handles validity, change, deletion and error
            ''' state can therefore use the same member names for each grid.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn
            Public Shared Property AssignToUID As GridColumn
            Public Shared Property ProjectActionID As GridColumn
            Public Shared Property ProjectID As GridColumn
            Public Shared Property WorkflowTypeName As GridColumn
            Public Shared Property WorkflowActionName As GridColumn
            Public Shared Property AssignToWorkflowStatusName As GridColumn
            Public Shared Property AssignToTeamRoleName As GridColumn
            Public Shared Property AssignToUserDisplayName As GridColumn
            Public Shared Property AddedText As GridColumn
            Public Shared Property PostSeparator111745 As GridColumn
            Public Shared Property IsInHouse As GridColumn
            Public Shared Property PostSeparator113171 As GridColumn
            Public Shared Property InHouseDays As GridColumn
            Public Shared Property DurationDays As GridColumn
            Public Shared Property ViewProjectEfficiencyButton As GridColumn
            Public Shared Property DeleteButton As GridColumn
        End Structure

#End Region

#Region " CLIENT EXTENSION ADMIN GRID COLUMN INDICES "

        ''' <summary>
        ''' Holds the columns of the client extension type grid. Like the other two structures, its
        ''' only members are Shared GridColumn properties.
        ''' </summary>
        Friend Structure ClientExtensionTypeGrid_Columns
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn
            Public Shared Property ClientExtensionTypeID As GridColumn
            Public Shared Property FilterProjectID As GridColumn
            Public Shared Property TrafficLightID As GridColumn
            Public Shared Property ClientName As GridColumn
            Public Shared Property TaxYear As GridColumn
            Public Shared Property TaxAuthorityName As GridColumn
            Public Shared Property ProjectTypeCode As GridColumn
            Public Shared Property PreSeparator112625 As GridColumn
            Public Shared Property ExtensionTypeName As GridColumn
            Public Shared Property ExtensionDate As GridColumn
            Public Shared Property ExtensionStatusName As GridColumn
            Public Shared Property EditClientExtensionTypeButton As GridColumn
        End Structure

#End Region

#Region " PROJECT FORM - NON-PARENT RELATED PROJECTS GRID COLUMN INDICES "

        Partial Friend Structure Project_RelatedGrid_Columns
            ''' <summary>
            ''' This structure is declared Partial, so other Partial Structure declarations with the
            ''' same name in this namespace and class can add to its member list.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn
            Public Shared Property ClientID As GridColumn
            Public Shared Property FilterProjectID As GridColumn
            Public Shared Property ProjectID As GridColumn
            Public Shared Property TrafficLightID As GridColumn
            Public Shared Property TaxYearText As GridColumn
            Public Shared Property TaxAuthorityName As GridColumn
            Public Shared Property ProjectTypeCode As GridColumn
            Public Shared Property ChildProjectCount As GridColumn
            Public Shared Property ProjectName As GridColumn
            Public Shared Property CompletedDate As GridColumn
            Public Shared Property FrontloaderUserDisplayName As GridColumn
            Public Shared Property PreparerUserDisplayName As GridColumn
            Public Shared Property ReviewerUserDisplayName As GridColumn
            Public Shared Property SignerUserDisplayName As GridColumn
            Public Shared Property ParentProjectFullName As GridColumn
            Public Shared Property PreSeparator113501 As GridColumn
        End Structure

#End Region

    End Class

End Namespace
