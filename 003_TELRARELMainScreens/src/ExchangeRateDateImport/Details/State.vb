' Holds a read-only snapshot of which import data sets are empty, and each flag can be set only
' through the constructor. The combined valid-or-invalid flag is passed in, not computed from the
' other two.
Namespace ExchangeRateDateImport.Details

    'Structure to hold state information for the screen
    Public Structure State


        ' Unit Item State
        Public ReadOnly Property HasNoExchangeRateDateImport As Boolean

        ' Validation Warning State
        Public ReadOnly Property HasNoInvalidImport As Boolean
        Public ReadOnly Property HasNoValidImport As Boolean
        Public ReadOnly Property HasNoValidImportOrInvalidImport As Boolean


        ''' <summary>
        ''' The four Booleans are positional and follow the order of the properties, so two swapped
        ''' arguments would still compile.
        ''' </summary>
        Public Sub New(ByVal HasNoExchangeRateDateImport As Boolean, _
                ByVal HasNoInvalidImport As Boolean, _
                ByVal HasNoValidImport As Boolean, _
                ByVal HasNoValidImportOrInvalidImport As Boolean)


            ' Units
            Me.HasNoExchangeRateDateImport = HasNoExchangeRateDateImport

            ' Validation Warnings
            Me.HasNoInvalidImport = HasNoInvalidImport
            Me.HasNoValidImport = HasNoValidImport
            Me.HasNoValidImportOrInvalidImport = HasNoValidImportOrInvalidImport
        End Sub


    End Structure

End Namespace
