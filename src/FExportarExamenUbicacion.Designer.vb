<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FExportarExamenUbicacion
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
        Me.dgv_inscripciones = New System.Windows.Forms.DataGridView()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.b_exportar = New System.Windows.Forms.Button()
        Me.cb_ciclo_escolar = New System.Windows.Forms.ComboBox()
        Me.CiclosEscolares1BindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.DataSet1 = New Exportar_ZALTANO.DataSet1()
        Me.DataSet1BindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.gb_inscripciones = New System.Windows.Forms.GroupBox()
        Me.lab_estado = New System.Windows.Forms.Label()
        Me.lab_ruta = New System.Windows.Forms.Label()
        Me.lab_detalle_ciclo = New System.Windows.Forms.Label()
        Me.CiclosEscolares1TableAdapter = New Exportar_ZALTANO.DataSet1TableAdapters.CiclosEscolares1TableAdapter()
        CType(Me.dgv_inscripciones, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CiclosEscolares1BindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DataSet1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DataSet1BindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'dgv_inscripciones
        '
        Me.dgv_inscripciones.AllowUserToAddRows = False
        Me.dgv_inscripciones.AllowUserToDeleteRows = False
        Me.dgv_inscripciones.AllowUserToResizeRows = False
        Me.dgv_inscripciones.BackgroundColor = System.Drawing.Color.White
        Me.dgv_inscripciones.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.dgv_inscripciones.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgv_inscripciones.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.dgv_inscripciones.Location = New System.Drawing.Point(35, 116)
        Me.dgv_inscripciones.Name = "dgv_inscripciones"
        Me.dgv_inscripciones.Size = New System.Drawing.Size(813, 444)
        Me.dgv_inscripciones.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(27, 39)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(81, 15)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Ciclo Escolar"
        '
        'b_exportar
        '
        Me.b_exportar.BackColor = System.Drawing.Color.White
        Me.b_exportar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.b_exportar.ForeColor = System.Drawing.Color.Blue
        Me.b_exportar.Location = New System.Drawing.Point(782, 592)
        Me.b_exportar.Name = "b_exportar"
        Me.b_exportar.Size = New System.Drawing.Size(87, 27)
        Me.b_exportar.TabIndex = 2
        Me.b_exportar.Text = "Exportar"
        Me.b_exportar.UseVisualStyleBackColor = False
        Me.b_exportar.Visible = False
        '
        'cb_ciclo_escolar
        '
        Me.cb_ciclo_escolar.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.cb_ciclo_escolar.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cb_ciclo_escolar.BackColor = System.Drawing.Color.White
        Me.cb_ciclo_escolar.DataSource = Me.CiclosEscolares1BindingSource
        Me.cb_ciclo_escolar.DisplayMember = "ciclo1"
        Me.cb_ciclo_escolar.Font = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cb_ciclo_escolar.ForeColor = System.Drawing.Color.Blue
        Me.cb_ciclo_escolar.FormattingEnabled = True
        Me.cb_ciclo_escolar.Location = New System.Drawing.Point(118, 34)
        Me.cb_ciclo_escolar.Name = "cb_ciclo_escolar"
        Me.cb_ciclo_escolar.Size = New System.Drawing.Size(127, 24)
        Me.cb_ciclo_escolar.TabIndex = 3
        Me.cb_ciclo_escolar.ValueMember = "ciclo2"
        '
        'CiclosEscolares1BindingSource
        '
        Me.CiclosEscolares1BindingSource.DataMember = "CiclosEscolares1"
        Me.CiclosEscolares1BindingSource.DataSource = Me.DataSet1
        '
        'DataSet1
        '
        Me.DataSet1.DataSetName = "DataSet1"
        Me.DataSet1.SchemaSerializationMode = System.Data.SchemaSerializationMode.IncludeSchema
        '
        'DataSet1BindingSource
        '
        Me.DataSet1BindingSource.DataSource = Me.DataSet1
        Me.DataSet1BindingSource.Position = 0
        '
        'gb_inscripciones
        '
        Me.gb_inscripciones.Location = New System.Drawing.Point(15, 86)
        Me.gb_inscripciones.Name = "gb_inscripciones"
        Me.gb_inscripciones.Size = New System.Drawing.Size(856, 497)
        Me.gb_inscripciones.TabIndex = 4
        Me.gb_inscripciones.TabStop = False
        Me.gb_inscripciones.Text = "Inscripciones"
        '
        'lab_estado
        '
        Me.lab_estado.BackColor = System.Drawing.Color.White
        Me.lab_estado.Font = New System.Drawing.Font("Arial", 9.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lab_estado.ForeColor = System.Drawing.Color.Blue
        Me.lab_estado.Location = New System.Drawing.Point(12, 86)
        Me.lab_estado.Name = "lab_estado"
        Me.lab_estado.Size = New System.Drawing.Size(856, 494)
        Me.lab_estado.TabIndex = 5
        Me.lab_estado.Text = "Espere un momento, Exportando..."
        Me.lab_estado.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lab_estado.Visible = False
        '
        'lab_ruta
        '
        Me.lab_ruta.AutoSize = True
        Me.lab_ruta.BackColor = System.Drawing.Color.White
        Me.lab_ruta.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lab_ruta.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lab_ruta.Location = New System.Drawing.Point(35, 600)
        Me.lab_ruta.Name = "lab_ruta"
        Me.lab_ruta.Size = New System.Drawing.Size(2, 17)
        Me.lab_ruta.TabIndex = 1
        '
        'lab_detalle_ciclo
        '
        Me.lab_detalle_ciclo.AutoSize = True
        Me.lab_detalle_ciclo.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lab_detalle_ciclo.Location = New System.Drawing.Point(263, 40)
        Me.lab_detalle_ciclo.Name = "lab_detalle_ciclo"
        Me.lab_detalle_ciclo.Size = New System.Drawing.Size(0, 15)
        Me.lab_detalle_ciclo.TabIndex = 1
        '
        'CiclosEscolares1TableAdapter
        '
        Me.CiclosEscolares1TableAdapter.ClearBeforeFill = True
        '
        'FExportarExamenUbicacion
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(216, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(233, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(885, 626)
        Me.Controls.Add(Me.lab_estado)
        Me.Controls.Add(Me.dgv_inscripciones)
        Me.Controls.Add(Me.gb_inscripciones)
        Me.Controls.Add(Me.cb_ciclo_escolar)
        Me.Controls.Add(Me.b_exportar)
        Me.Controls.Add(Me.lab_ruta)
        Me.Controls.Add(Me.lab_detalle_ciclo)
        Me.Controls.Add(Me.Label1)
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ForeColor = System.Drawing.Color.Black
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "FExportarExamenUbicacion"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Exportacion Inscripciones ZALTANO"
        CType(Me.dgv_inscripciones, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CiclosEscolares1BindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DataSet1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DataSet1BindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents dgv_inscripciones As System.Windows.Forms.DataGridView
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents b_exportar As System.Windows.Forms.Button
    Friend WithEvents cb_ciclo_escolar As System.Windows.Forms.ComboBox
    Friend WithEvents DataSet1BindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents DataSet1 As Exportar_ZALTANO.DataSet1
    Friend WithEvents gb_inscripciones As System.Windows.Forms.GroupBox
    Friend WithEvents lab_estado As System.Windows.Forms.Label
    Friend WithEvents lab_ruta As System.Windows.Forms.Label
    Friend WithEvents lab_detalle_ciclo As System.Windows.Forms.Label
    Friend WithEvents CiclosEscolares1BindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents CiclosEscolares1TableAdapter As Exportar_ZALTANO.DataSet1TableAdapters.CiclosEscolares1TableAdapter
End Class
