<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FPaquetes
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.dgvPaquetes = New System.Windows.Forms.DataGridView()
        Me.lab_periodo = New System.Windows.Forms.Label()
        Me.lab_puede_actualizar = New System.Windows.Forms.Label()
        Me.dgvMateriasDePaquetes = New System.Windows.Forms.DataGridView()
        Me.b_actualizar = New System.Windows.Forms.Button()
        Me.bActualiza = New System.Windows.Forms.Button()
        Me.timer_refrescar = New System.Windows.Forms.Timer(Me.components)
        Me.ConsultaPaquetesSaturadosBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.DataSet1 = New Mostrar_Listas_Espera.DataSet1()
        Me.Consulta_PaquetesSaturadosTableAdapter = New Mostrar_Listas_Espera.DataSet1TableAdapters.Consulta_PaquetesSaturadosTableAdapter()
        Me.Consulta_MateriasDePaquetesBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.Consulta_MateriasDePaquetesTableAdapter = New Mostrar_Listas_Espera.DataSet1TableAdapters.Consulta_MateriasDePaquetesTableAdapter()
        Me.labCapacidad = New System.Windows.Forms.Label()
        Me.nudCapacidad = New System.Windows.Forms.NumericUpDown()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lab_division = New System.Windows.Forms.Label()
        Me.b_regresar = New System.Windows.Forms.Button()
        CType(Me.dgvPaquetes, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dgvMateriasDePaquetes, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ConsultaPaquetesSaturadosBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DataSet1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Consulta_MateriasDePaquetesBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudCapacidad, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'dgvPaquetes
        '
        Me.dgvPaquetes.AllowUserToAddRows = False
        Me.dgvPaquetes.AllowUserToDeleteRows = False
        Me.dgvPaquetes.AllowUserToOrderColumns = True
        Me.dgvPaquetes.AllowUserToResizeColumns = False
        Me.dgvPaquetes.AllowUserToResizeRows = False
        Me.dgvPaquetes.BackgroundColor = System.Drawing.Color.White
        Me.dgvPaquetes.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.dgvPaquetes.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.dgvPaquetes.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.dgvPaquetes.Location = New System.Drawing.Point(15, 75)
        Me.dgvPaquetes.MultiSelect = False
        Me.dgvPaquetes.Name = "dgvPaquetes"
        Me.dgvPaquetes.ReadOnly = True
        Me.dgvPaquetes.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.dgvPaquetes.Size = New System.Drawing.Size(375, 356)
        Me.dgvPaquetes.TabIndex = 0
        '
        'lab_periodo
        '
        Me.lab_periodo.BackColor = System.Drawing.Color.White
        Me.lab_periodo.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lab_periodo.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lab_periodo.ForeColor = System.Drawing.Color.Black
        Me.lab_periodo.Location = New System.Drawing.Point(110, 15)
        Me.lab_periodo.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lab_periodo.Name = "lab_periodo"
        Me.lab_periodo.Size = New System.Drawing.Size(266, 32)
        Me.lab_periodo.TabIndex = 17
        Me.lab_periodo.Text = "Periodo"
        Me.lab_periodo.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lab_puede_actualizar
        '
        Me.lab_puede_actualizar.AutoSize = True
        Me.lab_puede_actualizar.BackColor = System.Drawing.Color.White
        Me.lab_puede_actualizar.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lab_puede_actualizar.Font = New System.Drawing.Font("Arial", 11.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lab_puede_actualizar.ForeColor = System.Drawing.Color.Blue
        Me.lab_puede_actualizar.Location = New System.Drawing.Point(23, 18)
        Me.lab_puede_actualizar.Name = "lab_puede_actualizar"
        Me.lab_puede_actualizar.Size = New System.Drawing.Size(2, 20)
        Me.lab_puede_actualizar.TabIndex = 18
        Me.lab_puede_actualizar.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'dgvMateriasDePaquetes
        '
        Me.dgvMateriasDePaquetes.AllowUserToAddRows = False
        Me.dgvMateriasDePaquetes.AllowUserToDeleteRows = False
        Me.dgvMateriasDePaquetes.AllowUserToResizeColumns = False
        Me.dgvMateriasDePaquetes.AllowUserToResizeRows = False
        Me.dgvMateriasDePaquetes.BackgroundColor = System.Drawing.Color.White
        Me.dgvMateriasDePaquetes.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.dgvMateriasDePaquetes.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.dgvMateriasDePaquetes.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.dgvMateriasDePaquetes.Location = New System.Drawing.Point(418, 75)
        Me.dgvMateriasDePaquetes.Name = "dgvMateriasDePaquetes"
        Me.dgvMateriasDePaquetes.ReadOnly = True
        Me.dgvMateriasDePaquetes.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.dgvMateriasDePaquetes.Size = New System.Drawing.Size(359, 280)
        Me.dgvMateriasDePaquetes.TabIndex = 21
        '
        'b_actualizar
        '
        Me.b_actualizar.BackgroundImage = My.Resources.Resources.Recargar
        Me.b_actualizar.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.b_actualizar.FlatAppearance.BorderColor = System.Drawing.Color.White
        Me.b_actualizar.FlatAppearance.BorderSize = 0
        Me.b_actualizar.FlatAppearance.MouseDownBackColor = System.Drawing.Color.White
        Me.b_actualizar.FlatAppearance.MouseOverBackColor = System.Drawing.Color.White
        Me.b_actualizar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.b_actualizar.ForeColor = System.Drawing.Color.White
        Me.b_actualizar.Location = New System.Drawing.Point(58, 12)
        Me.b_actualizar.Name = "b_actualizar"
        Me.b_actualizar.Size = New System.Drawing.Size(38, 33)
        Me.b_actualizar.TabIndex = 19
        Me.b_actualizar.UseVisualStyleBackColor = True
        '
        'bActualiza
        '
        Me.bActualiza.BackColor = System.Drawing.Color.White
        Me.bActualiza.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.bActualiza.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.bActualiza.ForeColor = System.Drawing.Color.Blue
        Me.bActualiza.Location = New System.Drawing.Point(599, 406)
        Me.bActualiza.Name = "bActualiza"
        Me.bActualiza.Size = New System.Drawing.Size(117, 25)
        Me.bActualiza.TabIndex = 22
        Me.bActualiza.Text = "Actualiza Cupo"
        Me.bActualiza.UseVisualStyleBackColor = False
        Me.bActualiza.Visible = False
        '
        'timer_refrescar
        '
        '
        'ConsultaPaquetesSaturadosBindingSource
        '
        Me.ConsultaPaquetesSaturadosBindingSource.DataMember = "Consulta_PaquetesSaturados"
        Me.ConsultaPaquetesSaturadosBindingSource.DataSource = Me.DataSet1
        '
        'DataSet1
        '
        Me.DataSet1.DataSetName = "DataSet1"
        Me.DataSet1.SchemaSerializationMode = System.Data.SchemaSerializationMode.IncludeSchema
        '
        'Consulta_PaquetesSaturadosTableAdapter
        '
        Me.Consulta_PaquetesSaturadosTableAdapter.ClearBeforeFill = True
        '
        'Consulta_MateriasDePaquetesBindingSource
        '
        Me.Consulta_MateriasDePaquetesBindingSource.DataMember = "Consulta_MateriasDePaquetes"
        Me.Consulta_MateriasDePaquetesBindingSource.DataSource = Me.DataSet1
        '
        'Consulta_MateriasDePaquetesTableAdapter
        '
        Me.Consulta_MateriasDePaquetesTableAdapter.ClearBeforeFill = True
        '
        'labCapacidad
        '
        Me.labCapacidad.AutoSize = True
        Me.labCapacidad.Location = New System.Drawing.Point(469, 410)
        Me.labCapacidad.Name = "labCapacidad"
        Me.labCapacidad.Size = New System.Drawing.Size(58, 13)
        Me.labCapacidad.TabIndex = 0
        Me.labCapacidad.Text = "Capacidad"
        Me.labCapacidad.Visible = False
        '
        'nudCapacidad
        '
        Me.nudCapacidad.BackColor = System.Drawing.Color.White
        Me.nudCapacidad.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.nudCapacidad.ForeColor = System.Drawing.Color.Black
        Me.nudCapacidad.Location = New System.Drawing.Point(533, 406)
        Me.nudCapacidad.Maximum = New Decimal(New Integer() {50, 0, 0, 0})
        Me.nudCapacidad.Name = "nudCapacidad"
        Me.nudCapacidad.Size = New System.Drawing.Size(41, 23)
        Me.nudCapacidad.TabIndex = 25
        Me.nudCapacidad.Visible = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.Red
        Me.Label1.Location = New System.Drawing.Point(75, 436)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(255, 15)
        Me.Label1.TabIndex = 26
        Me.Label1.Text = "No hay paquetes saturados por el momento..."
        Me.Label1.Visible = False
        '
        'lab_division
        '
        Me.lab_division.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lab_division.Location = New System.Drawing.Point(401, 0)
        Me.lab_division.Name = "lab_division"
        Me.lab_division.Size = New System.Drawing.Size(3, 459)
        Me.lab_division.TabIndex = 27
        Me.lab_division.Text = "l"
        Me.lab_division.Visible = False
        '
        'b_regresar
        '
        Me.b_regresar.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.b_regresar.FlatAppearance.BorderColor = System.Drawing.Color.White
        Me.b_regresar.FlatAppearance.MouseDownBackColor = System.Drawing.Color.White
        Me.b_regresar.FlatAppearance.MouseOverBackColor = System.Drawing.Color.White
        Me.b_regresar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.b_regresar.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.b_regresar.ForeColor = System.Drawing.Color.Blue
        Me.b_regresar.Location = New System.Drawing.Point(384, 24)
        Me.b_regresar.Name = "b_regresar"
        Me.b_regresar.Size = New System.Drawing.Size(38, 23)
        Me.b_regresar.TabIndex = 28
        Me.b_regresar.Text = "<--"
        Me.b_regresar.UseVisualStyleBackColor = True
        Me.b_regresar.Visible = False
        '
        'FPaquetes
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(791, 460)
        Me.Controls.Add(Me.b_regresar)
        Me.Controls.Add(Me.lab_division)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.nudCapacidad)
        Me.Controls.Add(Me.labCapacidad)
        Me.Controls.Add(Me.bActualiza)
        Me.Controls.Add(Me.dgvMateriasDePaquetes)
        Me.Controls.Add(Me.b_actualizar)
        Me.Controls.Add(Me.lab_periodo)
        Me.Controls.Add(Me.lab_puede_actualizar)
        Me.Controls.Add(Me.dgvPaquetes)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "FPaquetes"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Paquetes Saturados..."
        Me.TopMost = True
        CType(Me.dgvPaquetes, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dgvMateriasDePaquetes, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ConsultaPaquetesSaturadosBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DataSet1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Consulta_MateriasDePaquetesBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudCapacidad, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents dgvPaquetes As System.Windows.Forms.DataGridView
    Friend WithEvents b_actualizar As System.Windows.Forms.Button
    Friend WithEvents lab_periodo As System.Windows.Forms.Label
    Friend WithEvents lab_puede_actualizar As System.Windows.Forms.Label
    Friend WithEvents dgvMateriasDePaquetes As System.Windows.Forms.DataGridView
    Friend WithEvents ConsultaPaquetesSaturadosBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents DataSet1 As Mostrar_Listas_Espera.DataSet1
    Friend WithEvents Consulta_PaquetesSaturadosTableAdapter As Mostrar_Listas_Espera.DataSet1TableAdapters.Consulta_PaquetesSaturadosTableAdapter
    Friend WithEvents Consulta_MateriasDePaquetesBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents Consulta_MateriasDePaquetesTableAdapter As Mostrar_Listas_Espera.DataSet1TableAdapters.Consulta_MateriasDePaquetesTableAdapter
    Friend WithEvents bActualiza As System.Windows.Forms.Button
    Friend WithEvents timer_refrescar As System.Windows.Forms.Timer
    Friend WithEvents labCapacidad As System.Windows.Forms.Label
    Friend WithEvents nudCapacidad As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lab_division As System.Windows.Forms.Label
    Friend WithEvents b_regresar As System.Windows.Forms.Button
End Class
