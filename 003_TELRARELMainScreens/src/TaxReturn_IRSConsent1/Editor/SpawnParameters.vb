' Carries the tax return ID passed in when the editor is opened; RefreshControls copies it into
' Fields on the first refresh.
#Region "Usings"

Imports RalnoRo.WinForms.Interfaces

#End Region

Namespace TaxReturn_IRSConsent1.Editor

    Public Class SpawnParameters
        Implements ISpawnParameters

        Public Property HasSpawnCallValue As Boolean Implements ISpawnParameters.HasSpawnCallValue
        Public Property HasVisibleFilterSpawnCallValue As Boolean Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

        Private _TaxReturnID As Integer?

        ''' <summary>
        ''' Setting a non-Nothing ID sets HasSpawnCallValue; setting Nothing afterwards leaves the
        ''' flag True.
        ''' </summary>
        Public Property TaxReturnID As Integer?
            Get
                Return _TaxReturnID
            End Get
            Set(value As Integer?)
                _TaxReturnID = value
                If value IsNot Nothing Then HasSpawnCallValue = True
            End Set
        End Property

    End Class

End Namespace
