' Cache entry keyed by one optional TaxReturnID, which is both the single stored-procedure input
' and the only value offered for Linq filtering.
Imports System.Data
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Namespace DAL.Silos.TaxCapitalGainProperty_List
    Public Class CacheItem
        Inherits TELRAREL.Common.DAL.Framework.CacheItem

#Region " Properties "

        Property TaxReturnID As Integer?

        Readonly Property SQLParameters As List(Of SqlParameter)
            Get
                Dim l As New List(Of SqlParameter)
                ' Built fresh on each read, so every command receives its own SqlParameter objects
                ' carrying the current TaxReturnID.
                l.Add(Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID))
                Return l
            End Get
        End Property

        Readonly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim l As New List(Of SqlParameter)
                l.AddRange(SQLParameters)
                Return l
            End Get
        End Property

#End Region

#Region " Constructors "

        Sub New()

        End Sub

        Sub New(TaxReturnID As Integer?)

            Me.TaxReturnID = TaxReturnID

        End Sub

#End Region

    End Class
End Namespace
