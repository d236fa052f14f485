' Carries the keys that open the tax payment editor for a given payment or return. Setting either
' ID to a value turns HasSpawnCallValue on. Setting an ID back to Nothing does not clear the flag,
' so once True it stays True for that instance. HasVisibleFilterSpawnCallValue is only set to
' False here.
Imports RalnoRo.WinForms.Interfaces

Namespace TaxPayment_IRS.Editor

    Public Class SpawnParameters
        Implements ISpawnParameters

        Private _TaxPaymentID As Integer?
        Private _TaxReturnID As Integer?

        Public Sub New()
            HasSpawnCallValue = False
            HasVisibleFilterSpawnCallValue = False
            ' The constructor writes the backing fields directly rather than through the setters,
            ' so both flags stay False.
            _TaxPaymentID = Nothing
            _TaxReturnID = Nothing
        End Sub

        Public Property HasSpawnCallValue As Boolean Implements ISpawnParameters.HasSpawnCallValue
        Public Property HasVisibleFilterSpawnCallValue As Boolean Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

        '(Name, Description, Key,PrimarySrchFld): ("TaxPaymentID", "TaxPayment", "Y", "Y")
        Public Property TaxPaymentID As Integer?
            Get
                Return _TaxPaymentID
            End Get
            Set(ByVal value As Integer?)
                _TaxPaymentID = value
                ' Only a non-null value raises the flag. For example, setting TaxPaymentID to 5
                ' makes HasSpawnCallValue True, and setting it to Nothing afterwards leaves it
                ' True.
                If value.HasValue Then
                    HasSpawnCallValue = True
                End If
            End Set
        End Property

        '(Name, Description, Key): ("TaxReturnID", "TaxReturn", "Y")
        Public Property TaxReturnID As Integer?
            Get
                Return _TaxReturnID
            End Get
            Set(ByVal value As Integer?)
                _TaxReturnID = value
                ' The same rule applies to TaxReturnID: either key alone marks the parameters as
                ' carrying a spawn value.
                If value.HasValue Then
                    HasSpawnCallValue = True
                End If
            End Set
        End Property

    End Class

End Namespace
