' Holds an immutable snapshot of eight flags for the editor: add or edit mode, three conditions on
' yes/no answers, nationality validity, final return status and whether the version number equals
' 1.
Namespace TaxReturn_FBARAsset.Editor
   Public Structure State

      Public ReadOnly Property Add As Boolean
      Public ReadOnly Property Edit As Boolean
      Public ReadOnly Property FBARAssetYNAnswerID_IsNotYes As Boolean
      Public ReadOnly Property FBARFiledYNAnswerID_IsNotNo As Boolean
      Public ReadOnly Property ForeignAccountYNAnswerID_IsNotYes As Boolean
      Public ReadOnly Property IsNotValidNationality As Boolean
      Public ReadOnly Property TaxReturnStatusID_IsFinal As Boolean
      Public ReadOnly Property VersionNoEquals1 As Boolean

      ''' <summary>
      ''' Every flag is fixed here and the properties are read-only, so a changed condition requires
      ''' building a new State value.
      ''' </summary>
      Sub New(ByVal Add As Boolean, ByVal Edit As Boolean, ByVal FBARAssetYNAnswerID_IsNotYes As Boolean, ByVal FBARFiledYNAnswerID_IsNotNo As Boolean, ByVal ForeignAccountYNAnswerID_IsNotYes As Boolean, ByVal IsNotValidNationality As Boolean, ByVal TaxReturnStatusID_IsFinal As Boolean, ByVal VersionNoEquals1 As Boolean)
         Me.Add = Add
         Me.Edit = Edit
         Me.FBARAssetYNAnswerID_IsNotYes = FBARAssetYNAnswerID_IsNotYes
         Me.FBARFiledYNAnswerID_IsNotNo = FBARFiledYNAnswerID_IsNotNo
         Me.ForeignAccountYNAnswerID_IsNotYes = ForeignAccountYNAnswerID_IsNotYes
         Me.IsNotValidNationality = IsNotValidNationality
         Me.TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal
         Me.VersionNoEquals1 = VersionNoEquals1
      End Sub
   End Structure
End Namespace
