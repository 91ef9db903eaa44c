' Stand-in for the SQL Server that holds the school database "escolar". It listens on 127.0.0.1 and
' speaks the part of TDS 7.4 that System.Data.SqlClient needs for the program's calls: PRELOGIN
' without encryption, LOGIN7 (any login is accepted) and RPC requests, answered with result sets
' that Escolar computes from its data file.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

Public Module Servidor

    ''' <summary>
    ''' SqlServer PUERTO ARCHIVO: serves the data file on 127.0.0.1:PUERTO until stopped.
    ''' </summary>
    Sub Main(ByVal args() As String)
        Console.WriteLine("SQL Server de prueba en 127.0.0.1," & Iniciar(CInt(args(0)), args(1)))
        Thread.Sleep(Timeout.Infinite)
    End Sub

    ''' <summary>
    ''' Starts listening in the background and returns the port, which the system picks when 0.
    ''' </summary>
    Public Function Iniciar(ByVal puerto As Integer, ByVal archivo As String) As Integer
        Dim escolar As New Escolar(archivo)
        Dim oyente As New TcpListener(IPAddress.Loopback, puerto)
        oyente.Start()
        Dim hilo As New Thread(Sub()
                                   Do
                                       Dim cliente As TcpClient = oyente.AcceptTcpClient()
                                       Dim hiloCliente As New Thread(Sub() Atiende(cliente, escolar))
                                       hiloCliente.IsBackground = True
                                       hiloCliente.Start()
                                   Loop
                               End Sub)
        hilo.IsBackground = True
        hilo.Start()
        Return CType(oyente.LocalEndpoint, IPEndPoint).Port
    End Function

    ''' <summary>
    ''' Answers one client until it closes or drops the connection.
    ''' </summary>
    Private Sub Atiende(ByVal cliente As TcpClient, ByVal escolar As Escolar)
        Using cliente
            Try
                Dim red As NetworkStream = cliente.GetStream()
                Dim tipo As Byte
                Dim mensaje As Byte() = LeeMensaje(red, tipo)
                Do While mensaje IsNot Nothing
                    Dim respuesta As New MemoryStream
                    Dim w As New BinaryWriter(respuesta, Encoding.Unicode)
                    Select Case tipo
                        Case &H12 ' PRELOGIN: VERSION 15.0, ENCRYPTION not supported.
                            w.Write(New Byte() {0, 0, 11, 0, 6, 1, 0, 17, 0, 1, &HFF, 15, 0, 0, 0, 0, 0, 2})
                        Case &H10 ' LOGIN7
                            EscribeLogin(w)
                        Case &H3 ' RPC
                            EscribeRpc(w, New BinaryReader(New MemoryStream(mensaje), Encoding.Unicode), escolar)
                        Case Else
                            Exit Do
                    End Select
                    EnviaMensaje(red, respuesta.ToArray())
                    mensaje = LeeMensaje(red, tipo)
                Loop
            Catch ex As IOException
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Joins the packets of one message. Nothing when the client has closed.
    ''' </summary>
    Private Function LeeMensaje(ByVal red As Stream, ByRef tipo As Byte) As Byte()
        Dim mensaje As New MemoryStream
        Do
            Dim cabecera As Byte() = LeeBytes(red, 8)
            If cabecera Is Nothing Then Return Nothing
            tipo = cabecera(0)
            Dim datos As Byte() = LeeBytes(red, cabecera(2) * 256 + cabecera(3) - 8)
            If datos Is Nothing Then Return Nothing
            mensaje.Write(datos, 0, datos.Length)
            If (cabecera(1) And 1) = 1 Then Return mensaje.ToArray()
        Loop
    End Function

    Private Function LeeBytes(ByVal red As Stream, ByVal cuantos As Integer) As Byte()
        Dim datos(cuantos - 1) As Byte
        Dim leidos As Integer = 0
        Do While leidos < cuantos
            Dim n As Integer = red.Read(datos, leidos, cuantos - leidos)
            If n = 0 Then Return Nothing
            leidos += n
        Loop
        Return datos
    End Function

    ''' <summary>
    ''' Sends a tabular result in packets of at most 4096 bytes, the size agreed at login.
    ''' </summary>
    Private Sub EnviaMensaje(ByVal red As Stream, ByVal datos As Byte())
        Dim inicio As Integer = 0
        Dim paquete As Byte = 1
        Do
            Dim largo As Integer = Math.Min(4088, datos.Length - inicio)
            Dim ultimo As Boolean = inicio + largo = datos.Length
            red.Write(New Byte() {4, If(ultimo, 1, 0), CByte((largo + 8) \ 256), CByte((largo + 8) Mod 256), 0, 0, paquete, 0}, 0, 8)
            red.Write(datos, inicio, largo)
            inicio += largo
            paquete = CByte((paquete + 1) Mod 256)
            If ultimo Then Exit Do
        Loop
    End Sub

    Private Sub EscribeLogin(ByVal w As BinaryWriter)
        Dim programa As String = "SqlServer"
        w.Write(CByte(&HAD)) ' LOGINACK, TDS 7.4
        w.Write(CUShort(10 + programa.Length * 2))
        w.Write(New Byte() {1, &H74, 0, 0, 4, CByte(programa.Length)})
        w.Write(programa.ToCharArray())
        w.Write(New Byte() {15, 0, 0, 0})
        w.Write(New Byte() {&HE3, 8, 0, 7, 5}) ' ENVCHANGE collation: Latin1_General_CI_AS
        w.Write(Collation)
        w.Write(CByte(0))
        EscribeCambio(w, 1, "escolar", "master") ' ENVCHANGE database
        EscribeCambio(w, 4, "4096", "4096") ' ENVCHANGE packet size
        EscribeFin(w, &HFD, 0, 0)
    End Sub

    Private ReadOnly Collation As Byte() = {9, 4, &HD0, 0, &H34}

    Private Sub EscribeCambio(ByVal w As BinaryWriter, ByVal tipo As Byte, ByVal nuevo As String, ByVal anterior As String)
        w.Write(CByte(&HE3))
        w.Write(CUShort(3 + (nuevo.Length + anterior.Length) * 2))
        w.Write(tipo)
        EscribeTexto(w, nuevo)
        EscribeTexto(w, anterior)
    End Sub

    ''' <summary>
    ''' B_VARCHAR: a length in characters, then UTF-16.
    ''' </summary>
    Private Sub EscribeTexto(ByVal w As BinaryWriter, ByVal texto As String)
        w.Write(CByte(texto.Length))
        w.Write(texto.ToCharArray())
    End Sub

    ''' <summary>
    ''' DONE, DONEPROC or DONEINPROC with its status and row count.
    ''' </summary>
    Private Sub EscribeFin(ByVal w As BinaryWriter, ByVal token As Byte, ByVal estado As UShort, ByVal filas As Long)
        w.Write(token)
        w.Write(estado)
        w.Write(CUShort(0))
        w.Write(filas)
    End Sub

    ''' <summary>
    ''' Runs the requested procedure. Its table goes back as one result set; a failure as a SQL
    ''' error, which the client raises as SqlException.
    ''' </summary>
    Private Sub EscribeRpc(ByVal w As BinaryWriter, ByVal r As BinaryReader, ByVal escolar As Escolar)
        r.ReadBytes(r.ReadInt32() - 4) ' ALL_HEADERS
        Dim procedimiento As New String(r.ReadChars(r.ReadUInt16()))
        r.ReadUInt16() ' option flags
        Dim parametros As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        Do While r.BaseStream.Position < r.BaseStream.Length
            Dim nombre As New String(r.ReadChars(r.ReadByte()))
            r.ReadByte() ' status flags
            parametros(nombre) = LeeValor(r, LeeTipo(r))
        Loop
        Dim tabla As DataTable
        Try
            tabla = escolar.Ejecuta(procedimiento, parametros)
        Catch ex As Exception
            Dim mensaje As String = ex.Message
            w.Write(CByte(&HAA)) ' ERROR, severity 16
            w.Write(CUShort(4 + 1 + 1 + 2 + mensaje.Length * 2 + 1 + 1 + 4))
            w.Write(50000)
            w.Write(New Byte() {1, 16})
            w.Write(CUShort(mensaje.Length))
            w.Write(mensaje.ToCharArray())
            w.Write(New Byte() {0, 0})
            w.Write(0)
            EscribeFin(w, &HFE, 2, 0)
            Return
        End Try
        w.Write(CByte(&H81)) ' COLMETADATA: ints as INTN(4), the rest as NVARCHAR(4000)
        w.Write(CUShort(tabla.Columns.Count))
        For Each columna As DataColumn In tabla.Columns
            w.Write(0)
            w.Write(CUShort(1))
            If columna.DataType Is GetType(Integer) Then
                w.Write(New Byte() {&H26, 4})
            Else
                w.Write(CByte(&HE7))
                w.Write(CUShort(8000))
                w.Write(Collation)
            End If
            EscribeTexto(w, columna.ColumnName)
        Next
        For Each fila As DataRow In tabla.Rows
            w.Write(CByte(&HD1))
            For Each columna As DataColumn In tabla.Columns
                If columna.DataType Is GetType(Integer) Then
                    w.Write(CByte(4))
                    w.Write(CInt(fila(columna)))
                Else
                    Dim texto As String = CStr(fila(columna))
                    w.Write(CUShort(texto.Length * 2))
                    w.Write(texto.ToCharArray())
                End If
            Next
        Next
        EscribeFin(w, &HFF, &H10, tabla.Rows.Count)
        w.Write(CByte(&H79)) ' RETURNSTATUS 0
        w.Write(0)
        EscribeFin(w, &HFE, 0, 0)
    End Sub

    ''' <summary>
    ''' TYPE_INFO of a parameter or of a table-valued parameter's column: the type and its maximum
    ''' length; a table-valued parameter's column types follow as Columnas.
    ''' </summary>
    Private Class Tipo
        Public Codigo As Byte
        Public Largo As Integer
        Public Columnas As New List(Of Tipo)
    End Class

    Private Function LeeTipo(ByVal r As BinaryReader) As Tipo
        Dim tipo As New Tipo With {.Codigo = r.ReadByte()}
        Select Case tipo.Codigo
            Case &H26 ' INTN
                tipo.Largo = r.ReadByte()
            Case &HA7, &HAF, &HE7, &HEF ' BIGVARCHAR, BIGCHAR, NVARCHAR, NCHAR
                tipo.Largo = r.ReadUInt16()
                r.ReadBytes(5) ' collation
            Case &HF3 ' TVP: type name, column metadata, optional metadata up to TVP_END_TOKEN
                For i As Integer = 1 To 3
                    r.ReadChars(r.ReadByte())
                Next
                Dim columnas As Integer = r.ReadUInt16()
                If columnas = &HFFFF Then columnas = 0
                For i As Integer = 1 To columnas
                    r.ReadBytes(6) ' UserType, Flags
                    tipo.Columnas.Add(LeeTipo(r))
                    r.ReadChars(r.ReadByte())
                Next
                Dim token As Byte = r.ReadByte()
                Do While token <> 0
                    Dim cuantos As Integer = r.ReadUInt16()
                    r.ReadBytes(cuantos * If(token = &H10, 3, 2)) ' TVP_ORDER_UNIQUE, TVP_COLUMN_ORDERING
                    token = r.ReadByte()
                Loop
            Case Else
                Throw New NotSupportedException("Tipo TDS " & tipo.Codigo)
        End Select
        Return tipo
    End Function

    ''' <summary>
    ''' Integer, String (char types trimmed of their padding), a List of the table-valued
    ''' parameter's rows as Object(), or Nothing for NULL.
    ''' </summary>
    Private Function LeeValor(ByVal r As BinaryReader, ByVal tipo As Tipo) As Object
        Select Case tipo.Codigo
            Case &H26
                Select Case r.ReadByte()
                    Case 0 : Return Nothing
                    Case 1 : Return CInt(r.ReadByte())
                    Case 2 : Return CInt(r.ReadInt16())
                    Case 4 : Return r.ReadInt32()
                    Case Else : Return CInt(r.ReadInt64())
                End Select
            Case &HF3
                Dim filas As New List(Of Object())
                Do While r.ReadByte() = 1 ' TVP_ROW_TOKEN, until TVP_END_TOKEN
                    filas.Add(tipo.Columnas.Select(Function(c) LeeValor(r, c)).ToArray())
                Loop
                Return filas
        End Select
        Dim bytes As Byte()
        If tipo.Largo = &HFFFF Then ' PLP: total length, then chunks up to a zero one
            If r.ReadUInt64() = UInt64.MaxValue Then Return Nothing
            Dim partes As New MemoryStream
            Dim parte As Integer = r.ReadInt32()
            Do While parte > 0
                partes.Write(r.ReadBytes(parte), 0, parte)
                parte = r.ReadInt32()
            Loop
            bytes = partes.ToArray()
        Else
            Dim largo As Integer = r.ReadUInt16()
            If largo = &HFFFF Then Return Nothing
            bytes = r.ReadBytes(largo)
        End If
        If tipo.Codigo = &HE7 OrElse tipo.Codigo = &HEF Then Return Encoding.Unicode.GetString(bytes).TrimEnd()
        Return Encoding.GetEncoding(1252).GetString(bytes).TrimEnd()
    End Function
End Module
