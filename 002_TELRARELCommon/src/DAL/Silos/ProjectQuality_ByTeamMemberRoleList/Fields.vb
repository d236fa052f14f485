Namespace DAL.Silos.ProjectQuality_ByTeamMemberRoleList
    ''' <summary>
    ''' Column names of the procedure's result set. They must match the returned columns exactly,
    ''' because ApplyLinq reads TEAMMEMBERUID by this name and a mismatch fails when rows are
    ''' filtered.
    ''' </summary>
    Public Module Fields
        ''' <summary>
        ''' Holds the names of the result set's columns as module-level read-only strings, and each
        ''' value is spelled exactly like its own field name. Because they are ReadOnly and not
        ''' Const, code in other assemblies reads these values at run time instead of having them
        ''' copied in at compile time, so a change here takes effect without rebuilding those
        ''' callers.
        ''' </summary>
        Public ReadOnly AVERAGECOMMSQUALITYRATING As String = "AVERAGECOMMSQUALITYRATING"
        Public ReadOnly AVERAGEPAPERQUALITYRATING As String = "AVERAGEPAPERQUALITYRATING"
        Public ReadOnly AVERAGEPEERGROUPCOMMSQUALITYRATING As String = "AVERAGEPEERGROUPCOMMSQUALITYRATING"
        Public ReadOnly AVERAGEPEERGROUPPAPERQUALITYRATING As String = "AVERAGEPEERGROUPPAPERQUALITYRATING"
        Public ReadOnly AVERAGEPEERGROUPWORKQUALITYRATING As String = "AVERAGEPEERGROUPWORKQUALITYRATING"
        Public ReadOnly AVERAGEWORKQUALITYRATING As String = "AVERAGEWORKQUALITYRATING"
        Public ReadOnly JOBTITLEGROUPID As String = "JOBTITLEGROUPID"
        Public ReadOnly JOBTITLEGROUPNAME As String = "JOBTITLEGROUPNAME"
        Public ReadOnly PARENTUSERGROUPID As String = "PARENTUSERGROUPID"
        Public ReadOnly PARENTUSERGROUPNAME As String = "PARENTUSERGROUPNAME"
        Public ReadOnly TEAMMEMBERUID As String = "TEAMMEMBERUID"
        Public ReadOnly TEAMMEMBERUSERDISPLAYNAME As String = "TEAMMEMBERUSERDISPLAYNAME"
        ''' <summary>
        ''' The fields from here on sit outside the alphabetical block above; their place in the
        ''' module changes nothing, because each value is reached through its field name alone.
        ''' </summary>
        Public ReadOnly LOCATIONID As String = "LOCATIONID"
        Public ReadOnly LOCATIONNAME As String = "LOCATIONNAME"
        Public ReadOnly JOBTITLENAME As String = "JOBTITLENAME"
        Public ReadOnly AVERAGEPEERGROUPQUALITYRATING As String = "AVERAGEPEERGROUPQUALITYRATING"
        Public ReadOnly AVERAGEQUALITYRATING As String = "AVERAGEQUALITYRATING"
        Public ReadOnly TOTALRATINGCOUNT As String = "TOTALRATINGCOUNT"
    End Module
End Namespace
