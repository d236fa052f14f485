' Immutable set of three flags: add mode, edit mode, and whether the project type is not
' multi-year. Values can be set only through the constructor, since the properties are read-only.
Imports TELRAREL.Common.Extensions
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Constants
Imports TELRAREL.Common.Structures

Namespace ClientPrice.Editor

   Public Structure State

      ''' <summary>
      ''' The default parameterless value of the structure leaves all three flags False.
      ''' </summary>
      Public Sub New(ByVal Add As Boolean,
                     ByVal Edit As Boolean,
                     ByVal ProjectTypeID_IsNotMultiYear As Boolean)
         _Add = Add
         _Edit = Edit
         _ProjectTypeID_IsNotMultiYear = ProjectTypeID_IsNotMultiYear
      End Sub

      Public ReadOnly Property Add As Boolean
      Public ReadOnly Property Edit As Boolean
      Public ReadOnly Property ProjectTypeID_IsNotMultiYear As Boolean

   End Structure

End Namespace
