Imports TELRAREL.Common.DAL.[Helpers]
Imports Microsoft.Data.SqlClient
Imports System.Data

Namespace DAL.Silos.LegacyProject_List

Partial Public Class CacheItem

    ''' <summary>
    ''' Builds a new list on every read, holding eleven input parameters taken from this item's
    ''' filter properties at that moment: IsConvertible goes as Bit and the other ten as Int, so
    ''' later property changes show only in lists read afterwards.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
    Get
            Return New List(Of SqlParameter) _
                (New SqlParameter() {ParameterHelper.CreateParameter("AdminUID", SqlDbType.Int, ParameterDirection.Input, Me.AdminUID), _
                                    ParameterHelper.CreateParameter("FileHolderUID", SqlDbType.Int, ParameterDirection.Input, Me.FileHolderUID), _
                                    ParameterHelper.CreateParameter("ProjectComplexityID", SqlDbType.Int, ParameterDirection.Input, Me.ProjectComplexityID), _
                                    ParameterHelper.CreateParameter("ProjectTypeID", SqlDbType.Int, ParameterDirection.Input, Me.ProjectTypeID), _
                                    ParameterHelper.CreateParameter("TaxContactUID", SqlDbType.Int, ParameterDirection.Input, Me.TaxContactUID), _
                                    ParameterHelper.CreateParameter("FilterTaxYear", SqlDbType.Int, ParameterDirection.Input, Me.FilterTaxYear), _
                                    ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, Me.ClientID), _
                                    ParameterHelper.CreateParameter("OfficeID", SqlDbType.Int, ParameterDirection.Input, Me.OfficeID), _
                                    ParameterHelper.CreateParameter("LegacyProjectStatusID", SqlDbType.Int, ParameterDirection.Input, Me.LegacyProjectStatusID), _
                                    ParameterHelper.CreateParameter("IsConvertible", SqlDbType.Bit, ParameterDirection.Input, Me.IsConvertible), _
                                    ParameterHelper.CreateParameter("TeamMemberUID", SqlDbType.Int, ParameterDirection.Input, Me.TeamMemberUID) _
                                    })
    End Get
    End Property

    ''' <summary>
    ''' Gives a separate list holding the same entries as SQLParameters, so a caller can add to or
    ''' remove from it without touching a list got from SQLParameters; ApplyLinq reads it only to
    ''' decide whether to filter MasterData.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
    Get
       Dim list As List(Of SqlParameter) = New List(Of SqlParameter)
       ' Reading SQLParameters here builds its parameters afresh, so with the current code this
       ' list always holds eleven entries.
       list.AddRange(Me.SQLParameters)

        Return list
    End Get
    End Property



End Class

End Namespace
