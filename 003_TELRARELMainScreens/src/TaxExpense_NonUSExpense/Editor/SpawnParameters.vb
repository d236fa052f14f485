Imports RalnoRo.WinForms.Interfaces
Namespace TaxExpense_NonUSExpense.Editor
	''' <summary>
	''' SpawnParameters Used as the main signal to pass spawn call values to the FormControl onInit interface.
    ''' NOTICE: Do not delete this class. It is the callable main method by forms that activate the modules pop-up screen. The Fields module is a formatted property loading system to help streamline screen development.
	''' </summary>
	Public Class SpawnParameters
		Implements ISpawnParameters

        Public Sub New()
            ' Both flags start False. Only a later non-null TaxExpenseID or TaxReturnID raises
            ' HasSpawnCallValue. Nothing in this class ever changes
            ' HasVisibleFilterSpawnCallValue.
            Me.HasSpawnCallValue = False
            Me.HasVisibleFilterSpawnCallValue = False
        End Sub

        ''' <summary>
        ''' Global Editor property that asserts there is a spawn call value to match
        ''' </summary>
        ''' <returns></returns>
        Public Property HasSpawnCallValue As Boolean Implements ISpawnParameters.HasSpawnCallValue

        ''' <summary>
        ''' Global Editor property that asserts if a spawn value is might not match current SCREENDATA.CACHE.Dataset
        ''' </summary>
        ''' <returns></returns>
        Public Property HasVisibleFilterSpawnCallValue As Boolean Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

        ''' <summary>
        ''' Global Editor property to match the current filter value to spawn call TaxExpenseID
        ''' </summary>
        Private _TaxExpenseID As Int32? = Nothing
        Public Property TaxExpenseID As Int32?
            Get
                Return _TaxExpenseID
            End Get
            Set(value As Int32?)
                _TaxExpenseID = value
                ' The flag is sticky. Setting the ID back to Nothing does not clear it, so once
                ' any ID has been given it stays True.
                If value.HasValue Then Me.HasSpawnCallValue = True
            End Set
        End Property
        ''' <summary>
        ''' Global Editor property to match the current filter value to spawn call TaxReturnID
        ''' </summary>
        Private _TaxReturnID As Int32? = Nothing
        Public Property TaxReturnID As Int32?
            Get
                Return _TaxReturnID
            End Get
            Set(value As Int32?)
                _TaxReturnID = value
                ' Either ID alone is enough to raise HasSpawnCallValue. Both may be set
                ' independently.
                If value.HasValue Then Me.HasSpawnCallValue = True
            End Set
        End Property

    End Class
End Namespace
