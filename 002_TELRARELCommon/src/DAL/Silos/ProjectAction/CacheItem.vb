' Holds the key for a single project action lookup and turns it into a stored-procedure parameter
' list. It also defines string constants for the result fields. ProjectActionID is the only key.
' SQLParameters wraps it as one Int input parameter, and LinqParameters copies that list.
Imports System.Collections.Generic
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.ProjectAction
    ''' <summary>
    ''' Extends the framework CacheItem with a nullable ProjectActionID, so a Nothing key is handed
    ''' to CreateParameter as it stands.
    ''' </summary>
    Public Class CacheItem
        Inherits TELRAREL.Common.DAL.Framework.CacheItem
        Public Property ProjectActionID As Integer?

        ''' <summary>
        ''' Builds a new one-element list on every read, so each caller that adds these parameters
        ''' to a command gets its own list.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Return New List(Of SqlParameter) From {
                        TELRAREL.Common.DAL.Helpers.ParameterHelper.CreateParameter("ProjectActionID", SqlDbType.Int, ParameterDirection.Input, Me.ProjectActionID)
                        }
            End Get
        End Property

        ''' <summary>
        ''' Returns a separate list holding the same parameters as one read of SQLParameters, so
        ''' changing it leaves other callers' lists alone.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim _return As New List(Of SqlParameter)
                _return.AddRange(Me.SQLParameters)
                Return _return
            End Get
        End Property

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Sets only the key; the base constructor still runs implicitly, as in the parameterless
        ''' overload.
        ''' </summary>
        Public Sub New(ByVal ProjectActionID As Integer?)
            Me.ProjectActionID = ProjectActionID
        End Sub

    End Class

    ''' <summary>
    ''' Each constant's value is its own upper-case name.
    ''' </summary>
    Public Module Fields
        Public PROJECTACTIONID As String = "PROJECTACTIONID"
        Public PROJECTID As String = "PROJECTID"
        Public WORKFLOWACTIONID As String = "WORKFLOWACTIONID"
        Public WORKFLOWSTATUSID As String = "WORKFLOWSTATUSID"
        Public WORKFLOWSTATUSNAME As String = "WORKFLOWSTATUSNAME"
        Public WORKFLOWTYPEID As String = "WORKFLOWTYPEID"
        Public WORKFLOWTYPENAME As String = "WORKFLOWTYPENAME"
        Public ASSIGNTOTEAMROLEID As String = "ASSIGNTOTEAMROLEID"
        Public ASSIGNTOTEAMROLENAME As String = "ASSIGNTOTEAMROLENAME"
        Public ASSIGNTOUID As String = "ASSIGNTOUID"
        Public ASSIGNTOWORKFLOWSTATUSNAME As String = "ASSIGNTOWORKFLOWSTATUSNAME"
        Public ISOVERRIDEADDEDBY As String = "ISOVERRIDEADDEDBY"
        Public ISNOTCOMPLETE As String = "ISNOTCOMPLETE"
        Public OVERRIDEADDEDBYUID As String = "OVERRIDEADDEDBYUID"
        Public OVERRIDEADDEDDATETIME As String = "OVERRIDEADDEDDATETIME"
        Public FRONTLOADERUID As String = "FRONTLOADERUID"
        Public PROJECTCOMPLEXITYNAME As String = "PROJECTCOMPLEXITYNAME"
        Public PROJECTANDAFFILIATIONFULLNAME As String = "PROJECTANDAFFILIATIONFULLNAME"
    End Module

End Namespace
