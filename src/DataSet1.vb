Imports System.Data.SqlClient

''' <summary>
''' The two result tables of the package queries. Their columns come from the procedures' results.
''' </summary>
Public Class DataSet1
    Inherits DataSet

    Public ReadOnly Property Consulta_PaquetesSaturados As DataTable = Tables.Add("Consulta_PaquetesSaturados")
    Public ReadOnly Property Consulta_MateriasDePaquetes As DataTable = Tables.Add("Consulta_MateriasDePaquetes")
End Class

Namespace DataSet1TableAdapters

    ''' <summary>
    ''' Fills a table from the stored procedure of the same name, for one ciclo and periodo.
    ''' </summary>
    Public MustInherit Class ConsultaTableAdapter
        Private ReadOnly procedimiento As String

        Public Property ClearBeforeFill As Boolean

        Protected Sub New(ByVal procedimiento As String)
            Me.procedimiento = procedimiento
        End Sub

        Public Function Fill(ByVal dataTable As DataTable, ByVal ciclo As String, ByVal periodo As String) As Integer
            Using da As New SqlDataAdapter(procedimiento, My.Settings.escolarConnectionString)
                da.SelectCommand.CommandType = CommandType.StoredProcedure
                da.SelectCommand.Parameters.Add("@ciclo", SqlDbType.Char, 9).Value = ciclo
                da.SelectCommand.Parameters.Add("@periodo", SqlDbType.Char, 2).Value = periodo
                If ClearBeforeFill Then dataTable.Clear()
                Return da.Fill(dataTable)
            End Using
        End Function
    End Class

    Public Class Consulta_PaquetesSaturadosTableAdapter
        Inherits ConsultaTableAdapter

        Public Sub New()
            MyBase.New("Consulta_PaquetesSaturados")
        End Sub
    End Class

    Public Class Consulta_MateriasDePaquetesTableAdapter
        Inherits ConsultaTableAdapter

        Public Sub New()
            MyBase.New("Consulta_MateriasDePaquetes")
        End Sub
    End Class
End Namespace
