Imports System.Runtime.CompilerServices

''' <summary>
''' DBUser_SimpleList.Get as Project_Fileholder.List asks for it: includeAllUsers (True: inactive users
''' too, i.e. no IsActive filter).
''' Only tried when the API's own Get does not take the arguments.
''' </summary>
Public Module DBUser_SimpleListScreenSpellings

    <Extension>
    Public Function [Get](api As DAL.Silos.DBUser_SimpleList.API, includeAllUsers As Boolean) As DAL.Silos.DBUser_SimpleList.CacheItem
        Return api.Get(IsActive:=Not includeAllUsers)
    End Function

End Module
