Namespace DAL
''' <summary>
''' Bases and markers of the generated lookup and list silos (API.vb headers). They add nothing
''' to an API: the silo's own partial pieces hold its members. T is the lookup model the silo
''' lists.
''' </summary>
Public MustInherit Class DALBaseStaticList(Of T)
End Class

Public MustInherit Class DALBaseNoGet(Of T)
End Class

Public MustInherit Class DALBaseFactoryGet(Of T)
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
