' Bundles three read-only Boolean flags that can be set only through the constructor; a default
' State has all three False.
Imports TELRAREL.Common.Constants

Namespace ProjectAction.Editor
    Public Structure State

#Region "Constructor"
        Public ReadOnly Property Add As Boolean
        Public ReadOnly Property Edit As Boolean
        Public ReadOnly Property IsNotOverrideAddedBy As Boolean

        Public Sub New(Add As Boolean, Edit As Boolean, IsNotOverrideAddedBy As Boolean)

            _Add = Add
            _Edit = Edit
            _IsNotOverrideAddedBy = IsNotOverrideAddedBy

        End Sub
#End Region

    End Structure

End Namespace
