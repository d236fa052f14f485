Namespace ClientExtensionType.Editor
''' <summary>
''' SpawnParameters object allows automatic processing of spawn call variables. Define the new variables here,
''' and the class will automatically parse the call variables from the spawn call. When the spawn call sequence is
''' prepared correctly, any variables defined here will be populated and become available to the screen.
'''
''' To use the class in your code:
'''     Define a public variable;   Public SpawnParams As New SpawnParameters
'''     Reference your parameters:  SpawnParams.ClientID (intellisence will provide property options when typing)
'''
''' Note: if it is a required parameter for the Screen to process, add "Required: {name} " param to the property notes to meet Class expectations.
''' Note: also include information for the SpawnParameter in notes in case something is missing. 
''' </summary>
''' <remarks></remarks>
Public Class SpawnParameters
    Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

#Region "Class Methods - Do Not Change"

    Public Sub New()
        'DO NOT EDIT - Default property values
        HasSpawnCallValue = False
        HasVisibleFilterSpawnCallValue = False 'VisibleFilter Spawn Call Value
        _ClientExtensionTypeID = Nothing
        _ClientID = Nothing
        _FilterProjectTypeID = Nothing
        _TaxYear = Nothing


    End Sub

#Region "Class Properties - Do Not Change"
    'DO NOT EDIT
    Public Property HasSpawnCallValue As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
    'DO NOT EDIT
    Public Property HasVisibleFilterSpawnCallValue As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

#End Region

#End Region

    'BEGIN: PARAMETER ===
    ' Important: Match the ParameterName case value as defined in the application AppScreenActionParameter field value. Suggest to use calls parameter names as used in application if a convention does not exist. Please use
    'parameter names of the same number and case as the required screens. 
#Region "Spawn Call Properties"
    Private _ClientExtensionTypeID As System.Nullable(Of Int32)
    Public Property ClientExtensionTypeID As System.Nullable(Of Int32)
        Get
            Return _ClientExtensionTypeID
        End Get
        Set(value As System.Nullable(Of Int32))
            _ClientExtensionTypeID = value
            If value IsNot Nothing Then HasSpawnCallValue = True
        End Set
    End Property

    Private _ClientID As System.Nullable(Of Int32)
    Public Property ClientID As System.Nullable(Of Int32)
        Get
            Return _ClientID
        End Get
        Set(value As System.Nullable(Of Int32))
            _ClientID = value
            If value IsNot Nothing Then HasSpawnCallValue = True
        End Set
    End Property

    Private _FilterProjectTypeID As System.Nullable(Of Int32)
    Public Property FilterProjectTypeID As System.Nullable(Of Int32)
        Get
            Return _FilterProjectTypeID
        End Get
        Set(value As System.Nullable(Of Int32))
            _FilterProjectTypeID = value
            If value IsNot Nothing Then HasSpawnCallValue = True
        End Set
    End Property

    Private _TaxYear As System.Nullable(Of Int32)
    Public Property TaxYear As System.Nullable(Of Int32)
        Get
            Return _TaxYear
        End Get
        Set(value As System.Nullable(Of Int32))
            _TaxYear = value
            If value IsNot Nothing Then HasSpawnCallValue = True
        End Set
    End Property
#End Region
    'END: PARAMETER ===

End Class
End Namespace
