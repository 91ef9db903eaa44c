Imports System.IO
Imports System.Net
Imports System.Net.Sockets

''' <summary>
''' The jobs of FPaquetes, run through the window against the stand-in server and its sample data,
''' where 011 A, 012 A and 012 C are the full packages of 2019-2020 s1.
''' </summary>
Public Class FPaquetesTests

    ''' <summary>
    ''' Writes one data line to a temp file with no header or comment lines, so a test can start its
    ''' server with just the groups it needs.
    ''' </summary>
    Private Shared Function Datos(ByVal linea As String) As String
        Dim archivo As String = Path.GetTempFileName()
        File.WriteAllText(archivo, linea)
        Return archivo
    End Function

    ''' <summary>
    ''' Header texts come in the order of the Columns collection, not in display order.
    ''' </summary>
    Private Shared Function Visibles(ByVal grid As DataGridView) As IEnumerable(Of String)
        Return grid.Columns.Cast(Of DataGridViewColumn).Where(Function(c) c.Visible).Select(Function(c) c.HeaderText)
    End Function

    <Fact>
    Public Sub ListaLosPaquetesSaturadosDelPeriodo()
        Using v As New Ventana()
            Dim grid As DataGridView = v.Control(Of DataGridView)("dgvPaquetes")
            Assert.Equal({"011 A", "012 A", "012 C"}, v.Paquetes())
            Assert.Equal({"Carrera", "Paquete", "Plan Estudios", "Nivel"}, Visibles(grid))
            ' Cell 0 holds the carrera key that Paquetes reads; cells 1 to 4 sit under the four
            ' visible headers checked above.
            Assert.Equal({"Ingeniería en Computación", "A", "2015", "1"}, {1, 2, 3, 4}.Select(Function(i) CStr(grid.Rows(0).Cells(i).Value)))
            Assert.Equal(Color.FromArgb(214, 221, 231), grid.Rows(2).DefaultCellStyle.BackColor)
            Assert.Equal(Color.Empty, grid.Rows(1).DefaultCellStyle.BackColor)
            ' The countdown to the next automatic reload starts at 30.
            Assert.Equal("30", v.Control(Of Label)("lab_puede_actualizar").Text)
            Assert.False(v.Control(Of Label)("Label1").Visible)
            Assert.Empty(v.Avisos)
        End Using
    End Sub

    <Fact>
    Public Sub SinPaquetesSaturadosAvisaYMuestraLaEtiqueta()
        ' 10 enrolled for 30 places fails Inscritos >= Cupo, so the period has no full package and
        ' the window shows its waiting label.
        Using v As New Ventana(datos:=Datos("2019-2020|s1|011|Ingeniería|A|2015|1|1101|Cálculo|01|30|10"))
            Assert.Equal({"Por el momento no hay paquetes saturados, buscando..."}, v.Avisos)
            Assert.True(v.Control(Of Label)("Label1").Visible)
            Assert.Empty(v.Paquetes())
        End Using
    End Sub

    <Fact>
    Public Sub OtraFacultadNoEsValidaYCierraSinCargar()
        Using v As New Ventana("012")
            Assert.Equal({"Aplicación no válida..."}, v.Avisos)
            Assert.True(v.Forma.IsDisposed)
            ' Fill adds the procedure's result columns to the table, so zero columns shows that no
            ' query ran.
            Assert.Equal(0, CType(v.Miembro("DataSet1"), DataSet1).Consulta_PaquetesSaturados.Columns.Count)
        End Using
    End Sub

    <Fact>
    Public Sub ClicMuestraLasMateriasYOtroClicEnLaMismaFilaLasOculta()
        Using v As New Ventana()
            v.ClicEnPaquete(0)
            ' 807 is the width with the subject panel open; 416, below, is the width with it
            ' closed.
            Assert.Equal(807, v.Forma.Width)
            Assert.Equal({"Materia", "Grupo", "Cupo"}, Visibles(v.Control(Of DataGridView)("dgvMateriasDePaquetes")))
            Assert.Equal({"Cálculo Diferencial 1101-01 30", "Programación I 1102-01 25", "Programación I 1102-02 25"}, v.Materias())
            Assert.True(v.Control(Of NumericUpDown)("nudCapacidad").Visible)
            Assert.True(v.Control(Of Button)("bActualiza").Visible)
            v.ClicEnPaquete(0)
            Assert.Equal(416, v.Forma.Width)
            Assert.False(v.Control(Of Button)("bActualiza").Visible)
        End Using
    End Sub

    <Fact>
    Public Sub PaqueteQueLaTablaDeMateriasNoTieneAvisa()
        Using v As New Ventana()
            ' Clearing only the loaded table leaves the server's data intact, so the lookup fails
            ' inside the window alone.
            CType(v.Miembro("DataSet1"), DataSet1).Consulta_MateriasDePaquetes.Clear()
            v.ClicEnPaquete(0)
            Assert.Equal({"No fueron encontradas las materias del paquete"}, v.Avisos)
            Assert.Equal(416, v.Forma.Width)
        End Using
    End Sub

    <Fact>
    Public Sub ActualizaCupoSumaLaCapacidadYRecarga()
        Using v As New Ventana()
            v.ClicEnPaquete(1) ' 012 A: 36 enrolled in 1201-01 for 35 places
            v.Control(Of NumericUpDown)("nudCapacidad").Value = 1
            v.Clic("bActualiza")
            Assert.Equal({"Datos actualizados correctamente"}, v.Avisos)
            Assert.Equal({"011 A", "012 A", "012 C"}, v.Paquetes())
            Assert.Equal(416, v.Forma.Width)
            v.ClicEnPaquete(1)
            ' Both groups now have 36 places for 36 enrolled, and 36 >= 36 still counts as full,
            ' so 012 A stayed in the list.
            Assert.Equal({"Matemáticas Discretas 1201-01 36", "Contabilidad 1202-01 36"}, v.Materias())
            v.Control(Of NumericUpDown)("nudCapacidad").Value = 5
            v.Clic("bActualiza")
            ' Adding 5 more gives 41 places for 36 enrolled, so 012 A is no longer full after the
            ' reload.
            Assert.Equal({"011 A", "012 C"}, v.Paquetes())
        End Using
    End Sub

    <Fact>
    Public Sub CapacidadCeroNoHayCupoQueAumentar()
        Using v As New Ventana()
            v.ClicEnPaquete(0)
            ' nudCapacidad is left unset, and the message shows nothing is added; the subjects
            ' keep their places.
            v.Clic("bActualiza")
            Assert.Equal({"no hay cupo que aumentar"}, v.Avisos)
            Assert.Equal({"Cálculo Diferencial 1101-01 30", "Programación I 1102-01 25", "Programación I 1102-02 25"}, v.Materias())
        End Using
    End Sub

    <Fact>
    Public Sub FallaAlAplicarAvisaYLuegoElError()
        ' 32767 is Short.MaxValue, so adding 1 fails ActualizaCupos's smallint check, which
        ' returns -1 and changes no group.
        Using v As New Ventana(datos:=Datos("2019-2020|s1|011|Ingeniería|A|2015|1|1101|Cálculo|01|32767|32767"))
            v.ClicEnPaquete(0)
            v.Control(Of NumericUpDown)("nudCapacidad").Value = 1
            v.Clic("bActualiza")
            Assert.Equal({"Ocurrió una excepción al intentar actualizar", "Ocurrió un error al actualizar los cupos"}, v.Avisos)
            Assert.Equal({"Cálculo 1101-01 32767"}, v.Materias())
        End Using
    End Sub

    ''' <summary>
    ''' A package Z that doesn't exist gives status 0; a key that isn't a group of package A gives
    ''' status 1.
    ''' </summary>
    <Theory>
    <InlineData("Z", "1101-01", "No esta disponoble el paquete para ser actualizado")>
    <InlineData("A", "9999-01", "No se logró actualizar el paquete")>
    Public Sub EstadoDeRechazoAvisaYDevuelveFalse(ByVal paquete As String, ByVal grupo As String, ByVal aviso As String)
        Using v As New Ventana()
            Assert.False(v.Actualiza("011", paquete, 2015, 1, 5, grupo))
            Assert.Equal({aviso}, v.Avisos)
            Assert.Equal({"011 A", "012 A", "012 C"}, v.Paquetes())
        End Using
    End Sub

    <Fact>
    Public Sub SqlExceptionSeMuestraYDevuelveFalse()
        Using v As New Ventana()
            ' Takes a free port and then stops listening on it, so the connection is refused;
            ' Connect Timeout=5 bounds the wait.
            Dim cerrado As New TcpListener(IPAddress.Loopback, 0)
            cerrado.Start()
            v.Cadena = "Data Source=127.0.0.1," & CType(cerrado.LocalEndpoint, IPEndPoint).Port & ";Connect Timeout=5"
            cerrado.Stop()
            Assert.False(v.Actualiza("011", "A", 2015, 1, 5, "1101-01"))
            Assert.StartsWith("System.Data.SqlClient.SqlException", Assert.Single(v.Avisos))
        End Using
    End Sub

    <Fact>
    Public Sub RecargarLeeLaBaseYCierraElPanel()
        Using v As New Ventana()
            v.ClicEnPaquete(0)
            ' Lets the one-second timer tick, so the 30 checked after the reload shows that the
            ' countdown was reset.
            v.Espera(1100)
            ' The change goes straight to the server, so the grid shows it only once b_actualizar
            ' reloads.
            Assert.True(v.Actualiza("011", "A", 2015, 1, 5, "1101-01"))
            v.Clic("b_actualizar")
            Assert.Equal({"012 A", "012 C"}, v.Paquetes())
            Assert.Equal("30", v.Control(Of Label)("lab_puede_actualizar").Text)
            Assert.Equal(416, v.Forma.Width)
            Assert.False(v.Control(Of DataGridView)("dgvMateriasDePaquetes").Visible)
        End Using
    End Sub

    <Fact>
    Public Sub LaCuentaBajaCadaSegundoYEnCeroRecarga()
        Using v As New Ventana()
            Dim cuenta As Label = v.Control(Of Label)("lab_puede_actualizar")
            v.Espera(2100)
            ' The range allows for timing slack in the real timer's ticks.
            Assert.InRange(CInt(cuenta.Text), 25, 29)
            Dim reloj As Windows.Forms.Timer = v.Miembro("timer_refrescar")
            ' With the real timer off, each tick comes only from Provoca, so the count steps down
            ' exactly once per call.
            reloj.Enabled = False
            Assert.True(v.Actualiza("011", "A", 2015, 1, 5, "1101-01"))
            Do While cuenta.Text <> "1"
                v.Provoca(reloj, "OnTick", EventArgs.Empty)
            Loop
            ' Until the count runs out there is no reload, so the server-side change is not yet
            ' shown.
            Assert.Equal({"011 A", "012 A", "012 C"}, v.Paquetes())
            ' The tick at 1 reloads from the server and restarts the count at 30.
            v.Provoca(reloj, "OnTick", EventArgs.Empty)
            Assert.Equal("30", cuenta.Text)
            Assert.Equal({"012 A", "012 C"}, v.Paquetes())
        End Using
    End Sub

    <Fact>
    Public Sub RegresarAngostaLaVentanaYQuitaLaSeleccion()
        Using v As New Ventana()
            v.ClicEnPaquete(0)
            v.Clic("b_regresar")
            Assert.Equal(416, v.Forma.Width)
            Assert.False(v.Control(Of Button)("b_regresar").Visible)
            ' After b_regresar the row is no longer selected, so this click opens the panel again
            ' instead of closing it.
            v.ClicEnPaquete(0)
            Assert.Equal(807, v.Forma.Width)
        End Using
    End Sub

    <Fact>
    Public Sub ActualizaCupoSeInvierteBajoElPuntero()
        Using v As New Ventana()
            Dim boton As Button = v.Control(Of Button)("bActualiza")
            ' A move with no button pressed, at a point inside the button.
            v.Provoca(boton, "OnMouseMove", New MouseEventArgs(MouseButtons.None, 0, 5, 5, 0))
            Assert.Equal({Color.White, Color.Blue}, {boton.ForeColor, boton.BackColor})
            v.Provoca(boton, "OnMouseLeave", EventArgs.Empty)
            Assert.Equal({Color.Blue, Color.White}, {boton.ForeColor, boton.BackColor})
        End Using
    End Sub
End Class
