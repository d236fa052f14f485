' Holds named slots for the grid columns of the Fields screen, grouped into two nested structures,
' one per grid. Every slot is a Shared auto-property of type GridColumn. Each therefore starts as
' Nothing and holds one column object for the whole application, not one per Fields instance. Code
' that builds a grid must assign these slots before anything reads a column through them.
Imports RalnoRo.WinForms.ClassExtensions
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Interfaces

Namespace TaxReturn.Details
    Partial Public Class Fields
        Implements IFields

        Partial Friend Structure TaxReturn_WinScreenGrid_Columns

            ''' <summary>
            ''' These six status and error slots appear again in the complexity structure. They are
            ''' separate Shared properties, so setting one here leaves its namesake there as
            ''' Nothing.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn

            'Fields Column Definitions
            Public Shared Property IsAdvanceChildTaxCredit As GridColumn
            ''' <summary>
            ''' Each Is-prefixed slot holds exactly one column. Because the value is shared, a
            ''' second grid that assigns the same slot replaces the column the first grid stored.
            ''' </summary>
            Public Shared Property IsAlimonyPaid As GridColumn
            Public Shared Property IsAlimonyReceived As GridColumn
            Public Shared Property IsBankAccount As GridColumn
            Public Shared Property IsBFR As GridColumn
            Public Shared Property IsCapitalGainProperty As GridColumn
            Public Shared Property IsCapitalGainPropertyImprovement As GridColumn
            Public Shared Property IsCapitalGainPropertyRentalPeriod As GridColumn
            Public Shared Property IsClient As GridColumn
            Public Shared Property IsCorrespondenceAddress As GridColumn
            Public Shared Property IsDateLeftUS As GridColumn
            Public Shared Property IsDependent As GridColumn
            Public Shared Property IsDependentExpense As GridColumn
            Public Shared Property IsEducationExpense As GridColumn
            Public Shared Property IsExpenses As GridColumn
            Public Shared Property IsFATCAAsset As GridColumn
            Public Shared Property IsFBAR As GridColumn
            Public Shared Property IsFBARAsset As GridColumn
            Public Shared Property IsFEIE As GridColumn
            Public Shared Property IsFEIEExpense As GridColumn
            Public Shared Property IsGift As GridColumn
            Public Shared Property IsHealth As GridColumn

            'Table Column Definitions

        End Structure

        Friend Structure TaxReturnComplexityGrid_Columns

            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn

            Public Shared Property TaxReturnComplexityID As GridColumn
            Public Shared Property TaxReturnID As GridColumn

            ''' <summary>
            ''' These four slots hold the columns that show complexity data. Like every slot here,
            ''' they stay Nothing until something assigns them.
            ''' </summary>
            Public Shared Property ProjectComplexityTypeName As GridColumn
            Public Shared Property ComplexityValue As GridColumn
            Public Shared Property CalcProjectComplexityName As GridColumn
            Public Shared Property OverrideProjectComplexityID As GridColumn

        End Structure

    End Class

End Namespace
