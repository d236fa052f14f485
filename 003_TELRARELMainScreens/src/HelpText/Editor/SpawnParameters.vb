' Carries the values handed to the help-text editor when it is opened from elsewhere.
' HasSpawnCallValue tells the receiver whether any value was supplied. Each property setter stores
' its value and raises that flag when given a non-Nothing value (for IsActive, only when True).
' The flag is never lowered by these setters, and HasVisibleFilterSpawnCallValue is not changed by
' any code here.
Option Strict On
Option Explicit On
Option Infer Off

Namespace HelpText.Editor
	Public Class SpawnParameters
		Implements RalnoRo.WinForms.Interfaces.ISpawnParameters
		Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
		Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue
		Private _CaptionID As Integer? = Nothing
		Private _ColumnFullName As String = Nothing
		Private _ColumnName As String = Nothing
        Private _HelpTextID As Integer? = Nothing
        ''' <summary>
        ''' Starts as False rather than Nothing, so IsActive reads False even when never set.
        ''' </summary>
        Private _IsActive As Boolean? = False
		Public Property CaptionID As Integer?
			Get
				Return _CaptionID
			End Get
			Set(ByVal value As Integer?)
				_CaptionID = value
				' The flag only goes one way. Setting CaptionID to 5 and then to Nothing still
				' leaves HasSpawnCallValue True.
				If (value IsNot Nothing) Then
					HasSpawnCallValue = True
				End If
			End Set
		End Property
		Public Property ColumnFullName As String
			Get
				Return _ColumnFullName
			End Get
			Set(ByVal value As String)
				_ColumnFullName = value
				If (value IsNot Nothing) Then
					HasSpawnCallValue = True
				End If
			End Set
		End Property
		Public Property ColumnName As String
			Get
				Return _ColumnName
			End Get
			Set(ByVal value As String)
				_ColumnName = value
				If (value IsNot Nothing) Then
					HasSpawnCallValue = True
				End If
			End Set
		End Property
        Public Property HelpTextID As Integer?
            Get
                Return _HelpTextID
            End Get
            Set(ByVal value As Integer?)
                _HelpTextID = value
                If (value IsNot Nothing) Then
                    HasSpawnCallValue = True
                End If
            End Set
        End Property
        Public Property IsActive As Boolean?
            Get
                Return _IsActive
            End Get
            Set(ByVal value As Boolean?)
                _IsActive = value
                If (value IsNot Nothing) Then
                    ' Case True matches only a True value. Assigning IsActive = False stores False
                    ' but leaves HasSpawnCallValue unchanged, so False alone does not count as a
                    ' spawn value.
                    Select Case value
                        Case True
                            HasSpawnCallValue = True
                    End Select
                End If
            End Set
        End Property
    End Class
End Namespace
