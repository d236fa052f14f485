' Holds six read-only flags that describe the editor's mode and the record's conditions, each set
' once by the constructor.
Namespace TaxReturn_OtherInfo.Editor

    Public Structure State

#Region " Properties "

        Public ReadOnly Property Add As Boolean

        Public ReadOnly Property Edit As Boolean

        Public ReadOnly Property IsNotValidNationality As Boolean

        Public ReadOnly Property OtherInfoYNAnswerID_IsNotYes As Boolean

        Public ReadOnly Property TaxReturnStatusID_IsFinal As Boolean

        Public ReadOnly Property VersionNoEquals1 As Boolean

#End Region

#Region " Sub New "

        ''' <summary>
        ''' Values are taken in the same order as the properties; being a Structure, each State is
        ''' copied by value when passed.
        ''' </summary>
        Public Sub New(Add As Boolean, Edit As Boolean, IsNotValidNationality As Boolean, OtherInfoYNAnswerID_IsNotYes As Boolean, TaxReturnStatusID_IsFinal As Boolean, VersionNoEquals1 As Boolean)
            Me.Add = Add
            Me.Edit = Edit
            Me.IsNotValidNationality = IsNotValidNationality
            Me.OtherInfoYNAnswerID_IsNotYes = OtherInfoYNAnswerID_IsNotYes
            Me.TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal
            Me.VersionNoEquals1 = VersionNoEquals1

        End Sub

#End Region

    End Structure

End Namespace
