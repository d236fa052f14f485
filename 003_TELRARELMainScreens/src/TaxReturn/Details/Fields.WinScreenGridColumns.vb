Namespace TaxReturn.Details
Partial Public Class Fields
    Implements RalnoRo.WinForms.Interfaces.IFields

    Friend Partial Structure TaxReturn_WinScreenGrid_Columns

        ''' <summary>
        ''' Every member is Shared, so each column is a single value for the whole process. All
        ''' grids that read these properties see the same GridColumn, and a variable of this
        ''' structure holds no columns of its own. The structure is Friend, so only this assembly
        ''' can reach these columns, even though each property is Public.
        ''' </summary>
        Public Shared Property IsHomeHistory As RalnoRo.WinForms.Controls.Grids.GridColumn
        ''' <summary>
        ''' Each of these auto-implemented Shared properties has one hidden backing field for the
        ''' whole process and starts as Nothing, so any grid code that reads a column before
        ''' something assigns it gets Nothing back rather than an empty column.
        ''' </summary>
        Public Shared Property IsHousehold As RalnoRo.WinForms.Controls.Grids.GridColumn
        ''' <summary>
        ''' Assigning any of these properties replaces the column for every reader at once, so a
        ''' grid that keeps its own reference to the old GridColumn will no longer match what later
        ''' reads return.
        ''' </summary>
        Public Shared Property IsHSAContribution As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsHSADistribution As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsIPPIN As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsIRAAccount As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsIRSConsent1 As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsIRSConsent2 As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsIRSStimulusPayment As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsISA As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsLastTaxFileYear As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsLifeInsurance As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsMaritalStatus As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsNationality As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsNonUSCapitalGainNonProperty As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsNonUSCompany As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsNonUSDividend As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsNonUSEmployerPension As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsNonUSEmployment As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsNonUSEmploymentIncome As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsNonUSEmploymentStockOption As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsNonUSFund As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsNonUSInterest As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsNonUSPartnership As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsNonUSPrivatePension As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsNonUSSelfEmployment As RalnoRo.WinForms.Controls.Grids.GridColumn
        ''' <summary>
        ''' The Is-columns from IsHomeHistory down to IsVirtualCurrency are in alphabetical order by
        ''' name (IsNonUSSelfEmployment, then IsNonUSSelfEmploymentExpense, then
        ''' IsNonUSSelfEmploymentVehicle), so a new Is-column belongs at its alphabetical place in
        ''' this list.
        ''' </summary>
        Public Shared Property IsNonUSSelfEmploymentExpense As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsNonUSSelfEmploymentVehicle As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsNonUSTaxPaid As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsNonUSTrust As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsNonUSUnemploymentBenefit As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsOtherInfo As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsPFIC As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsPFICSale As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsPropertyExpense As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsPropertyImprovement As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsPropertyIncome As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsQualifiedHealthPlan As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsResidentialAddress As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsSIPP As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsStart As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsStateFiling As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsStateFilingIdentity As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsTermsConsent As RalnoRo.WinForms.Controls.Grids.GridColumn
        ''' <summary>
        ''' The US columns repeat several of the non-US names with the NonUS part dropped, for
        ''' example IsNonUSDividend and IsUSDividend; each name is a separate property with its own
        ''' backing field, and setting one leaves its counterpart untouched.
        ''' </summary>
        Public Shared Property IsUSCapitalGainNonProperty As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsUSCharityContribution As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsUSDividend As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsUSEmploymentIncome As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsUSGovtPayment As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsUSInterest As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsUSPartnership As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsUSProperty As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsUSRetirement As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsUSSelfEmployment As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsUSSelfEmploymentExpense As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsUSSelfEmploymentVehicle As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsUSStudentLoan As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsUSTaxPaid As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsUSTravel As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsUSUnemploymentBenefit As RalnoRo.WinForms.Controls.Grids.GridColumn
        ''' <summary>
        ''' Because the structure is Partial, a new member name must differ from every member
        ''' already declared in the structure, whichever declaration it appears in.
        ''' </summary>
        Public Shared Property IsVirtualCurrency As RalnoRo.WinForms.Controls.Grids.GridColumn

        ''' <summary>
        ''' The ID columns are declared separately from the display columns below. Each holds a key
        ''' of the row's question, tax return, traffic light or screen rather than text shown to the
        ''' user.
        ''' </summary>
        Public Shared Property QuestionID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property TaxReturnID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property TrafficLightID As RalnoRo.WinForms.Controls.Grids.GridColumn
        ''' <summary>
        ''' The four ID columns also follow alphabetical order, from QuestionID to WinScreenID.
        ''' </summary>
        Public Shared Property WinScreenID As RalnoRo.WinForms.Controls.Grids.GridColumn

        ''' <summary>
        ''' Unlike the two groups above, the display columns from QuestionText to
        ''' EditTaxReturn_ClientButton are not in alphabetical order.
        ''' </summary>
        Public Shared Property QuestionText As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property Caption As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property QuestionStatusName As RalnoRo.WinForms.Controls.Grids.GridColumn
        ''' <summary>
        ''' IsFlagged is placed with the display columns rather than in the alphabetical Is list
        ''' above, where its name would otherwise put it before IsHomeHistory.
        ''' </summary>
        Public Shared Property IsFlagged As RalnoRo.WinForms.Controls.Grids.GridColumn
        ''' <summary>
        ''' This column has the same GridColumn type as every other member here, so nothing in this
        ''' declaration sets it apart from the data columns.
        ''' </summary>
        Public Shared Property EditTaxReturn_ClientButton As RalnoRo.WinForms.Controls.Grids.GridColumn

    End Structure

End Class
End Namespace
