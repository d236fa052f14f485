Namespace ProjectQuality_AssessorPerformance.Details
''' <summary>
''' FilterPanel will now be a Pass Thru for the FilterPanel.Constituents.vb code.
''' Constituents will have its own CacheItems and IsValid function.  Same with Projects.
''' </summary>
''' <remarks>
''' FilterPanel will be given the job of passing the Decision back to the TAB so we 
''' can have a single point of control for when something changes we need to Update()
''' </remarks>
Module FILTER_PANEL_DATA

    ''' <summary>
    ''' Always returns True, so the filter panel never by itself marks data as stale.
    ''' </summary>
    Public Function IsValid(fields As Fields) As Boolean
        Return True
    End Function

End Module
End Namespace
