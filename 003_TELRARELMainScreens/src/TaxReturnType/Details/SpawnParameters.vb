' Carries the values passed in when the tax return type details screen is opened: two tab flags
' and a tax return type ID for each child grid. Each setter stores its value and then raises flags
' as a side effect. HasSpawnCallValue becomes True once either tab flag is set to True or either
' ID is given. HasVisibleFilterSpawnCallValue becomes True only when an ID is given. None of the
' setters ever set a flag back to False, so clearing a value later leaves the flags raised.
Imports System.ComponentModel
Imports RalnoRo.WinForms.Interfaces
Namespace TaxReturnType.Details
Public Class SpawnParameters
    Implements ISpawnParameters

    ''' <summary>
    ''' Hidden from property grids; the setters below only ever set this to True.
    ''' </summary>
    <Browsable(False)>
    Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue

    <Browsable(False)>
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue


    Private _IsTaxReturnTypeIncomeTypeTab As Boolean? = False
    Public Property IsTaxReturnTypeIncomeTypeTab As Boolean?
        Get
            Return _IsTaxReturnTypeIncomeTypeTab
        End Get
        Set (value As Boolean?)
            _IsTaxReturnTypeIncomeTypeTab = value
            If value.HasValue Then
                ' A value of Nothing or False is stored but leaves the flag alone, so setting True
                ' and then False still leaves HasSpawnCallValue True.
                If value Then
                    HasSpawnCallValue = True
                End If
            End If
        End Set
    End Property


    Private _IsTaxReturnTypeTaxPeriodTab As Boolean? = False
    Public Property IsTaxReturnTypeTaxPeriodTab As Boolean?
        Get
            Return _IsTaxReturnTypeTaxPeriodTab
        End Get
        Set (value As Boolean?)
            _IsTaxReturnTypeTaxPeriodTab = value
            If value.HasValue Then
                If value Then
                    HasSpawnCallValue = True
                End If
            End If
        End Set
    End Property

    Private _TaxReturnTypeIncomeType_TaxReturnTypeID As Integer?
    Public Property TaxReturnTypeIncomeType_TaxReturnTypeID As Integer?
        Get
            Return _TaxReturnTypeIncomeType_TaxReturnTypeID
        End Get
        Set (Value As Integer?)
            _TaxReturnTypeIncomeType_TaxReturnTypeID = Value
            ' Any ID, including 0, raises both flags; only Nothing leaves them as they were.
            If Value.HasValue Then
                HasSpawnCallValue = True
            End If
            If Value.HasValue Then
                HasVisibleFilterSpawnCallValue = True
            End If
        End Set

    End Property

    Private _TaxReturnTypeTaxPeriod_TaxReturnTypeID As Integer?
    Public Property TaxReturnTypeTaxPeriod_TaxReturnTypeID As Integer?
        Get
            Return _TaxReturnTypeTaxPeriod_TaxReturnTypeID
        End Get
        Set (Value As Integer?)
            _TaxReturnTypeTaxPeriod_TaxReturnTypeID = Value
            If Value.HasValue Then
                HasSpawnCallValue = True
            End If
            If Value.HasValue Then
                HasVisibleFilterSpawnCallValue = True
            End If
        End Set

    End Property

End Class
End Namespace
