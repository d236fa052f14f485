' Carries an optional OfficeID plus the two flags that ISpawnParameters requires. The constructor
' starts all of them unset, and assigning an OfficeID that has a value sets HasSpawnCallValue.
Imports RalnoRo.WinForms.Interfaces

Namespace Office.Details


Public Class SpawnParameters
    Implements ISpawnParameters


#Region " Properties "

    Public Property HasSpawnCallValue As Boolean Implements ISpawnParameters.HasSpawnCallValue

    ''' <summary>
    ''' Nothing in this class sets this to True; only a caller can.
    ''' </summary>
    Public Property HasVisibleFilterSpawnCallValue As Boolean Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

#End Region


#Region " Constructor "

    Public Sub New()
        HasSpawnCallValue = False
        HasVisibleFilterSpawnCallValue = False
        _OfficeID = Nothing
    End Sub

#End Region


#Region " INTERFACE - ISpawnParameters "

    Private _OfficeID As Integer?
    Public Property OfficeID As Integer?
        Get
            Return _OfficeID
        End Get
        Set(ByVal value As Integer?)
            _OfficeID = value
            ' Assigning Nothing later leaves the flag True.
            If value.HasValue Then HasSpawnCallValue = True
        End Set
    End Property

#End Region


End Class


End Namespace
