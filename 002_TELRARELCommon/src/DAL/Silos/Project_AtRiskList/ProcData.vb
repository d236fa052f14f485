' Holds one filter set for the at-risk project list and derives filtered copies of its cached
' rows. CacheItem carries four optional IDs. SQLParameters turns them into stored-procedure
' parameters, and ApplyLinq applies them in memory to the inherited MasterData. ApplyLinq returns
' a new item, so this item's rows are never altered. Fields names the result columns, and its four
' ID entries are the columns the in-memory filter compares against.
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.Project_AtRiskList
Public Class CacheItem
  Inherits DAL.Framework.CacheItem

  ''' <summary>
  ''' Each filter is optional: Nothing means no restriction on that column, both in the procedure
  ''' parameters and in ApplyLinq.
  ''' </summary>
  Public Property [AssignedToUID] As Integer?
  Public Property [ClientID] As Integer?
  Public Property [ProjectTypeID] As Integer?
  Public Property [TaxAuthorityID] As Integer?

  ''' <summary>
  ''' Builds a new list on every read, so a caller can change the returned list without affecting
  ''' the item.
  ''' </summary>
  Public ReadOnly Property SQLParameters As List(Of SqlParameter)
    Get
      Return New List(Of SqlParameter) From {
ParameterHelper.CreateParameter("AssignedToUID", SqlDbType.Int, ParameterDirection.Input, AssignedToUID),
ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID),
ParameterHelper.CreateParameter("ProjectTypeID", SqlDbType.Int, ParameterDirection.Input, ProjectTypeID),
ParameterHelper.CreateParameter("TaxAuthorityID", SqlDbType.Int, ParameterDirection.Input, TaxAuthorityID)
 }
    End Get
  End Property

  ''' <summary>
  ''' Always returns the four entries of SQLParameters, so ApplyLinq's Count check is met and the
  ''' filtering branch is taken.
  ''' </summary>
  Public ReadOnly Property LinqParameters As List(Of SqlParameter)
    Get
      Dim ret = New List(Of SqlParameter)
      ret.AddRange(SQLParameters)
      Return ret
    End Get
  End Property

  Public Sub New()
    MyBase.New()
  End Sub

  Public Sub New([AssignedToUID] As Integer?, [ClientID] As Integer?, [ProjectTypeID] As Integer?, [TaxAuthorityID] As Integer?)
    Me.AssignedToUID = AssignedToUID
    Me.ClientID = ClientID
    Me.ProjectTypeID = ProjectTypeID
    Me.TaxAuthorityID = TaxAuthorityID
  End Sub

  ''' <summary>
  ''' Returns a new item with the given filters and this item's cache metadata, and with MasterData
  ''' narrowed to the matching rows. The arguments replace this item's filters rather than being
  ''' combined with them.
  ''' </summary>
  Public Function ApplyLinq([AssignedToUID] As Integer?, [ClientID] As Integer?, [ProjectTypeID] As Integer?, [TaxAuthorityID] As Integer?) As Project_AtRiskList.CacheItem
    'Create a deep copy of the MasterData and then filter (*without* destroying the MasterData!) using Linq
    Dim ret As New CacheItem(Me.AssignedToUID, Me.ClientID, Me.ProjectTypeID, Me.TaxAuthorityID)
    ret.AssignedToUID = AssignedToUID
    ret.ClientID = ClientID
    ret.ProjectTypeID = ProjectTypeID
    ret.TaxAuthorityID = TaxAuthorityID
    ret.CacheItemID = CacheItemID
    ret.CacheExpiryMins = CacheExpiryMins
    ret.ExpiryDateTime = ExpiryDateTime
    ret.ProcName = ProcName
    ret.RootName = RootName
    ret.RootDisplayName = RootDisplayName
    ret.IsMaxRows = IsMaxRows
    'Filtering required
    If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
      Dim res As IEnumerable(Of DataRow)
      Try
        ' A row is kept only when every non-null filter equals its column. For example, ClientID 7
        ' with the other three Nothing keeps every row whose CLIENTID is 7, whatever its assignee,
        ' type or authority. The query is deferred and runs only when Count and CopyToDataTable
        ' enumerate it below.
        res = From row In MasterData
            Where (ret.AssignedToUID Is Nothing OrElse (ret.AssignedToUID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.ASSIGNEDTOUID) = ret.AssignedToUID)) _
                  AndAlso _
                  (ret.ClientID Is Nothing OrElse (ret.ClientID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.CLIENTID) = ret.ClientID)) _
                  AndAlso _
                  (ret.ProjectTypeID Is Nothing OrElse (ret.ProjectTypeID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.PROJECTTYPEID) = ret.ProjectTypeID)) _
                  AndAlso _
                  (ret.TaxAuthorityID Is Nothing OrElse (ret.TaxAuthorityID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.TAXAUTHORITYID) = ret.TaxAuthorityID))
            Select row
      Catch ex As Exception
        Throw New Exception("Linq filtering exception for Project_AtRiskList", ex)
      End Try
      'If we have some data then make a copy
      If res IsNot Nothing AndAlso res.Count > 0 Then
        ret.MasterData = res.CopyToDataTable()
        'Otherwise just add the columns
      Else
        ret.MasterData = MasterData.Clone()
      End If
      'No filtering required, so just copy the entire MasterData
    Else
      ' Copy duplicates both schema and rows, so the returned item does not share a table with
      ' this one.
      ret.MasterData = MasterData.Copy()
    End If
    Return ret
  End Function
End Class

''' <summary>
''' Column names as they appear in MasterData, read by name through row.Field.
''' </summary>
Public Module Fields
  Public [ASSIGNEDTOUSERDISPLAYNAME] As String = "ASSIGNEDTOUSERDISPLAYNAME"
  Public [ASSIGNEDTOWORKFLOWSTATUSNAME] As String = "ASSIGNEDTOWORKFLOWSTATUSNAME"
  Public [ATRISKTEXT] As String = "ATRISKTEXT"
  Public [INHOUSEDAYS] As String = "INHOUSEDAYS"
  Public [INHOUSEKPISTATUSNAME] As String = "INHOUSEKPISTATUSNAME"
  Public [NEXTWORKINGDATE] As String = "NEXTWORKINGDATE"
  Public [PROJECTNAME] As String = "PROJECTNAME"
  Public [ROLEKPISTATUSNAME] As String = "ROLEKPISTATUSNAME"
  Public [TEAMROLEDAYS] As String = "TEAMROLEDAYS"
  Public [PROJECTID] As String = "PROJECTID"
  Public [CLIENTNAME] As String = "CLIENTNAME"
  Public [PROJECTTYPECODE] As String = "PROJECTTYPECODE"
  Public [TAXAUTHORITYNAME] As String = "TAXAUTHORITYNAME"
  Public [TAXYEARTEXT] As String = "TAXYEARTEXT"
  Public [TRAFFICLIGHTID] As String = "TRAFFICLIGHTID"
  Public [PROJECTSTATUSNAME] As String = "PROJECTSTATUSNAME"
  Public [ASSIGNEDTOUID] As String = "ASSIGNEDTOUID"
  Public [CLIENTID] As String = "CLIENTID"
  Public [PROJECTTYPEID] As String = "PROJECTTYPEID"
  Public [TAXAUTHORITYID] As String = "TAXAUTHORITYID"
  Public [PARENTPROJECTSHORTNAME] As String = "PARENTPROJECTSHORTNAME"
End Module
End Namespace
