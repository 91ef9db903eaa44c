Imports System.Reflection
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' FPaquetes opened as the program opens it, against a fresh stand-in server loaded from datos.
''' Each message box that it shows is closed from a timer and its text kept in Avisos.
''' </summary>
Public NotInheritable Class Ventana
    Implements IDisposable

    Public ReadOnly Avisos As New List(Of String)
    ''' <summary>
    ''' Where Actualiza connects: the stand-in server, unless a test points it elsewhere.
    ''' </summary>
    Public Cadena As String
    Public ReadOnly Forma As FPaquetes
    Private ReadOnly reloj As New Windows.Forms.Timer With {.Interval = 50}
    Private ReadOnly cerrados As New List(Of Form)

    Public Sub New(Optional ByVal facultad As String = "011", Optional ByVal datos As String = "muestra.txt")
        Cadena = "Data Source=127.0.0.1," & SqlServer.Servidor.Iniciar(0, datos) & ";Initial Catalog=escolar;User ID=prueba;Password=prueba"
        AddHandler reloj.Tick, AddressOf CierraAvisos
        reloj.Start()
        Forma = New FPaquetes(Cadena, facultad)
        Forma.Show()
        Espera(200)
    End Sub

    Private Sub CierraAvisos(ByVal sender As Object, ByVal e As EventArgs)
        For Each caja As Form In Application.OpenForms.Cast(Of Form).ToList()
            If caja.GetType().Name = "MessageBoxForm" AndAlso Not cerrados.Contains(caja) Then
                cerrados.Add(caja)
                Avisos.Add(CStr(caja.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(caja)))
                caja.Close()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Lets the window handle its messages for the given milliseconds.
    ''' </summary>
    Public Sub Espera(ByVal milisegundos As Integer)
        Dim fin As Date = Now.AddMilliseconds(milisegundos)
        Do While Now < fin
            Application.DoEvents()
            Thread.Sleep(10)
        Loop
    End Sub

    Public Function Control(Of T As Control)(ByVal nombre As String) As T
        Return CType(Forma.Controls(nombre), T)
    End Function

    ''' <summary>
    ''' A designer member of the window, such as timer_refrescar or DataSet1.
    ''' </summary>
    Public Function Miembro(ByVal nombre As String) As Object
        Return GetType(FPaquetes).GetProperty(nombre, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Forma)
    End Function

    ''' <summary>
    ''' Raises a protected On... method, as the pointer or the timer would, then lets it settle.
    ''' </summary>
    Public Sub Provoca(ByVal objeto As Object, ByVal metodo As String, ByVal args As EventArgs)
        objeto.GetType().GetMethod(metodo, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(objeto, {args})
        Espera(100)
    End Sub

    Public Sub ClicEnPaquete(ByVal fila As Integer)
        Provoca(Control(Of DataGridView)("dgvPaquetes"), "OnCellClick", New DataGridViewCellEventArgs(1, fila))
    End Sub

    Public Sub Clic(ByVal boton As String)
        Control(Of Button)(boton).PerformClick()
        Espera(200)
    End Sub

    Public Function Paquetes() As List(Of String)
        Return Control(Of DataGridView)("dgvPaquetes").Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells(0).Value & " " & r.Cells(2).Value)).ToList()
    End Function

    Public Function Materias() As List(Of String)
        Return Control(Of DataGridView)("dgvMateriasDePaquetes").Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells(1).Value & " " & r.Cells(2).Value & " " & r.Cells(3).Value)).ToList()
    End Function

    ''' <summary>
    ''' Raises the cupo of the package's given groups through the window's own public call.
    ''' </summary>
    Public Function Actualiza(ByVal carrera As String, ByVal paquete As String, ByVal plan As Short, ByVal nivel As Short, ByVal cupo As Short, ByVal ParamArray grupos() As String) As Boolean
        Dim tabla As New DataTable
        tabla.Columns.Add("valor1", GetType(String))
        For Each grupo As String In grupos
            tabla.Rows.Add(grupo)
        Next
        Return Forma.ActualizaPaquete_CuposClavesMaterias_BD(tabla, "2019-2020", "s1", carrera, cupo, paquete, plan, nivel, New SqlClient.SqlConnection(Cadena))
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Forma.Dispose()
        reloj.Dispose()
    End Sub
End Class
