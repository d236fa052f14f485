' Holds the optional payment and return identifiers that can be passed to this editor when it is
' opened. It also keeps flags that say whether any such value was supplied. Setting either
' identifier to a value other than Nothing switches HasSpawnCallValue on.
Namespace TaxPayment_NonUS.Editor

    Public Class SpawnParameters
        Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

        Public Sub New()
        End Sub

#Region "Properties"
        Public Property HasSpawnCallValue As Boolean = False _
            Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue

        Public Property HasVisibleFilterSpawnCallValue As Boolean = False _
            Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue
#End Region

#Region "Parameters"
        Private _TaxPaymentID As Integer? = Nothing
        Public Property TaxPaymentID As Integer?
            Get
                Return _TaxPaymentID
            End Get
            Set(value As Integer?)
                _TaxPaymentID = value
                ' Only a non-Nothing value raises the flag. Assigning Nothing later clears the
                ' field but leaves HasSpawnCallValue True, so the flag records that an ID was
                ' supplied at some point.
                If value IsNot Nothing Then
                    HasSpawnCallValue = True
                End If
            End Set
        End Property

        Private _TaxReturnID As Integer? = Nothing
        Public Property TaxReturnID As Integer?
            Get
                Return _TaxReturnID
            End Get
            Set(value As Integer?)
                _TaxReturnID = value
                ' Same rule as TaxPaymentID: supplying either ID alone is enough to mark a spawn
                ' value.
                If value IsNot Nothing Then
                    HasSpawnCallValue = True
                End If
            End Set
        End Property

#End Region

    End Class

End Namespace
