Option Explicit On
Option Infer On
Option Strict On

Imports TELRAREL.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.ProjectTypeExtensionType
    ''' <summary>
    ''' Cache key for ProjectTypeExtensionType lists, scoped to a single project type.
    ''' </summary>
    Public Class CacheItem
        Inherits Framework.CacheItem


#Region " Properties "
        ''' <summary>
        ''' Nullable. An unpopulated key leaves this as Nothing.
        ''' </summary>
        Public Property ProjectTypeID As Integer?



#End Region

#Region " Sql Parameters "

        ''' <summary>
        ''' Collection of SqlParameters representing the CacheItem's properties
        ''' </summary>
        ''' <value>List of SqlParameter</value>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                ' The parameter name comes from NameOf, so renaming the property also renames the
                ' SQL parameter. Each Get builds new SqlParameter objects, and a SqlParameter can
                ' belong to only one SqlParameterCollection.
                Return New List(Of SqlParameter) From
                    {
                        {ParameterHelper.CreateParameter(NameOf(ProjectTypeID), SqlDbType.Int, ParameterDirection.Input, ProjectTypeID)}
                    }
            End Get
        End Property

#End Region

#Region " Linq Parameters "

        ''' <summary>
        ''' Collection of SqlParameters representing the CacheItem's properties
        ''' </summary>
        ''' <value>List of SqlParameter</value>
        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                ' A new list on each call, so callers can append to it without changing
                ' SQLParameters.
                Dim FuncResult As List(Of SqlParameter) = New List(Of SqlParameter)
                FuncResult.AddRange(SQLParameters)
                Return FuncResult
            End Get
        End Property

#End Region

#Region " Constructors "

        ''' <summary>
        ''' Create a new cacheitem
        ''' </summary>
        Public Sub New()
        End Sub


        ''' <summary>
        ''' Create a populated CacheItem
        ''' </summary>
        Public Sub New(ByVal ProjectTypeID As Integer?)
            Me.ProjectTypeID = ProjectTypeID
        End Sub

#End Region

    End Class
End Namespace
