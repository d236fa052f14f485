Namespace DAL
''' <summary>
''' Bases and markers of the generated lookup and list silos (API.vb headers). They add nothing
''' to an API: the silo's own partial pieces hold its members. T is the lookup model the silo
''' lists.
''' </summary>
Public MustInherit Class DALBaseStaticList(Of T)
    Protected Sub New()
    End Sub
    Protected Sub New(connection As DBConnection)
    End Sub
End Class

Public MustInherit Class DALBaseNoGet(Of T)
    Protected Sub New()
    End Sub
    Protected Sub New(connection As DBConnection)
    End Sub
End Class

Public MustInherit Class DALBaseFactoryGet(Of T)
    Protected Sub New()
    End Sub
    Protected Sub New(connection As DBConnection)
    End Sub
End Class

''' <summary>
''' The factory form that also names the silo's data-access class (TDAO).
''' </summary>
Public MustInherit Class DALBaseFactoryGet(Of TDAO, T)
    Protected Sub New()
    End Sub
    Protected Sub New(connection As DBConnection)
    End Sub
End Class

''' <summary>
''' The connection type that some list silo headers take in a second constructor
''' (New(cred As DBConnection)); AppDBService builds every silo with its AppDBCredentials instead.
''' </summary>
Public Class DBConnection
    Inherits Framework.Connection
End Class

Public Interface IDAL(Of T)
End Interface

Public Interface ILookupListDAL
End Interface

Public Interface ILookupListDAL(Of T)
End Interface

Public Interface ISaveableDAL
End Interface

Public Interface IDeleteableDAL
End Interface
End Namespace
