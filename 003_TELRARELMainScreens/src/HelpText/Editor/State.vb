' Immutable set of three screen flags (adding, editing, no file reference attached), fixed once by
' the constructor and readable through read-only properties.
Namespace HelpText.Editor

    Public Structure State

#Region "Declarations"

        Public ReadOnly Property Add As Boolean
        Public ReadOnly Property Edit As Boolean
        Public ReadOnly Property HasNoFileRefID As Boolean

#End Region

#Region "Methods - Public - Sub New"

        Public Sub New(Add As Boolean, Edit As Boolean, HasNoFileRefID As Boolean)

            _Add = Add
            _Edit = Edit
            _HasNoFileRefID = HasNoFileRefID

        End Sub

#End Region

    End Structure

End Namespace
