Namespace TaxPayment_USState.Editor
''' <summary>
''' Carries the IDs handed to the editor when it is spawned.
''' </summary>
Public Class SpawnParameters
	Implements RalnoRo.WinForms.Interfaces.ISpawnParameters
	''' <summary>
	''' This becomes True once either ID is set to a value. The setters never set it back to False,
	''' so a later assignment of Nothing still leaves it True.
	''' </summary>
	Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
	Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue
	
	Public Property TaxPaymentID As Integer?
	    Get
	        Return _TaxPaymentID
	    End Get
	    Set(value As Integer?)
	        _TaxPaymentID = value
	        If value Is Nothing = False Then
	            'we weren't assigned nothing explicitly
	            '   since the 'set' of _HasSpawnCallValue is implied by assigning null implicitly or by not calling at all,
	            '   explicit calls to this property set MUST set the _HasSpawnCallValue to true manually
	            HasSpawnCallValue = True
	        End If
	    End Set
	End Property
	Private _TaxPaymentID As Integer? = Nothing
	
	Public Property TaxReturnID As Integer?
	    Get
	        Return _TaxReturnID
	    End Get
	    Set(value As Integer?)
	        _TaxReturnID = value
	        If value Is Nothing = False Then
	            'we weren't assigned nothing explicitly
	            '   since the 'set' of _HasSpawnCallValue is implied by assigning null implicitly or by not calling at all,
	            '   explicit calls to this property set MUST set the _HasSpawnCallValue to true manually
	            HasSpawnCallValue = True
	        End If
	    End Set
	End Property
	Private _TaxReturnID As Integer? = Nothing
	
End Class
End Namespace
