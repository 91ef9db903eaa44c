' The school database "escolar" of the stand-in SQL Server: the groups of its data file and the
' three stored procedures that the program calls, computed from them. Changes last while it runs.
Imports System.IO

Public Class Escolar

    ''' <summary>
    ''' One line of the data file: a group of a subject in a package of a carrera in one period.
    ''' </summary>
    Private Class Grupo
        Public Ciclo, Periodo, Carrera, NombreCarrera, Paquete As String
        Public Plan, Nivel As Integer
        Public Materia, NombreMateria, Clave As String
        Public Cupo, Inscritos As Integer
    End Class

    Private ReadOnly grupos As New List(Of Grupo)

    ''' <summary>
    ''' Fields separated by "|": ciclo, periodo, clave_carrera, carrera's name, clave_paquete,
    ''' plan, nivel, clave_materia, subject's name, clave_grupo, cupo, enrolled. Blank lines and
    ''' lines starting with "#" are skipped.
    ''' </summary>
    Public Sub New(ByVal archivo As String)
        For Each linea As String In File.ReadAllLines(archivo)
            If linea.Trim() = "" OrElse linea.StartsWith("#") Then Continue For
            Dim c As String() = linea.Split("|"c).Select(Function(campo) campo.Trim()).ToArray()
            grupos.Add(New Grupo With {.Ciclo = c(0), .Periodo = c(1), .Carrera = c(2), .NombreCarrera = c(3), .Paquete = c(4),
                .Plan = CInt(c(5)), .Nivel = CInt(c(6)), .Materia = c(7), .NombreMateria = c(8), .Clave = c(9),
                .Cupo = CInt(c(10)), .Inscritos = CInt(c(11))})
        Next
    End Sub

    Public Function Ejecuta(ByVal procedimiento As String, ByVal p As Dictionary(Of String, Object)) As DataTable
        SyncLock grupos
            Dim delPeriodo = grupos.Where(Function(g) g.Ciclo = p("@ciclo") AndAlso g.Periodo = p("@periodo"))
            Select Case procedimiento
                Case "Consulta_PaquetesSaturados"
                    Dim tabla As DataTable = NuevaTabla("clave_carrera", "nombre", "clave_paquete", "#clave_plan_estudios", "#nivel")
                    Dim paquetes As New HashSet(Of String)
                    For Each g As Grupo In delPeriodo.Where(Function(x) x.Inscritos >= x.Cupo)
                        If paquetes.Add(String.Join("|", g.Carrera, g.Paquete, g.Plan, g.Nivel)) Then
                            tabla.Rows.Add(g.Carrera, g.NombreCarrera, g.Paquete, g.Plan, g.Nivel)
                        End If
                    Next
                    Return tabla
                Case "Consulta_MateriasDePaquetes"
                    Dim tabla As DataTable = NuevaTabla("clave_materia", "nombre", "clave_grupo", "#cupo", "clave_paquete", "clave_carrera_materia", "#clave_plan_estudios", "#nivel")
                    For Each g As Grupo In delPeriodo
                        tabla.Rows.Add(g.Materia, g.NombreMateria, g.Clave, g.Cupo, g.Paquete, g.Carrera, g.Plan, g.Nivel)
                    Next
                    Return tabla
                Case "ActualizaPaquete_CuposClavesMaterias"
                    Dim tabla As DataTable = NuevaTabla("#estado")
                    tabla.Rows.Add(ActualizaCupos(delPeriodo, p))
                    Return tabla
            End Select
        End SyncLock
        Throw New InvalidOperationException("Could not find stored procedure '" & procedimiento & "'.")
    End Function

    ''' <summary>
    ''' Adds @cupo to each group of the package whose "materia-grupo" key is in @param. 2 when
    ''' done, 0 when the period holds no such package, 1 when no key is a group of it, -1 when a
    ''' new cupo doesn't fit the smallint column; then nothing changes.
    ''' </summary>
    Private Function ActualizaCupos(ByVal delPeriodo As IEnumerable(Of Grupo), ByVal p As Dictionary(Of String, Object)) As Integer
        Dim delPaquete = delPeriodo.Where(Function(g) g.Carrera = p("@carrera") AndAlso g.Paquete = p("@clave_paquete") AndAlso g.Plan = p("@plan") AndAlso g.Nivel = p("@nivel")).ToList()
        If delPaquete.Count = 0 Then Return 0
        Dim claves As List(Of String) = CType(p("@param"), List(Of Object())).Select(Function(f) CStr(f(0))).ToList()
        Dim elegidos = delPaquete.Where(Function(g) claves.Contains(g.Materia & "-" & g.Clave)).ToList()
        If elegidos.Count = 0 Then Return 1
        If elegidos.Any(Function(g) g.Cupo + p("@cupo") > Short.MaxValue) Then Return -1
        For Each g As Grupo In elegidos
            g.Cupo += p("@cupo")
        Next
        Return 2
    End Function

    ''' <summary>
    ''' A result table; a name starting with "#" makes an int column, the rest are text.
    ''' </summary>
    Private Function NuevaTabla(ByVal ParamArray columnas() As String) As DataTable
        Dim resultado As New DataTable
        For Each columna As String In columnas
            resultado.Columns.Add(columna.TrimStart("#"c), If(columna.StartsWith("#"), GetType(Integer), GetType(String)))
        Next
        Return resultado
    End Function
End Class
