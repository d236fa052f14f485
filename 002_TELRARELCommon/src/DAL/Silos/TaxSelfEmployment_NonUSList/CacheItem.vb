' Holds the one query argument of the non-US list, a nullable TaxReturnID, on top of the shared
' framework cache item, and turns it into the stored procedure's parameter list.
Imports System.ComponentModel
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports Microsoft.Data

Namespace DAL.Silos.TaxSelfEmployment_NonUSList
    Public Class CacheItem
        Inherits DAL.Framework.CacheItem
        Public Property TaxReturnID As Integer?
        ''' <summary>
        ''' Builds new SqlParameter objects from the current TaxReturnID on every read, so a later
        ''' change to the property shows up in the next read.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
            Get
                Return New List(Of SqlClient.SqlParameter) From
                {
                    ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)
                }
            End Get
        End Property
        Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
            Get
                Dim LParams As New List(Of SqlClient.SqlParameter)
                LParams.AddRange(SQLParameters)
                Return LParams
            End Get
        End Property
        Public Sub New()
        End Sub
        Public Sub New(TaxReturnID As Integer?)
            'Sets
            Me.TaxReturnID = TaxReturnID
        End Sub
    End Class
End Namespace
