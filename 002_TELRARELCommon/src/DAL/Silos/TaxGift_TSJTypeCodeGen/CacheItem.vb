' Extends the framework cache item with the TaxReturnID filter and turns it into stored-procedure
' parameters. The API matches cached items on TaxReturnID and sends SQLParameters with each query.
Imports TELRAREL.Common.DAL.Framework
Imports Microsoft.Data

Namespace DAL.Silos.TaxGift_TSJTypeCodeGen
Public Class CacheItem
    Inherits Framework.CacheItem

#Region " Fields "
    ''' <summary>
    ''' Nothing is a valid value; it is passed as the parameter and compared by ExactMatch.
    ''' </summary>
    Public Property TaxReturnID As Integer? = Nothing
#End Region

#Region " Private Methods "
#End Region

#Region " Constructors "
    Public Sub New()

    End Sub

    Public Sub New(
        ByVal TaxReturnID As Integer?
    )

        Me.TaxReturnID = TaxReturnID

    End Sub

#End Region

#Region " Public Properties "
    Public ReadOnly Property SQLParameters() As List(Of SqlClient.SqlParameter)
        Get
            ' A new list and a new parameter are built on each read, so a command never shares
            ' parameter objects with an earlier one.
            Return New List(Of SqlClient.SqlParameter) From {
                        Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)
                    }

        End Get
    End Property

    Public ReadOnly Property LinqParameters() As List(Of SqlClient.SqlParameter)
        Get
            Dim l As New List(Of SqlClient.SqlParameter)
            ' Copies the same single TaxReturnID parameter into a new list.
            l.AddRange(SQLParameters)
            Return l
        End Get
    End Property
#End Region

#Region " Public Methods "
#End Region

End Class
End Namespace
