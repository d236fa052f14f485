' An immutable pair of flags saying whether the editor is adding a new team leave blackout or
' editing a stored one; BusinessLogic.GetState always sets exactly one of them.
Namespace TeamLeaveBlackout.Editor
    Public Structure State

        Private _Add As Boolean
        Private _Edit As Boolean

        Public Sub New(Add As Boolean, Edit As Boolean)
            _Add = Add
            _Edit = Edit
        End Sub

        Public ReadOnly Property Add As Boolean 
            Get 
                Return _Add
            End Get
        End Property 

        Public ReadOnly Property Edit As Boolean 
            Get 
                Return _Edit
            End Get
        End Property 

    End Structure
End Namespace
