Namespace Helpers
    ''' <summary>
    ''' Filter values that one list screen remembers for the next, for the life of the program
    ''' (e.g. the calendar year last chosen in a year filter).
    ''' </summary>
    Public Module FilterAutoPopulateHelper
        Public Property CalendarYear As Integer?
    End Module
End Namespace
