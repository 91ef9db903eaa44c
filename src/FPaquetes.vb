' Lists the package rows returned by Consulta_PaquetesSaturados in a fixed-size window, and lets
' the user raise the capacity of every group in a chosen package through a stored procedure. Load
' fills two typed-dataset tables for the cycle and period, copies the packages into a code-built
' DataTable bound to dgvPaquetes, and starts a one-second timer that counts down from LIMITE and
' then re-queries. Clicking a package row filters the loaded subjects table into
' dgvMateriasDePaquetes and widens the form. bActualiza then sends the distinct group keys as a
' table parameter. The selected package keys are shared between the click handler and the update,
' and every refresh hides the detail controls and shrinks the form back.
Imports System.Data.SqlClient

Public Class FPaquetes

    ''' <summary>
    ''' Cycle and period are passed to both table-adapter queries and to the stored procedure. The
    ''' parameterless constructor sets them to fixed values.
    ''' </summary>
    Dim ciclo As String = ""
    Dim periodo As String = ""
    ''' <summary>
    ''' Index of the package row whose subjects are shown, or -1 for none. A second click on that
    ''' same index collapses the detail view.
    ''' </summary>
    Dim renglonSeleccionado As Short = -1
    ''' <summary>
    ''' One-shot request read by dgvPaquetes_Paint. It is set after each rebuild so the next paint
    ''' resizes the displayed rows, and is cleared there.
    ''' </summary>
    Dim ajusta_renglones As Boolean = True
    ''' <summary>
    ''' Gate for the whole form that only the two-argument constructor can set. A form built with
    ''' New() therefore loads nothing and closes itself in Shown.
    ''' </summary>
    Dim facultadValidad As Boolean = False
    ''' <summary>
    ''' Key of the selected package, copied from cell 2 of the clicked row together with level,
    ''' carrera and plan from cells 4, 0 and 3. bActualiza_Click refuses to run while it is empty.
    ''' </summary>
    Dim clavePaquete As String
    Dim nivel As Short
    Dim carrera As String
    Dim planEstudios As Short

    ''' <summary>
    ''' Seconds left before the automatic re-query, shown in lab_puede_actualizar. Load replaces the
    ''' initial 15 with LIMITE.
    ''' </summary>
    Dim contador_actualizar As Short = 15
    ''' <summary>
    ''' Request flag consumed by timer_refrescar_Tick. Setting it and then calling the tick forces
    ''' an immediate refresh.
    ''' </summary>
    Dim actualiza_consulta As Boolean = False
    ''' <summary>
    ''' With a 1000 ms timer this gives a refresh every 30 ticks: the count runs 29, 28 … 0, and the
    ''' tick that reaches 0 re-queries and restarts at 30.
    ''' </summary>
    Const LIMITE As Short = 30

    Public Sub New()

        ' Llamada necesaria para el diseñador.
        InitializeComponent()
        ciclo = "2019-2020"
        periodo = "s1"
        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
    End Sub

    ''' <summary>
    ''' Me.New runs first, so InitializeComponent and the default cycle and period are set before
    ''' the connection setting and the gate are written. Only the exact string "011" opens the gate;
    ''' any other value leaves the form inert.
    ''' </summary>
    Public Sub New(ByVal cadena As String, facultad As String)
        Me.New()
        My.Settings.ChangeConnectionString = cadena
        If facultad = "011" Then facultadValidad = True
    End Sub

    'Tamaños para las columnas per dgv
    Public Enum ANCHO_COLUMNA As Integer
        ''' <summary>
        ''' Codes for the ancho argument of Configura_Columna. SIN_ANCHO matches no Case there, so
        ''' such a column falls back to its MinimumWidth.
        ''' </summary>
        FILL = 0
        COLUMN_HEADER = 1
        DISPLAY_CELLS = 2
        ANCHO_75 = 3
        SIN_ANCHO = 100
    End Enum

    ''' <summary>
    ''' Nothing is loaded when the gate is closed or lab_periodo is empty; Shown then reports the
    ''' problem and closes the form.
    ''' </summary>
    Private Sub FPaquetes_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        If facultadValidad = False Then
            Exit Sub
        End If

        If lab_periodo.Text <> "" Then
            ' Both tables are filled up front, so later row clicks filter the subjects table in
            ' memory instead of querying again.
            Me.Consulta_PaquetesSaturadosTableAdapter.Fill(Me.DataSet1.Consulta_PaquetesSaturados, ciclo, periodo)
            Me.Consulta_MateriasDePaquetesTableAdapter.Fill(Me.DataSet1.Consulta_MateriasDePaquetes, ciclo, periodo)

            Inicia_DgvPaquetes()

            timer_refrescar.Interval = 1000 'hacerlo correr cada segundo
            timer_refrescar.Enabled = True
            ' timer_refrescar_Tick has no Handles clause, so this AddHandler is its only wiring to
            ' the timer.
            AddHandler timer_refrescar.Tick, AddressOf timer_refrescar_Tick

            contador_actualizar = LIMITE
            lab_puede_actualizar.Text = contador_actualizar.ToString
            lab_puede_actualizar.Refresh()
            Application.DoEvents()

            ' A width of 416 is the collapsed layout that shows only the package list. Equal
            ' minimum and maximum sizes stop the user from resizing it, and the click handler
            ' switches to 807 to reveal the subjects panel.
            Me.Size = New Size(416, 499)
            Me.MinimumSize = New Size(416, 499)
            Me.MaximumSize = New Size(416, 499)

            b_regresar.Visible = False
            b_regresar.Refresh()

            lab_division.Visible = False
            lab_division.Refresh()

            Application.DoEvents()

        End If


    End Sub

    ''' <summary>
    ''' Copies each package row into a fresh table bound to dgvPaquetes. Because that table is the
    ''' grid's DataSource, adding row i creates grid row i at once, which is why Rows(i) can be
    ''' styled inside the same loop. Returns False and shows Label1 when the query gave no rows.
    ''' </summary>
    Private Function Inicia_DgvPaquetes() As Boolean

        Dim dt As DataTable = Nothing
        If (DataSet1.Consulta_PaquetesSaturados IsNot Nothing AndAlso DataSet1.Consulta_PaquetesSaturados.Rows.Count > 0) Then
            Configura_DataGridView_para_Insertar_DgvPaquetes(dt, Me.dgvPaquetes)

            For i As Short = 0 To DataSet1.Consulta_PaquetesSaturados.Rows.Count - 1 Step 1
                dt = Inserta_Renglones_DataTablexCodigo_dgvPaquetes(DataSet1.Consulta_PaquetesSaturados.Rows(i), dt)
                ' Even indexes (0, 2, 4…) get the shaded background, which alternates the row
                ' colors.
                If (i Mod 2 = 0) Then
                    dgvPaquetes.Rows(i).DefaultCellStyle.BackColor = Color.FromArgb(214, 221, 231)
                End If

                dgvPaquetes.Rows(i).DefaultCellStyle.WrapMode = DataGridViewTriState.True

            Next
            Me.dgvPaquetes.SelectionMode = DataGridViewSelectionMode.FullRowSelect
            dgvPaquetes.ClearSelection()
            dgvPaquetes.Refresh()
            Me.b_actualizar.Focus()
            Me.Label1.Visible = False
            Return True
        Else
            MessageBox.Show("Por el momento no hay paquetes saturados, buscando...", "AVISO", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Me.Label1.Visible = True
            Return False
        End If
    End Function

    ''' <summary>
    ''' Same pattern as Inicia_DgvPaquetes, applied to the filtered subjects of one package. DT
    ''' comes from SelectDataTable, and empty input only shows a warning.
    ''' </summary>
    Private Function Inicia_DgvMateriasDePaquetes(ByVal DT As DataTable) As Boolean

        Dim dtMaterias As DataTable = Nothing
        If (DT IsNot Nothing AndAlso DT.Rows.Count > 0) Then
            Configura_DataGridView_para_Insertar_DgvMateriasDePaquetes(dtMaterias, Me.dgvMateriasDePaquetes)

            For i As Short = 0 To DT.Rows.Count - 1 Step 1
                dtMaterias = Inserta_Renglones_DataTablexCodigo_DgvMateriasDePaquetes(DT.Rows(i), dtMaterias)

                dgvMateriasDePaquetes.Rows(i).DefaultCellStyle.WrapMode = DataGridViewTriState.True

            Next
            Me.dgvMateriasDePaquetes.RowHeadersVisible = False
            dgvMateriasDePaquetes.SelectionMode = DataGridViewSelectionMode.RowHeaderSelect
            ' AllCells fits every row to its wrapped text, unlike the package grid, which resizes
            ' only displayed rows on paint and scroll.
            dgvMateriasDePaquetes.AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCells

            dgvMateriasDePaquetes.ClearSelection()
            dgvMateriasDePaquetes.Refresh()
            Me.b_actualizar.Focus()

            Return True
        Else
            MessageBox.Show("No hay materias en el paquete...", "AVISO", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

    End Function

    ''' <summary>
    ''' Adds one grid row built from a query row, renaming the source column nombre to carrera. The
    ''' same table is returned so callers can reassign it in their loops.
    ''' </summary>
    Private Function Inserta_Renglones_DataTablexCodigo_dgvPaquetes(ByVal obj As DataRow, ByVal DT_gridview As DataTable) As DataTable

        Dim row As DataRow = DT_gridview.NewRow()

        row("clave_carrera") = obj("clave_carrera")
        row("carrera") = obj("nombre")
        row("clave_paquete") = obj("clave_paquete")
        row("clave_plan_estudios") = obj("clave_plan_estudios")
        row("nivel") = obj("nivel")

        DT_gridview.Rows.Add(row)
        Return DT_gridview

    End Function

    ''' <summary>
    ''' clave_grupo is stored in combined form: materia MAT1 and group 02 give MAT1-02.
    ''' bActualiza_Click later reads this combined text from cell 2 and sends it to the database.
    ''' </summary>
    Private Function Inserta_Renglones_DataTablexCodigo_DgvMateriasDePaquetes(ByVal obj As DataRow, ByVal DT_gridview As DataTable) As DataTable

        Dim row As DataRow = DT_gridview.NewRow()

        row("clave_materia") = obj("clave_materia")
        row("nombre") = obj("nombre")
        row("clave_grupo") = obj("clave_materia") & "-" & obj("clave_grupo")
        row("cupo") = obj("cupo")

        DT_gridview.Rows.Add(row)
        Return DT_gridview

    End Function

    ''' <summary>
    ''' ByRef lets the caller receive the new table in DT_datagrid. An old binding and its columns
    ''' are torn down only when the grid still has rows. The new binding yields grid columns named
    ''' after the DataColumns, which Prepara_Columnas_DataGridViewPaquetes then looks up by name.
    ''' </summary>
    Private Sub Configura_DataGridView_para_Insertar_DgvPaquetes(ByRef DT_datagrid As DataTable, ByRef dgv_datos As DataGridView)
        If (dgv_datos IsNot Nothing AndAlso dgv_datos.Rows.Count > 0) Then
            dgv_datos.DataSource = Nothing
            dgv_datos.Rows.Clear()
            dgv_datos.Columns.Clear()
        End If
        DT_datagrid = Crea_Columnas_DataTablexCodigo_Paquetes()
        dgv_datos.DataSource = Nothing
        dgv_datos.DataSource = DT_datagrid
        dgv_datos = Prepara_Columnas_DataGridViewPaquetes(dgv_datos)
    End Sub

    ''' <summary>
    ''' Same steps for the subjects grid and its four columns.
    ''' </summary>
    Private Sub Configura_DataGridView_para_Insertar_DgvMateriasDePaquetes(ByRef DT_datagrid As DataTable, ByRef dgv_datos As DataGridView)
        If (dgv_datos IsNot Nothing AndAlso dgv_datos.Rows.Count > 0) Then
            dgv_datos.DataSource = Nothing
            dgv_datos.Rows.Clear()
            dgv_datos.Columns.Clear()
        End If
        DT_datagrid = Crea_Columnas_DataTablexCodigo_MateriasDePaquetes()
        dgv_datos.DataSource = Nothing
        dgv_datos.DataSource = DT_datagrid
        dgv_datos = Prepara_Columnas_DataGridViewMateriasDePaquetes(dgv_datos)
    End Sub

    ''' <summary>
    ''' Column order matters because the click handler reads cells 0, 2, 3 and 4 by position as
    ''' carrera key, package key, plan and level. No column accepts DBNull, so a null in the query
    ''' result throws when the row is added. The two Int16 columns need values that convert to a
    ''' 16-bit integer.
    ''' </summary>
    Private Function Crea_Columnas_DataTablexCodigo_Paquetes() As DataTable
        Dim DT As New DataTable("Datos")
        Dim Dc As DataColumn = Nothing

        Dc = New DataColumn("clave_carrera")
        Dc.DataType = System.Type.GetType("System.String")
        Dc.AllowDBNull = False
        Dc.ReadOnly = False
        DT.Columns.Add(Dc) '0

        Dc = New DataColumn("carrera")
        Dc.DataType = System.Type.GetType("System.String")
        Dc.AllowDBNull = False
        Dc.ReadOnly = False
        DT.Columns.Add(Dc) '1

        Dc = New DataColumn("clave_paquete")
        Dc.DataType = System.Type.GetType("System.String")
        Dc.AllowDBNull = False
        Dc.ReadOnly = False
        DT.Columns.Add(Dc) '2

        Dc = New DataColumn("clave_plan_estudios")
        Dc.DataType = System.Type.GetType("System.Int16") 'Int16
        Dc.AllowDBNull = False
        Dc.ReadOnly = False
        DT.Columns.Add(Dc) '3

        Dc = New DataColumn("nivel")
        Dc.DataType = System.Type.GetType("System.Int16")
        Dc.AllowDBNull = False
        Dc.ReadOnly = False
        DT.Columns.Add(Dc) '4

        Return DT
    End Function

    ''' <summary>
    ''' Cell 2 (clave_grupo) is read by position in bActualiza_Click. cupo is Int16 and, like the
    ''' other columns, cannot be null.
    ''' </summary>
    Private Function Crea_Columnas_DataTablexCodigo_MateriasDePaquetes() As DataTable
        Dim DT As New DataTable("Datos")
        Dim Dc As DataColumn = Nothing

        Dc = New DataColumn("clave_materia")
        Dc.DataType = System.Type.GetType("System.String")
        Dc.AllowDBNull = False
        Dc.ReadOnly = False
        DT.Columns.Add(Dc) '0

        Dc = New DataColumn("nombre")
        Dc.DataType = System.Type.GetType("System.String")
        Dc.AllowDBNull = False
        Dc.ReadOnly = False
        DT.Columns.Add(Dc) '1

        Dc = New DataColumn("clave_grupo")
        Dc.DataType = System.Type.GetType("System.String")
        Dc.AllowDBNull = False
        Dc.ReadOnly = False
        DT.Columns.Add(Dc) '2

        Dc = New DataColumn("cupo")
        Dc.DataType = System.Type.GetType("System.Int16")
        Dc.AllowDBNull = False
        Dc.ReadOnly = False
        DT.Columns.Add(Dc) '3

        Return DT
    End Function

    ''' <summary>
    ''' The first column stays hidden, yet the carrera key is still read from its cell for the
    ''' subjects filter and the update.
    ''' </summary>
    Private Function Prepara_Columnas_DataGridViewPaquetes(ByRef dgv_datos As DataGridView) As DataGridView

        dgv_datos = Configura_Columna(dgv_datos, "clave_carrera", "clave_carrera", False, True, DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.MiddleCenter, ANCHO_COLUMNA.SIN_ANCHO)
        dgv_datos = Configura_Columna(dgv_datos, "carrera", "Carrera", True, True, DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.MiddleCenter, ANCHO_COLUMNA.FILL)
        dgv_datos = Configura_Columna(dgv_datos, "clave_paquete", "Paquete", True, True, DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.MiddleLeft, ANCHO_COLUMNA.COLUMN_HEADER)
        dgv_datos = Configura_Columna(dgv_datos, "clave_plan_estudios", "Plan Estudios", True, True, DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.MiddleCenter, ANCHO_COLUMNA.COLUMN_HEADER)
        dgv_datos = Configura_Columna(dgv_datos, "nivel", "Nivel", True, True, DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.MiddleCenter, ANCHO_COLUMNA.COLUMN_HEADER)

        Return dgv_datos
    End Function

    ''' <summary>
    ''' The hidden clave_materia column keeps the key in the table while only name, group and
    ''' capacity are shown.
    ''' </summary>
    Private Function Prepara_Columnas_DataGridViewMateriasDePaquetes(ByRef dgv_datos As DataGridView) As DataGridView

        dgv_datos = Configura_Columna(dgv_datos, "clave_materia", "clave_materia", False, True, DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.MiddleCenter, ANCHO_COLUMNA.SIN_ANCHO)
        dgv_datos = Configura_Columna(dgv_datos, "nombre", "Materia", True, True, DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.MiddleLeft, ANCHO_COLUMNA.FILL)
        dgv_datos = Configura_Columna(dgv_datos, "clave_grupo", "Grupo", True, True, DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.MiddleCenter, ANCHO_COLUMNA.ANCHO_75)
        dgv_datos = Configura_Columna(dgv_datos, "cupo", "Cupo", True, True, DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.MiddleCenter, ANCHO_COLUMNA.ANCHO_75)

        Return dgv_datos
    End Function

    ''' <summary>
    ''' Styles one column by name and sets its width mode; the column must exist or the indexer
    ''' throws. Sorting is disabled, which keeps grid row order equal to table row order, so
    ''' position-based styling and cell reads stay aligned. The grid font is set again on every
    ''' call.
    ''' </summary>
    Private Function Configura_Columna(ByRef dvg_datos As DataGridView, ByVal col_nombre As String, ByVal encabezado As String, ByVal visible As Boolean, ByVal solo_lectura As Boolean, ByVal align_header As DataGridViewContentAlignment, ByVal align_cell As DataGridViewContentAlignment, Optional ByVal ancho As Short = 0) As DataGridView

        dvg_datos.Font = New Font("ARIAL", 8)
        dvg_datos.Columns(col_nombre).HeaderCell.Style.Alignment = align_header
        dvg_datos.Columns(col_nombre).DefaultCellStyle.Alignment = align_cell
        dvg_datos.Columns(col_nombre).SortMode = DataGridViewColumnSortMode.NotSortable
        dvg_datos.Columns(col_nombre).Visible = visible
        dvg_datos.Columns(col_nombre).HeaderText = encabezado
        dvg_datos.Columns(col_nombre).ReadOnly = solo_lectura

        ' ancho is a Short compared numerically against the Integer enum values. For example,
        ' ANCHO_75 (3) sets a fixed 75-pixel width, while SIN_ANCHO (100) falls to Case Else.
        Select Case ancho
            Case ANCHO_COLUMNA.FILL
                dvg_datos.Columns(col_nombre).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                dvg_datos.Columns(col_nombre).DefaultCellStyle.Padding = New Padding(5, 0, 0, 0)
            Case ANCHO_COLUMNA.COLUMN_HEADER
                dvg_datos.Columns(col_nombre).AutoSizeMode = DataGridViewAutoSizeColumnMode.ColumnHeader
            Case ANCHO_COLUMNA.DISPLAY_CELLS
                dvg_datos.Columns(col_nombre).AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells
            Case ANCHO_COLUMNA.ANCHO_75
                dvg_datos.Columns(col_nombre).Width = 75
            Case Else
                dvg_datos.Columns(col_nombre).Width = dvg_datos.Columns(col_nombre).MinimumWidth
        End Select

        Return dvg_datos
    End Function

    ''' <summary>
    ''' Header clicks (RowIndex -1) are ignored. Clicking the row that is already open collapses the
    ''' detail, and clicking any other row opens it, so one handler toggles both ways.
    ''' </summary>
    Private Sub dgvPaquetes_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles dgvPaquetes.CellClick

        If e.RowIndex < 0 Then Exit Sub

        If renglonSeleccionado <> -1 Then
            If renglonSeleccionado = e.RowIndex Then
                DirectCast(sender, DataGridView).ClearSelection()
                Me.b_actualizar.Focus()
                renglonSeleccionado = -1

                dgvMateriasDePaquetes.Visible = False
                bActualiza.Visible = False
                labCapacidad.Visible = False
                nudCapacidad.Value = 0
                nudCapacidad.Visible = False
                clavePaquete = ""
                nivel = 0
                carrera = ""
                planEstudios = 0


                Application.DoEvents()

                Me.Size = New Size(416, 499)
                Me.MinimumSize = New Size(416, 499)
                Me.MaximumSize = New Size(416, 499)

                b_regresar.Visible = False
                b_regresar.Refresh()

                lab_division.Visible = False
                lab_division.Refresh()

                Application.DoEvents()
                Exit Sub
            End If
        End If
        renglonSeleccionado = e.RowIndex

        ' Matches the clicked row's package, carrera, plan and level against the subjects table,
        ' whose carrera column is clave_carrera_materia. Text values are quoted and numbers are
        ' not: keys P1 and C01 with plan 2 and level 3 give clave_paquete = 'P1' and
        ' clave_carrera_materia = 'C01' and clave_plan_estudios = 2 and nivel = 3.
        Dim filtroSearch As String = "clave_paquete = '" & DirectCast(sender, DataGridView).Rows(e.RowIndex).Cells(2).Value & "' and clave_carrera_materia = '" & DirectCast(sender, DataGridView).Rows(e.RowIndex).Cells(0).Value & "' and clave_plan_estudios = " & DirectCast(sender, DataGridView).Rows(e.RowIndex).Cells(3).Value & " and nivel = " & DirectCast(sender, DataGridView).Rows(e.RowIndex).Cells(4).Value

        ' Saved for bActualiza_Click; the cell values are converted implicitly to String and
        ' Short.
        clavePaquete = DirectCast(sender, DataGridView).Rows(e.RowIndex).Cells(2).Value
        nivel = DirectCast(sender, DataGridView).Rows(e.RowIndex).Cells(4).Value
        carrera = DirectCast(sender, DataGridView).Rows(e.RowIndex).Cells(0).Value
        planEstudios = DirectCast(sender, DataGridView).Rows(e.RowIndex).Cells(3).Value

        ' Filters the in-memory table filled in Load or after an update, so no query runs per
        ' click.
        Dim DT As DataTable = SelectDataTable(DataSet1.Consulta_MateriasDePaquetes, filtroSearch, Sort:="")

        If DT IsNot Nothing AndAlso DT.Rows.Count > 0 Then

            Inicia_DgvMateriasDePaquetes(DT)
            dgvMateriasDePaquetes.Visible = True
            bActualiza.Visible = True
            labCapacidad.Visible = True
            nudCapacidad.Value = 0
            nudCapacidad.Visible = True


            Application.DoEvents()

            ' A width of 807 reveals the subjects panel beside the package list.
            Me.Size = New Size(807, 499)
            Me.MinimumSize = New Size(807, 499)
            Me.MaximumSize = New Size(807, 499)

            b_regresar.Visible = True
            b_regresar.Refresh()

            lab_division.Visible = True
            lab_division.Refresh()

            Application.DoEvents()

        Else
            ' No subjects matched, so the keys are cleared and the update button is hidden, and
            ' the form collapses before the notice.
            dgvMateriasDePaquetes.Visible = False
            bActualiza.Visible = False
            labCapacidad.Visible = False
            nudCapacidad.Value = 0
            nudCapacidad.Visible = False
            clavePaquete = ""
            nivel = 0
            carrera = ""
            planEstudios = 0
            Application.DoEvents()

            Me.Size = New Size(416, 499)
            Me.MinimumSize = New Size(416, 499)
            Me.MaximumSize = New Size(416, 499)

            b_regresar.Visible = False
            b_regresar.Refresh()

            lab_division.Visible = False
            lab_division.Refresh()

            Application.DoEvents()

            MessageBox.Show("No fueron encontradas las materias del paquete", "AVISO", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

    End Sub

    ''' <summary>
    ''' Returns a new table with dt's schema (Clone copies no rows) holding copies of the rows that
    ''' match filter, leaving the source table untouched. No match gives an empty table, which the
    ''' caller treats as no subjects.
    ''' </summary>
    Public Function SelectDataTable(ByVal dt As DataTable, ByVal filter As String, ByVal sort As String) As DataTable
        Dim dtClone As DataTable = dt.Clone
        Dim dataRows As DataRow() = dt.Select(filter)
        For Each row As DataRow In dataRows
            dtClone.ImportRow(row)
        Next
        Return dtClone
    End Function

    ''' <summary>
    ''' Builds a one-column table of distinct combined group keys from the subjects grid, then
    ''' passes it with the package keys and the new capacity to the stored procedure. A zero
    ''' capacity or no selected package stops before any database work.
    ''' </summary>
    Private Sub bActualiza_Click(sender As Object, e As EventArgs) Handles bActualiza.Click 'transaccion ActualizaPaquete_CuposClavesMaterias
        Dim resultado As Boolean = True
        Dim paquete As New DataTable

        If clavePaquete <> "" Then

            paquete.Columns.Add("valor1", System.Type.GetType("System.String"))

            If nudCapacidad.Value <> 0 Then
                For index As Short = 0 To dgvMateriasDePaquetes.Rows.Count - 1
                    ' Cell 2 holds the combined clave_grupo text; RegresaTablaParam skips keys
                    ' already added.
                    paquete = RegresaTablaParam(dgvMateriasDePaquetes.Rows(index).Cells(2).Value, paquete)
                Next
                ' nudCapacidad.Value is a Decimal. Convert.ToInt16 rounds it, to even on a tie,
                ' and throws beyond the Int16 range.
                resultado = ActualizaPaquete_CuposClavesMaterias_BD(paquete, ciclo, periodo, carrera, Convert.ToInt16(nudCapacidad.Value), clavePaquete, planEstudios, nivel, New SqlConnection(My.Settings.escolarConnectionString))

                If resultado = False Then
                    MessageBox.Show("Ocurrió un error al actualizar los cupos", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Else
                    Application.DoEvents()
                    actualiza_consulta = True
                    ' Calling the tick with the flag set re-queries the package list, restarts the
                    ' countdown and collapses the form. The subjects table is refilled afterwards
                    ' so the next row click filters current capacities.
                    timer_refrescar_Tick(sender, e)

                    Me.Consulta_MateriasDePaquetesTableAdapter.Fill(Me.DataSet1.Consulta_MateriasDePaquetes, ciclo, periodo)
                    MessageBox.Show("Datos actualizados correctamente", "AVISO", MessageBoxButtons.OK, MessageBoxIcon.Information)

                    bActualiza.Visible = False
                End If
            Else
                MessageBox.Show("no hay cupo que aumentar", "AVISO", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        Else
            MessageBox.Show("No son válidos los datos seleccionados", "AVISO", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

    End Sub

    ''' <summary>
    ''' Manual refresh: the tick first decrements the counter once, for example from 17 to 16, and
    ''' then the flag resets it to LIMITE and re-queries.
    ''' </summary>
    Private Sub b_actualizar_Click(sender As Object, e As EventArgs) Handles b_actualizar.Click
        Application.DoEvents()
        actualiza_consulta = True
        ajusta_renglones = True 'para que se ajuste los renglones
        timer_refrescar_Tick(sender, e)
    End Sub

    ''' <summary>
    ''' Runs each second from the timer and also directly from both update buttons. The countdown
    ''' branch and the flag branch both restore LIMITE, so a tick that reaches 0 re-queries once and
    ''' starts the next 30-second wait.
    ''' </summary>
    Private Sub timer_refrescar_Tick(sender As Object, e As EventArgs)

        If contador_actualizar > 0 Then
            contador_actualizar -= 1
            lab_puede_actualizar.Text = contador_actualizar.ToString
            lab_puede_actualizar.Refresh()
        End If
        ' Reaching 0 turns the countdown into a refresh request, which is handled just below
        ' within the same tick.
        If contador_actualizar = 0 Then
            contador_actualizar = LIMITE
            actualiza_consulta = True

            renglonSeleccionado = -1
            dgvMateriasDePaquetes.Visible = False
            bActualiza.Visible = False
            labCapacidad.Visible = False
            nudCapacidad.Value = 0
            nudCapacidad.Visible = False
        End If

        If actualiza_consulta Then
            actualiza_consulta = False
            contador_actualizar = LIMITE
            lab_puede_actualizar.Text = contador_actualizar.ToString
            lab_puede_actualizar.Refresh()
            ajusta_renglones = True 'para que se ajuste los renglones
            ' The re-query rebuilds dgvPaquetes, so an open selection no longer refers to shown
            ' data; the detail controls are hidden and the form is collapsed to match.
            Actualiza_Alumnos_Inscritos_Pantalla()

            renglonSeleccionado = -1
            dgvMateriasDePaquetes.Visible = False
            bActualiza.Visible = False
            labCapacidad.Visible = False
            nudCapacidad.Value = 0
            nudCapacidad.Visible = False

            Application.DoEvents()

            Me.Size = New Size(416, 499)
            Me.MinimumSize = New Size(416, 499)
            Me.MaximumSize = New Size(416, 499)

            b_regresar.Visible = False
            b_regresar.Refresh()

            lab_division.Visible = False
            lab_division.Refresh()

            Application.DoEvents()
        End If

        ' Label1 marks an empty package list and is updated on every tick, so it follows the
        ' latest re-query.
        If dgvPaquetes.RowCount > 0 Then
            Me.Label1.Visible = False
        Else
            Me.Label1.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Refills the packages table and rebuilds dgvPaquetes the same way as Inicia_DgvPaquetes, but
    ''' without the empty-result message, so periodic ticks raise no dialog. When the query returns
    ''' no rows, the grid is left unbound.
    ''' </summary>
    Private Sub Actualiza_Alumnos_Inscritos_Pantalla()

        Me.Consulta_PaquetesSaturadosTableAdapter.Fill(Me.DataSet1.Consulta_PaquetesSaturados, ciclo, periodo)

        Dim dt As DataTable = Nothing

        Me.dgvPaquetes.DataSource = Nothing

        If (DataSet1.Consulta_PaquetesSaturados IsNot Nothing AndAlso DataSet1.Consulta_PaquetesSaturados.Rows.Count > 0) Then
            Configura_DataGridView_para_Insertar_DgvPaquetes(dt, Me.dgvPaquetes)

            For i As Short = 0 To DataSet1.Consulta_PaquetesSaturados.Rows.Count - 1 Step 1
                dt = Inserta_Renglones_DataTablexCodigo_dgvPaquetes(DataSet1.Consulta_PaquetesSaturados.Rows(i), dt)
                If (i Mod 2 = 0) Then
                    dgvPaquetes.Rows(i).DefaultCellStyle.BackColor = Color.FromArgb(214, 221, 231)
                End If

                dgvPaquetes.Rows(i).DefaultCellStyle.WrapMode = DataGridViewTriState.True

            Next
            Me.dgvPaquetes.SelectionMode = DataGridViewSelectionMode.FullRowSelect
            dgvPaquetes.ClearSelection()
            dgvPaquetes.Refresh()
            Me.b_actualizar.Focus()

        End If

    End Sub

    ''' <summary>
    ''' The flag is cleared before resizing, so the repaint caused by AutoResizeRows does not resize
    ''' again; only rows on screen are measured.
    ''' </summary>
    Private Sub dgvPaquetes_Paint(sender As Object, e As PaintEventArgs) Handles dgvPaquetes.Paint
        If ajusta_renglones = True Then
            ajusta_renglones = False
            dgvPaquetes.AutoResizeRows(DataGridViewAutoSizeRowsMode.DisplayedCells)
        End If
    End Sub

    ''' <summary>
    ''' DisplayedCells sizes only the rows visible at that moment, so rows scrolled into view are
    ''' measured here.
    ''' </summary>
    Private Sub dgvPaquetes_Scroll(sender As Object, e As ScrollEventArgs) Handles dgvPaquetes.Scroll
        dgvPaquetes.AutoResizeRows(DataGridViewAutoSizeRowsMode.DisplayedCells)
    End Sub

    ''' <summary>
    ''' Appends claveMateria to the first column of dataTablee unless an equal value is already
    ''' there, found by a linear scan. For example, keys A-1, A-1 and B-2 leave two rows. Returns
    ''' the same table for reassignment in the caller's loop.
    ''' </summary>
    Private Function RegresaTablaParam(ByVal claveMateria As String, ByVal dataTablee As DataTable) As DataTable

        If dataTablee IsNot Nothing AndAlso dataTablee.Rows.Count > 0 Then
            Dim band As Boolean = False
            For index As Short = 0 To dataTablee.Rows.Count - 1
                If dataTablee.Rows(index)(0) = claveMateria Then
                    band = True
                    Exit For
                End If
            Next
            If band = False Then
                dataTablee.Rows.Add(New Object() {claveMateria})
            End If
        Else
            dataTablee.Rows.Add(New Object() {claveMateria})
        End If

        Return dataTablee
    End Function

    ''' <summary>
    ''' Runs the stored procedure through a SqlDataAdapter so its single result row can be read as a
    ''' status code; Fill opens the closed connection and closes it again. Only a status of 2
    ''' returns True. The statuses -1, 1 and 0 show their own messages, and any other value, an
    ''' empty result or a caught SqlException returns False. Other exception types are not caught
    ''' here.
    ''' </summary>
    Public Function ActualizaPaquete_CuposClavesMaterias_BD(ByVal dtClaveGrupo As DataTable, ByVal ciclo As String, ByVal periodo As String, ByVal carrera As String, ByVal capacidad As Short, ByVal clave_paquete As String, ByVal plan As Short, ByVal nivel As Short, ByVal sqlconexion As SqlConnection) As Boolean

        Dim tabla As New DataTable
        Dim da As SqlDataAdapter = New SqlDataAdapter("ActualizaPaquete_CuposClavesMaterias", sqlconexion)

        da.SelectCommand.CommandType = CommandType.StoredProcedure



        ' Char and VarChar sizes must fit the values: the cycle text has 9 characters and the
        ' period has 2.
        da.SelectCommand.Parameters.Add(New SqlParameter("@ciclo", SqlDbType.Char, 9))
        da.SelectCommand.Parameters("@ciclo").Value = ciclo

        da.SelectCommand.Parameters.Add(New SqlParameter("@periodo", SqlDbType.Char, 2))
        da.SelectCommand.Parameters("@periodo").Value = periodo

        da.SelectCommand.Parameters.Add(New SqlParameter("@carrera", SqlDbType.Char, 3))
        da.SelectCommand.Parameters("@carrera").Value = carrera

        da.SelectCommand.Parameters.Add(New SqlParameter("@cupo", SqlDbType.Int, 3))
        da.SelectCommand.Parameters("@cupo").Value = capacidad

        da.SelectCommand.Parameters.Add(New SqlParameter("@plan", SqlDbType.Int, 4))
        da.SelectCommand.Parameters("@plan").Value = plan

        da.SelectCommand.Parameters.Add(New SqlParameter("@nivel", SqlDbType.Int, 2))
        da.SelectCommand.Parameters("@nivel").Value = nivel ' va 1 o mayor

        da.SelectCommand.Parameters.Add(New SqlParameter("@clave_paquete", SqlDbType.VarChar, 2))
        da.SelectCommand.Parameters("@clave_paquete").Value = clave_paquete
        ' The DataTable goes as a table-valued parameter whose single column valor1 holds the
        ' combined group keys.
        da.SelectCommand.Parameters.AddWithValue("@param", dtClaveGrupo)

        Try
            da.Fill(tabla)
            da.Dispose()
            sqlconexion.Close()
            If tabla IsNot Nothing AndAlso tabla.Rows.Count > 0 Then
                ' The status cell is compared late-bound as a number.
                If tabla.Rows(0)(0) = 2 Then '<'todo correcto 2>
                    Return True
                ElseIf tabla.Rows(0)(0) = -1 Then
                    MessageBox.Show("Ocurrió una excepción al intentar actualizar", "AVISO", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                ElseIf tabla.Rows(0)(0) = 1 Then ' de triggers 1>
                    MessageBox.Show("No se logró actualizar el paquete", "AVISO", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                ElseIf tabla.Rows(0)(0) = 0 Then ' de triggers 0 No esta disponoble
                    MessageBox.Show("No esta disponoble el paquete para ser actualizado", "AVISO", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If
            End If
            tabla = Nothing
        Catch s As SqlException
            MessageBox.Show(s.ToString, "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
            tabla = Nothing
        End Try
        ' Closing after the Try releases the connection on the exception path as well.
        If sqlconexion.State = ConnectionState.Open Then sqlconexion.Close()
        da.Dispose()
        sqlconexion.Close()
        Return False
    End Function

    ''' <summary>
    ''' Runs after Load, which skipped all work in both failure cases, so the form closes without
    ''' having queried anything.
    ''' </summary>
    Private Sub FPaquetes_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        If facultadValidad = False Then
            MessageBox.Show("Aplicación no válida...", "AVISO", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Close()
            Exit Sub
        End If
        If lab_periodo.Text = "" Then
            MessageBox.Show("NO Se encontró Calendario de Inscripciones", "AVISO", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Close()
        End If
    End Sub

    Private Sub bActualiza_MouseHover(sender As Object, e As EventArgs)

    End Sub

    ''' <summary>
    ''' Together with MouseMove, swaps the button to white on blue while the pointer is over it, and
    ''' back to blue on white when it leaves.
    ''' </summary>
    Private Sub bActualiza_MouseLeave(sender As Object, e As EventArgs) Handles bActualiza.MouseLeave
        DirectCast(sender, Button).ForeColor = Color.Blue
        DirectCast(sender, Button).BackColor = Color.White
    End Sub

    ''' <summary>
    ''' Collapses to the package list and clears the selection without hiding the subject controls
    ''' or clearing the package keys. Those controls just fall outside the narrower form until the
    ''' next row click or refresh.
    ''' </summary>
    Private Sub b_regresar_Click(sender As Object, e As EventArgs) Handles b_regresar.Click
        Application.DoEvents()

        Me.Size = New Size(416, 499)
        Me.MinimumSize = New Size(416, 499)
        Me.MaximumSize = New Size(416, 499)

        b_regresar.Visible = False
        b_regresar.Refresh()

        lab_division.Visible = False
        lab_division.Refresh()

        renglonSeleccionado = -1

        dgvPaquetes.ClearSelection()
        dgvPaquetes.Refresh()

        b_actualizar.Focus()

        Application.DoEvents()
    End Sub

    Private Sub bActualiza_MouseMove(sender As Object, e As MouseEventArgs) Handles bActualiza.MouseMove
        DirectCast(sender, Button).ForeColor = Color.White
        DirectCast(sender, Button).BackColor = Color.Blue
    End Sub
End Class
