<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FExportar_Actualizar_Datos
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.dgv_inscripciones = New System.Windows.Forms.DataGridView()
        Me.b_exportar = New System.Windows.Forms.Button()
        Me.gb_inscripciones = New System.Windows.Forms.GroupBox()
        Me.b_mostrar = New System.Windows.Forms.Button()
        Me.lab_estado = New System.Windows.Forms.Label()
        Me.lab_ruta = New System.Windows.Forms.Label()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        CType(Me.dgv_inscripciones, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'dgv_inscripciones
        '
        Me.dgv_inscripciones.BackgroundColor = System.Drawing.Color.White
        Me.dgv_inscripciones.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.dgv_inscripciones.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgv_inscripciones.Location = New System.Drawing.Point(35, 116)
        Me.dgv_inscripciones.Name = "dgv_inscripciones"
        Me.dgv_inscripciones.Size = New System.Drawing.Size(813, 444)
        Me.dgv_inscripciones.TabIndex = 0
        '
        'b_exportar
        '
        Me.b_exportar.BackColor = System.Drawing.Color.White
        Me.b_exportar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.b_exportar.ForeColor = System.Drawing.Color.Green
        Me.b_exportar.Location = New System.Drawing.Point(696, 33)
        Me.b_exportar.Name = "b_exportar"
        Me.b_exportar.Size = New System.Drawing.Size(174, 27)
        Me.b_exportar.TabIndex = 2
        Me.b_exportar.Text = "Exportar a Archivo DBF"
        Me.b_exportar.UseVisualStyleBackColor = False
        Me.b_exportar.Visible = False
        '
        'gb_inscripciones
        '
        Me.gb_inscripciones.Location = New System.Drawing.Point(15, 86)
        Me.gb_inscripciones.Name = "gb_inscripciones"
        Me.gb_inscripciones.Size = New System.Drawing.Size(856, 489)
        Me.gb_inscripciones.TabIndex = 4
        Me.gb_inscripciones.TabStop = False
        Me.gb_inscripciones.Text = "Inscripciones"
        '
        'b_mostrar
        '
        Me.b_mostrar.BackColor = System.Drawing.Color.White
        Me.b_mostrar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.b_mostrar.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.b_mostrar.ForeColor = System.Drawing.Color.Blue
        Me.b_mostrar.Location = New System.Drawing.Point(12, 33)
        Me.b_mostrar.Name = "b_mostrar"
        Me.b_mostrar.Size = New System.Drawing.Size(175, 27)
        Me.b_mostrar.TabIndex = 2
        Me.b_mostrar.Text = "Mostrar Datos para Exportar"
        Me.b_mostrar.UseVisualStyleBackColor = False
        '
        'lab_estado
        '
        Me.lab_estado.BackColor = System.Drawing.Color.White
        Me.lab_estado.Font = New System.Drawing.Font("Arial", 9.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lab_estado.ForeColor = System.Drawing.Color.Blue
        Me.lab_estado.Location = New System.Drawing.Point(14, 80)
        Me.lab_estado.Name = "lab_estado"
        Me.lab_estado.Size = New System.Drawing.Size(856, 492)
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
        Me.lab_ruta.ForeColor = System.Drawing.Color.Blue
        Me.lab_ruta.Location = New System.Drawing.Point(35, 595)
        Me.lab_ruta.Name = "lab_ruta"
        Me.lab_ruta.Size = New System.Drawing.Size(2, 17)
        Me.lab_ruta.TabIndex = 1
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'FExportar_Actualizar_Datos
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(216, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(233, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(885, 626)
        Me.Controls.Add(Me.lab_estado)
        Me.Controls.Add(Me.dgv_inscripciones)
        Me.Controls.Add(Me.gb_inscripciones)
        Me.Controls.Add(Me.b_mostrar)
        Me.Controls.Add(Me.b_exportar)
        Me.Controls.Add(Me.lab_ruta)
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ForeColor = System.Drawing.Color.Black
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "FExportar_Actualizar_Datos"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Exportación Datos Actualizados ZALTANO"
        CType(Me.dgv_inscripciones, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents dgv_inscripciones As System.Windows.Forms.DataGridView
    Friend WithEvents b_exportar As System.Windows.Forms.Button
    Friend WithEvents gb_inscripciones As System.Windows.Forms.GroupBox
    Friend WithEvents b_mostrar As System.Windows.Forms.Button
    Friend WithEvents lab_estado As System.Windows.Forms.Label
    Friend WithEvents lab_ruta As System.Windows.Forms.Label
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
End Class
