' Defines the cache item for the parameterless project complexity type lookup, plus constants for
' its two fields.
Imports System.Collections.Generic
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.ProjectComplexityType
    Public Class CacheExpiry

    End Class

    Public Class CacheItem
        Inherits TELRAREL.Common.DAL.Framework.CacheItem

        ''' <summary>
        ''' Always a new empty list, so the stored procedure runs with no parameters.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Return New List(Of SqlParameter) From {
                        }
            End Get
        End Property

        ''' <summary>
        ''' A separate empty list, matching SQLParameters.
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

    End Class

    ''' <summary>
    ''' Each constant's value is its own upper-case name.
    ''' </summary>
    Public Module Fields
        Public PROJECTCOMPLEXITYTYPEID As String = "PROJECTCOMPLEXITYTYPEID"
        Public PROJECTCOMPLEXITYTYPENAME As String = "PROJECTCOMPLEXITYTYPENAME"
    End Module
End Namespace
