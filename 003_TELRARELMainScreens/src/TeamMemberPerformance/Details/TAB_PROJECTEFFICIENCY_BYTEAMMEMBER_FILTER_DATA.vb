' Validity check for the project efficiency by team member filter: IsValid ignores its fields
' argument and always returns True.
Option Explicit On

Imports TELRAREL.Common
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers.RENNONOR.DataLayer

Namespace TeamMemberPerformance.Details
    Friend Module TAB_PROJECTEFFICIENCY_BYTEAMMEMBER_FILTER_DATA

        Public Function IsValid(fields As Fields) As Boolean
            Return True
        End Function
    End Module
End Namespace
