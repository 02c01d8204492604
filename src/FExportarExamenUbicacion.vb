' Lists one school cycle's students for a placement exam, lets the user export them to a dBASE IV
' file and then hands their keys to a photo-export dialog. Picking a cycle in the combo runs a SQL
' Server stored procedure, keeps the result in the DT field and copies it into a typed DataTable
' bound to the grid. The export button then writes DT to a .dbf through the Jet provider in the
' folder Documents\facultad. The fields ruta_archivo, facultad and archivo are set by the
' constructor and Load, and they fix both the folder and the file name for the whole session.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Data.OleDb

Public Class FExportarExamenUbicacion

    ''' <summary>
    ''' Set in Load to the user's Documents folder with a trailing backslash; exports go to
    ''' ruta_archivo + facultad.
    ''' </summary>
    Dim ruta_archivo As String = ""
    ''' <summary>
    ''' Each constructor appends a suffix: "ZALTANO" + cve_entidad + ".dbf", or "ZALTANO015.dbf" by default.
    ''' </summary>
    Dim archivo As String = "ZALTANO"
    ''' <summary>
    ''' Entity key from the second constructor. It filters the stored procedure and names the export
    ''' folder. With the parameterless constructor it stays empty, so files land directly in
    ''' Documents.
    ''' </summary>
    Dim facultad As String = ""
    Dim foto() As Byte
    ''' <summary>
    ''' Last query result from the cycle combo. The export writes this table, not the grid, so both
    ''' must come from the same selection.
    ''' </summary>
    Dim DT As DataTable = Nothing
    Dim aplicacion As String = "explorer"

    ''' <summary>
    ''' Schema of the grid's table, one column per field written to the .dbf. cve_unica, ape_pat,
    ''' nombres, cve_ent and sexo reject DBNull, so a source row with nulls there makes Rows.Add
    ''' throw.
    ''' </summary>
    Private Function Crea_Columnas_DataTablexCodigo() As DataTable
        Dim DT As New DataTable("Datos")
        Dim DC As DataColumn = Nothing

        DC = New DataColumn("cve_unica")
        DC.DataType = System.Type.GetType("System.String")
        DC.AllowDBNull = False
        DC.ReadOnly = False
        DT.Columns.Add(DC)

        DC = New DataColumn("ape_pat")
        DC.DataType = System.Type.GetType("System.String")
        DC.AllowDBNull = False
        DC.ReadOnly = False
        DT.Columns.Add(DC)

        DC = New DataColumn("ape_mat")
        DC.DataType = System.Type.GetType("System.String")
        DC.AllowDBNull = True
        DC.ReadOnly = False
        DT.Columns.Add(DC)

        DC = New DataColumn("nombres")
        DC.DataType = System.Type.GetType("System.String")
        DC.AllowDBNull = False
        DC.ReadOnly = False
        DT.Columns.Add(DC)

        DC = New DataColumn("cve_car")
        DC.DataType = System.Type.GetType("System.String")
        DC.AllowDBNull = True
        DC.ReadOnly = False
        DT.Columns.Add(DC)

        DC = New DataColumn("carrera")
        DC.DataType = System.Type.GetType("System.String")
        DC.AllowDBNull = True
        DC.ReadOnly = False
        DT.Columns.Add(DC)

        DC = New DataColumn("cve_ent")
        DC.DataType = System.Type.GetType("System.String")
        DC.AllowDBNull = False
        DC.ReadOnly = False
        DT.Columns.Add(DC)

        DC = New DataColumn("tel")
        DC.DataType = System.Type.GetType("System.String")
        DC.AllowDBNull = True
        DC.ReadOnly = False
        DT.Columns.Add(DC)

        DC = New DataColumn("sexo")
        DC.DataType = System.Type.GetType("System.String")
        DC.AllowDBNull = False
        DC.ReadOnly = False
        DT.Columns.Add(DC)

        DC = New DataColumn("fnac")
        DC.DataType = System.Type.GetType("System.DateTime")
        DC.AllowDBNull = True
        DC.ReadOnly = False
        DT.Columns.Add(DC)

        DC = New DataColumn("cap_dif")
        DC.DataType = System.Type.GetType("System.String")
        DC.AllowDBNull = True
        DC.ReadOnly = False
        DT.Columns.Add(DC)

        Return DT
    End Function
    ''' <summary>
    ''' Sets the grid font, then for the named column sets header and cell alignment, turns off
    ''' sorting, and sets visibility and header text. The column must already exist, so the
    ''' DataSource has to be bound before this is called.
    ''' </summary>
    Private Function Configura_Columna(ByVal dgv_datos As DataGridView, ByVal col_nombre As String, ByVal encabezado As String, ByVal visible As Boolean, ByVal solo_lectura As Boolean, ByVal agregada As Boolean, ByVal align_header As DataGridViewContentAlignment, ByVal align_cell As DataGridViewContentAlignment, ByVal col_col As System.Drawing.Color, Optional ByVal ancho As Short = 0) As DataGridView
        dgv_datos.Font = New System.Drawing.Font("ARIAL", 9)

        dgv_datos.Columns.Item(col_nombre).HeaderCell.Style.Alignment = align_header
        dgv_datos.Columns.Item(col_nombre).DefaultCellStyle.Alignment = align_cell
        dgv_datos.Columns.Item(col_nombre).SortMode = DataGridViewColumnSortMode.NotSortable
        dgv_datos.Columns.Item(col_nombre).Visible = visible
        dgv_datos.Columns.Item(col_nombre).HeaderText = encabezado

        Return dgv_datos
    End Function
    ''' <summary>
    ''' Gives all eleven columns centred alignment, a fixed order and their field name as header.
    ''' </summary>
    Private Function Prepara_Columnas_DataGridView(ByVal dgv_datos As DataGridView) As DataGridView
        dgv_datos = Configura_Columna(dgv_datos, "cve_unica", "cve_unica", True, True, False, DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.MiddleCenter, Color.LightGray, 1)
        dgv_datos = Configura_Columna(dgv_datos, "ape_pat", "ape_pat", True, True, False, DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.MiddleCenter, Color.White, 3)
        dgv_datos = Configura_Columna(dgv_datos, "ape_mat", "ape_mat", True, True, False, DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.MiddleCenter, Color.White, 3)
        dgv_datos = Configura_Columna(dgv_datos, "nombres", "nombres", True, True, False, DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.MiddleCenter, Color.White, 3)
        dgv_datos = Configura_Columna(dgv_datos, "cve_car", "cve_car", True, True, False, DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.MiddleCenter, Color.White, 3)
        dgv_datos = Configura_Columna(dgv_datos, "carrera", "carrera", True, True, False, DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.MiddleCenter, Color.White, 3)
        dgv_datos = Configura_Columna(dgv_datos, "cve_ent", "cve_ent", True, True, False, DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.MiddleCenter, Color.White, 3)
        dgv_datos = Configura_Columna(dgv_datos, "tel", "tel", True, True, False, DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.MiddleCenter, Color.White, 3)
        dgv_datos = Configura_Columna(dgv_datos, "sexo", "sexo", True, True, False, DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.MiddleCenter, Color.White, 3)
        dgv_datos = Configura_Columna(dgv_datos, "fnac", "fnac", True, True, False, DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.MiddleCenter, Color.White, 3)
        dgv_datos = Configura_Columna(dgv_datos, "cap_dif", "cap_dif", True, True, False, DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.MiddleCenter, Color.White, 3)

        Return dgv_datos
    End Function
    ''' <summary>
    ''' Rebuilds the grid from a fresh typed table on every call. Binding happens before rows are
    ''' added, so added rows show up in the bound grid. The export button is shown only when at
    ''' least one row was copied.
    ''' </summary>
    Private Sub Configura_DataGridView(ByVal dt As DataTable)
        Dim DT_gridview As DataTable = Crea_Columnas_DataTablexCodigo()
        Dim suma_renglones As Short = 0
        Dim grupo As String = ""
        Dim contador As Short = 0

        dgv_inscripciones.DataSource = Nothing
        dgv_inscripciones.DataSource = DT_gridview

        dgv_inscripciones = Prepara_Columnas_DataGridView(dgv_inscripciones)

        If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
            For indice As Short = 0 To dt.Rows.Count - 1 Step 1
                DT_gridview = Inserta_Renglones_DataTablexCodigo(dt.Rows(indice), DT_gridview, indice, suma_renglones)

                If indice + 1 >= dt.Rows.Count Then
                    Exit For
                End If
            Next

            dgv_inscripciones.Refresh()
            dgv_inscripciones.ClearSelection()

            b_exportar.Visible = True
            b_exportar.Refresh()

        Else
            MessageBox.Show("No se logró generar el listado de las inscripciones", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
            dgv_inscripciones.DataSource = Nothing
            dgv_inscripciones.Refresh()

            b_exportar.Visible = False
            b_exportar.Refresh()
        End If

    End Sub
    ''' <summary>
    ''' Copies fields by position 0 to 10, so the stored procedure's column order must match the
    ''' schema order. fnac must convert to DateTime. The DataTable is changed in place and returned
    ''' for chaining.
    ''' </summary>
    Private Function Inserta_Renglones_DataTablexCodigo(ByVal obj_participantes As DataRow, ByVal DT_gridview As DataTable, ByVal indice As Short, ByRef contador As Short) As DataTable
        Dim row As DataRow = Nothing

        row = DT_gridview.NewRow

        row.Item("cve_unica") = obj_participantes.Item(0)
        row.Item("ape_pat") = obj_participantes.Item(1)
        row.Item("ape_mat") = obj_participantes.Item(2)
        row.Item("nombres") = obj_participantes.Item(3)
        row.Item("cve_car") = obj_participantes.Item(4)
        row.Item("carrera") = obj_participantes.Item(5)
        row.Item("cve_ent") = obj_participantes.Item(6)
        row.Item("tel") = obj_participantes.Item(7)
        row.Item("sexo") = obj_participantes.Item(8)
        row.Item("fnac") = obj_participantes.Item(9)
        row.Item("cap_dif") = obj_participantes.Item(10)

        DT_gridview.Rows.Add(row)

        Return DT_gridview
    End Function
    Private Function Regresa_AlumnosZALTANOParaExamenUbicacion_BD(ByVal ciclo_periodo As String, ByVal facultad As String) As DataTable
        Dim sqlcnn As New SqlConnection(My.Settings.conexion)
        Dim sqlDataA As New SqlDataAdapter("Regresa_AlumnosZALTANOParaExamenUbicacion", sqlcnn)
        Dim dt As DataTable = Nothing

        Try
            sqlDataA.SelectCommand.CommandType = CommandType.StoredProcedure
            sqlDataA.SelectCommand.Parameters.Add("@ciclo", SqlDbType.Char, 9)
            sqlDataA.SelectCommand.Parameters("@ciclo").Value = ciclo_periodo.Substring(0, 9)

            sqlDataA.SelectCommand.Parameters.Add("@periodo", SqlDbType.Char, 2)
            sqlDataA.SelectCommand.Parameters("@periodo").Value = ciclo_periodo.Substring(10, 2)

            sqlDataA.SelectCommand.Parameters.Add("@facultad", SqlDbType.Char, 3)
            sqlDataA.SelectCommand.Parameters("@facultad").Value = facultad

            sqlcnn.Open()

            dt = New DataTable
            sqlDataA.Fill(dt)
            sqlDataA.Dispose()

            sqlcnn.Close()

            ' An empty result, or one whose first row has 0 in its first column, counts as no data
            ' and falls through to return Nothing.
            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                If dt.Rows(0).Item(0) <> 0 Then
                    Return dt
                End If
            End If
        Catch exc As Exception
            MessageBox.Show(exc.ToString, "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        ' Reached after an exception or an empty result. It closes the connection if the failure
        ' left it open.
        If sqlcnn.State = ConnectionState.Open Then
            sqlcnn.Close()
        End If
        sqlDataA.Dispose()

        Return Nothing
    End Function
    Public Sub New()

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        archivo += "015.dbf"

    End Sub
    Public Sub New(ByVal cadena As String, ByVal cve_entidad As String)
        InitializeComponent()

        My.Settings.ChangeConnectionString = cadena

        archivo += cve_entidad + ".dbf"

        facultad = cve_entidad
    End Sub
    ''' <summary>
    ''' Loads the cycle list into the combo, then selects index 0. That may raise
    ''' SelectedIndexChanged, whose handler ignores the placeholder entries.
    ''' </summary>
    Private Sub FExportar_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.CiclosEscolares1TableAdapter.Fill(Me.DataSet1.CiclosEscolares1)

        ruta_archivo = My.Computer.FileSystem.SpecialDirectories.MyDocuments + "\"
        cb_ciclo_escolar.Text = "Seleccione"
        cb_ciclo_escolar.SelectedIndex = 0

        cb_ciclo_escolar.Select()
        cb_ciclo_escolar.Focus()
        cb_ciclo_escolar.Refresh()
    End Sub
    ''' <summary>
    ''' Writes DT to the .dbf first. Only if that succeeds are the grid's cve_unica values joined
    ''' into a comma list, e.g. rows A, B, C give "A,B,C". The list goes to the photo dialog
    ''' together with the same export folder.
    ''' </summary>
    Private Sub b_exportar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles b_exportar.Click
        If dgv_inscripciones IsNot Nothing AndAlso dgv_inscripciones.Rows.Count > 0 Then
            If CrearTabla(DT) Then
                If dgv_inscripciones.RowCount > 0 Then
                    Dim lista_cadena As String = ""
                    For x As Short = 0 To dgv_inscripciones.Rows.Count - 1 Step 1
                        If x = 0 Then
                            lista_cadena = dgv_inscripciones.Rows(x).Cells("cve_unica").Value
                        Else
                            lista_cadena = lista_cadena & "," & dgv_inscripciones.Rows(x).Cells("cve_unica").Value
                        End If
                    Next

                    If lista_cadena <> "" Then
                        Dim frm_fotos As New ExportarFotos_BDArchivo.FormExportar(My.Settings.conexion, lista_cadena, ruta_archivo + facultad)
                        Dim estado As String

                        estado = frm_fotos.ShowDialog
                        frm_fotos.Dispose()

                        If estado <> "ninguno" Then
                        End If
                    End If
                End If

                ' Shown after a successful .dbf write, whatever the photo dialog returned;
                ' lab_ruta then becomes a link to the folder.
                MessageBox.Show("Se EXPORTARON correctamente los Datos" + vbCrLf + vbCrLf + "en el archivo: " + ruta_archivo + facultad + "\" + archivo, "AVISO", MessageBoxButtons.OK, MessageBoxIcon.Information)
                lab_ruta.Text = "click para abrir: " + ruta_archivo + facultad + "\" + archivo
                lab_ruta.Refresh()


                b_exportar.Visible = False
                b_exportar.Refresh()
            Else
                MessageBox.Show("NO Se EXPORTARON los Datos, ocurrió un error", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
                lab_ruta.Text = ""
                lab_ruta.Refresh()

                b_exportar.Visible = False
                b_exportar.Refresh()

                dgv_inscripciones.DataSource = Nothing
                dgv_inscripciones.Refresh()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Returns True only if the table was created and every row inserted. Any exception shows a
    ''' message and returns False. Rows inserted before the failure remain in the file.
    ''' </summary>
    Public Function CrearTabla(ByVal DT As DataTable) As Boolean
        Dim sql_cnn_string As String

        ' lab_estado acts as a busy indicator. Refresh forces it to paint, because the export runs
        ' on the UI thread.
        lab_estado.Visible = True
        lab_estado.Refresh()

        ' For the Jet dBASE provider, Data Source is a folder and each table is one file in it, so
        ' the table name in CREATE TABLE (archivo) becomes the file name, e.g. ZALTANO015.dbf.
        sql_cnn_string = "Provider = Microsoft.Jet.OLEDB.4.0;Data Source = " + ruta_archivo + facultad + "\;Extended Properties = dBASE IV;User ID=Admin;Password=;"

        Try
            ' Jet needs the Data Source folder to exist before it connects.
            If Not Directory.Exists(ruta_archivo + facultad) Then
                My.Computer.FileSystem.CreateDirectory(ruta_archivo + facultad)
            End If

            ' Deleting the old file lets CREATE TABLE run again for a repeated export, where an
            ' existing table of that name would make it fail.
            If File.Exists(ruta_archivo + facultad + "\" + archivo) Then
                File.Delete(ruta_archivo + facultad + "\" + archivo)
            End If

            Using DB_Conn As New OleDbConnection(sql_cnn_string)
                Dim sql_create_query As String = "CREATE TABLE " + archivo + " ( cve_unica Varchar(7), ape_pat Varchar(30), ape_mat Varchar(30), nombres Varchar(30),  cve_car Varchar(3), carrera varchar(120), cve_ent Varchar(3), tel Varchar(10),  sexo Char(1),  fnac Date,  cap_dif Char(1) ) "
                Using DB_Comm As New OleDbCommand(sql_create_query, DB_Conn)
                    DB_Conn.Open()

                    DB_Comm.ExecuteNonQuery()

                    DB_Conn.Close()
                End Using

                Dim sql_insert_query As String = "Insert into " + archivo + " (cve_unica, ape_pat, ape_mat, nombres, cve_car, carrera, cve_ent, tel, sexo, fnac,   cap_dif) VALUES(@cve_unica, @ape_pat, @ape_mat, @nombres, @cve_car,  @carrera, @cve_ent, @tel,  @sexo, @fnac,  @cap_dif);"
                ' OleDb binds parameters by position, so the Add calls below must stay in the same
                ' order as the VALUES list.
                Dim DB_Comm_Insert As New OleDbCommand(sql_insert_query, DB_Conn)

                DB_Comm_Insert.Parameters.Add("@cve_unica", OleDb.OleDbType.VarChar, 7)
                DB_Comm_Insert.Parameters.Add("@ape_pat", OleDb.OleDbType.VarChar, 30)
                DB_Comm_Insert.Parameters.Add("@ape_mat", OleDb.OleDbType.VarChar, 30)
                DB_Comm_Insert.Parameters.Add("@nombres", OleDb.OleDbType.VarChar, 30)
                DB_Comm_Insert.Parameters.Add("@cve_car", OleDb.OleDbType.VarChar, 3)
                DB_Comm_Insert.Parameters.Add("@carrera", OleDb.OleDbType.VarChar, 120)
                DB_Comm_Insert.Parameters.Add("@cve_ent", OleDb.OleDbType.VarChar, 3)
                DB_Comm_Insert.Parameters.Add("@tel", OleDb.OleDbType.VarChar, 10)
                DB_Comm_Insert.Parameters.Add("@sexo", OleDb.OleDbType.VarChar, 1)
                DB_Comm_Insert.Parameters.Add("@fnac", OleDb.OleDbType.Date)
                DB_Comm_Insert.Parameters.Add("@cap_dif", OleDb.OleDbType.VarChar, 1)

                DB_Conn.Open()

                ' Reads DT by column position, which must match the order in
                ' Crea_Columnas_DataTablexCodigo and the INSERT column list.
                For x As Integer = 0 To DT.Rows.Count - 1 Step 1
                    DB_Comm_Insert.Parameters("@cve_unica").Value = DT.Rows(x)(0)
                    DB_Comm_Insert.Parameters("@ape_pat").Value = DT.Rows(x)(1)
                    DB_Comm_Insert.Parameters("@ape_mat").Value = DT.Rows(x)(2)
                    DB_Comm_Insert.Parameters("@nombres").Value = DT.Rows(x)(3)
                    DB_Comm_Insert.Parameters("@cve_car").Value = DT.Rows(x)(4)
                    DB_Comm_Insert.Parameters("@carrera").Value = DT.Rows(x)(5)
                    DB_Comm_Insert.Parameters("@cve_ent").Value = DT.Rows(x)(6)
                    DB_Comm_Insert.Parameters("@tel").Value = DT.Rows(x)(7)
                    DB_Comm_Insert.Parameters("@sexo").Value = DT.Rows(x)(8)
                    DB_Comm_Insert.Parameters("@fnac").Value = DT.Rows(x)(9)
                    DB_Comm_Insert.Parameters("@cap_dif").Value = DT.Rows(x)(10)

                    DB_Comm_Insert.ExecuteNonQuery()
                Next

                DB_Conn.Close()
            End Using
        Catch exc As Exception
            MessageBox.Show(exc.ToString, "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
            lab_estado.Visible = False
            lab_estado.Refresh()

            Return False
        End Try

        lab_estado.Visible = False
        lab_estado.Refresh()

        Return True
    End Function
    Private Function CleanBytes(ByRef bytes() As Byte) As Byte()
        Dim cadena_err As String
        Dim maxnumBytes As Integer = bytes.Length
        Dim n As Integer = 0
        Dim BytesResult() As Byte
        Dim data As String = String.Empty
        ReDim BytesResult(maxnumBytes)
        BytesResult.Initialize()

        Dim contador As Short = 0

        Try
            For Each valor As Byte In bytes
                contador += 1

                If valor >= 32 And valor <= 126 Or valor = 10 Then
                    BytesResult(n) = valor
                    n += 1
                End If
            Next
        Catch exc As Exception
            cadena_err = exc.ToString
        End Try

        Return BytesResult
    End Function
    ''' <summary>
    ''' Skips no selection and the two placeholder values. Otherwise it shows column 2 of the chosen
    ''' cycle row, clears the old file link and runs the query for the selected cycle and facultad.
    ''' </summary>
    Private Sub cb_ciclo_escolar_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cb_ciclo_escolar.SelectedIndexChanged
        If cb_ciclo_escolar.SelectedIndex <> -1 AndAlso cb_ciclo_escolar.SelectedValue <> "1900-1901 S1" AndAlso cb_ciclo_escolar.SelectedValue <> "[Elige]" Then
            lab_detalle_ciclo.Text = CType(cb_ciclo_escolar.Items.Item(cb_ciclo_escolar.SelectedIndex), System.Data.DataRowView).Row(2)
            lab_detalle_ciclo.Refresh()

            lab_ruta.Text = ""
            lab_ruta.Refresh()

            ' DT is replaced even when the query returns Nothing, so a failed selection cannot be
            ' exported with an earlier cycle's data.
            DT = Regresa_AlumnosZALTANOParaExamenUbicacion_BD(cb_ciclo_escolar.SelectedValue, facultad)

            If DT IsNot Nothing AndAlso DT.Rows.Count > 0 Then
                Configura_DataGridView(DT)
            Else
                MessageBox.Show("NO hay inscripciones que EXPORTAR", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Warning)

                dgv_inscripciones.DataSource = Nothing
                dgv_inscripciones.Refresh()

                b_exportar.Visible = False
                b_exportar.Refresh()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Opens Explorer at the folder used by CrearTabla and the photo dialog.
    ''' </summary>
    Private Sub lab_ruta_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lab_ruta.Click
        Process.Start("explorer.exe", ruta_archivo + facultad + "\")
    End Sub
    ''' <summary>
    ''' Together with MouseMove this gives the export button a hover effect: blue on white normally,
    ''' white on blue while the pointer is over it.
    ''' </summary>
    Private Sub b_exportar_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles b_exportar.MouseLeave
        CType(sender, Button).ForeColor = Color.Blue
        CType(sender, Button).BackColor = Color.White
    End Sub
    Private Sub b_exportar_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles b_exportar.MouseMove
        CType(sender, Button).ForeColor = Color.White
        CType(sender, Button).BackColor = Color.Blue
    End Sub
End Class
