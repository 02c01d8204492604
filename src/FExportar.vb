' Lets the user pick a school cycle, loads that cycle's enrollment rows from a SQL Server stored
' procedure, shows them in a grid and writes them to a dBASE IV file in the user's Documents
' folder through the Jet OLE DB provider. Choosing a cycle calls Regresa_Inscripciones_ZALTANO_BD,
' keeps the result in the field DT and hands it to Configura_DataGridView, which copies it into a
' separate display table. The export button passes that same DT to CrearTabla, which reads each
' row by column position, not from the grid. ruta_archivo is set only in Load and archivo only in
' the constructors, so both must be set before an export builds the file path.
Imports System.IO
Imports System.Data.OleDb

Public Class FExportar

    ''' <summary>
    ''' Folder that receives the file, kept with a trailing backslash so that appending archivo
    ''' gives the full path. The Jet connection string uses the folder alone, because the dBASE
    ''' provider treats a folder as the database and each file in it as a table.
    ''' </summary>
    Private ruta_archivo As String = ""
    ''' <summary>
    ''' Base file name; each constructor appends the entity suffix and ".dbf", so it is complete
    ''' before the form loads.
    ''' </summary>
    Private archivo As String = "EXAUBI"
    ''' <summary>
    ''' Result of the last cycle selection; export reads from here, so the exported rows are
    ''' whatever the last successful selection loaded.
    ''' </summary>
    Private DT As DataTable = Nothing
    Private aplicacion As String = "explorer"

    ''' <summary>
    ''' Without arguments the suffix "015" is used, giving EXAUBI015.dbf.
    ''' </summary>
    Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        archivo &= "015.dbf"
        ' Add any initialization after the InitializeComponent() call.

    End Sub
    ''' <summary>
    ''' The entity key becomes part of the file name, e.g. cve_entidad "020" gives EXAUBI020.dbf.
    ''' The received string is stored in the ChangeConnectionString setting before the form loads
    ''' any data.
    ''' </summary>
    Sub New(cadena As String, cve_entidad As String)

        ' This call is required by the designer.
        InitializeComponent()

        'asignamos a la configuracin la cadena que recibimos
        My.Settings.ChangeConnectionString = cadena

        archivo &= cve_entidad & ".dbf"
        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Fills the cycle list, fixes the output folder and then selects the first cycle, which can
    ''' raise SelectedIndexChanged and so load enrollments at startup. Setting SelectedIndex to 0
    ''' needs the cycles table to hold at least one row.
    ''' </summary>
    Private Sub FExportar_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.CiclosEscolaresTableAdapter.Fill(Me.DataSet1.CiclosEscolares)

        ' The trailing backslash is needed both for the existence check and delete in CrearTabla
        ' and for the path shown to the user.
        ruta_archivo = My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\"

        cb_ciclo_escolar.SelectedIndex = 0
        cb_ciclo_escolar.Select()
        cb_ciclo_escolar.Focus()
        cb_ciclo_escolar.Refresh()

    End Sub

    ''' <summary>
    ''' Export runs only while the grid shows rows, which happens only after a selection that
    ''' returned data. Either way the button is hidden, so another export needs a new selection that
    ''' brings it back.
    ''' </summary>
    Private Sub b_exportar_Click(sender As System.Object, e As System.EventArgs) Handles b_exportar.Click
        If dgv_inscripciones IsNot Nothing AndAlso dgv_inscripciones.Rows.Count > 0 Then
            ' DT here is the form field, not the grid's bound table.
            If CrearTabla(DT) = True Then
                MessageBox.Show("Se EXPORTARON correctamente los Datos" & vbNewLine & vbNewLine & "en el archivo: " & ruta_archivo & archivo, "AVISO", MessageBoxButtons.OK, MessageBoxIcon.Information)
                lab_ruta.Text = "click para abrir: " & ruta_archivo & archivo
                lab_ruta.Refresh()
                b_exportar.Visible = False
                b_exportar.Refresh()
            Else
                MessageBox.Show("NO Se EXPORTARON los Datos, ocurrió un error", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
                lab_ruta.Text = ""
                lab_ruta.Refresh()
                b_exportar.Visible = False
                b_exportar.Refresh()
                ' On failure the grid is cleared so the user cannot retry on the same data without
                ' choosing a cycle again.
                dgv_inscripciones.DataSource = Nothing
                dgv_inscripciones.Refresh()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Rebuilds the dBASE file from scratch and inserts one row per row of the table passed in,
    ''' returning True only if every statement ran. The parameter shadows the form field of the same
    ''' name.
    ''' </summary>
    Function CrearTabla(DT As DataTable) As Boolean

        lab_estado.Visible = True
        lab_estado.Refresh()

        'direccionamos a la ruta asignada con data source 
        Dim cadenaConexion As String = ("Provider = Microsoft.Jet.OLEDB.4.0;Data Source = " & ruta_archivo & ";Extended Properties = dBASE IV;User ID=Admin;Password=;")

        'caturamos cualquer error que se genere en la creacion
        Try
            'Si el archivo ya existe lo elimina
            If (IO.File.Exists(ruta_archivo & archivo)) Then
                ' The old file is removed first because CREATE TABLE on the dBASE provider creates
                ' the file itself and would fail if it already existed.
                IO.File.Delete(ruta_archivo & archivo)
            End If

            'creamos la conexion pasando la cadena de conexion
            Using Conexion As New OleDbConnection(cadenaConexion)

                'sentencia sql para crear la tabla
                Dim Sqlcrear As String = "CREATE TABLE " & archivo & " ( cic_esc Varchar(5) , per_imp Varchar(2), cve_gpo Varchar(3), cve_mat Varchar(5), cve_unica Varchar(7), cve_ent Varchar(3), hora Varchar(8),  fecha Date, ape_pat Varchar(30), ape_mat Varchar(30), nombres Varchar(30), generacion Numeric(2,0), cve_car Varchar(3), plan Numeric(2,0),  edo Varchar(1), sem_actual Numeric(2,0), regular Varchar(1), modif Varchar(8), carrera varchar(120) ) "
                ' dBASE field names are limited to ten characters, which generacion and sem_actual
                ' already reach; a longer name here would not match the INSERT list.
                Using ComandoA As New OleDbCommand(Sqlcrear, Conexion)
                    ' The connection is opened just for the CREATE TABLE and closed again, then
                    ' reopened below for the inserts.
                    Conexion.Open()
                    ComandoA.ExecuteNonQuery()
                    Conexion.Close()
                End Using
                'sentencia sql para agregar los datos a la tabla
                Dim Sql As String = "Insert into " & archivo & " (cic_esc,per_imp, cve_gpo,cve_mat,cve_unica,cve_ent,hora,fecha,ape_pat,ape_mat,nombres,generacion,cve_car,plan,edo,sem_actual,regular,modif, carrera) " & " VALUES(@cic_esc, @per_imp, @cve_gpo, @cve_mat, @cve_unica, @cve_ent, @hora, @fecha, @ape_pat, @ape_mat, @nombres, @generacion, @cve_car, @plan, @edo, @sem_actual, @regular, @modif, @carrera);"
                'con estas instrucciones insertamos los datos en la tabla
                Dim Comando As New OleDbCommand(Sql, Conexion)
                'creamos los parametros
                Comando.Parameters.Add("@cic_esc", OleDb.OleDbType.VarChar, 5)
                ' OleDb binds parameters by position, not by name, so these Add calls must stay in
                ' exactly the order of the VALUES list.
                Comando.Parameters.Add("@per_imp", OleDb.OleDbType.VarChar, 2)
                Comando.Parameters.Add("@cve_gpo", OleDb.OleDbType.VarChar, 3)
                Comando.Parameters.Add("@cve_mat", OleDb.OleDbType.VarChar, 5)
                Comando.Parameters.Add("@cve_unica", OleDb.OleDbType.VarChar, 7)
                Comando.Parameters.Add("@cve_ent", OleDb.OleDbType.VarChar, 3)
                Comando.Parameters.Add("@hora", OleDb.OleDbType.VarChar, 8)
                Comando.Parameters.Add("@fecha", OleDb.OleDbType.Date)
                Comando.Parameters.Add("@ape_pat", OleDb.OleDbType.VarChar, 30)
                Comando.Parameters.Add("@ape_mat", OleDb.OleDbType.VarChar, 30)
                Comando.Parameters.Add("@nombres", OleDb.OleDbType.VarChar, 30)
                Comando.Parameters.Add("@generacion", OleDb.OleDbType.Numeric, 2, 0)
                Comando.Parameters.Add("@cve_car", OleDb.OleDbType.VarChar, 3)
                Comando.Parameters.Add("@plan", OleDb.OleDbType.Numeric, 2, 0)
                Comando.Parameters.Add("@edo", OleDb.OleDbType.VarChar, 1)
                Comando.Parameters.Add("@sem_actual", OleDb.OleDbType.Numeric, 2, 0)
                Comando.Parameters.Add("@regular", OleDb.OleDbType.VarChar, 1)
                Comando.Parameters.Add("@modif", OleDb.OleDbType.VarChar, 8)
                Comando.Parameters.Add("@carrera", OleDb.OleDbType.VarChar, 120)


                'abrimos la conexion
                Conexion.Open()

                'recorremos las filas
                For i As Integer = 0 To DT.Rows.Count - 1

                    ' Each value is taken by position: index 0 is the cycle and index 7 must be a
                    ' date. The stored procedure must return its 19 columns in this same order.
                    Comando.Parameters("@cic_esc").Value = DT.Rows(i)(0)
                    Comando.Parameters("@per_imp").Value = DT.Rows(i)(1)
                    Comando.Parameters("@cve_gpo").Value = DT.Rows(i)(2)
                    Comando.Parameters("@cve_mat").Value = DT.Rows(i)(3)
                    Comando.Parameters("@cve_unica").Value = DT.Rows(i)(4)
                    Comando.Parameters("@cve_ent").Value = DT.Rows(i)(5)
                    Comando.Parameters("@hora").Value = DT.Rows(i)(6)
                    Comando.Parameters("@fecha").Value = DT.Rows(i)(7)
                    Comando.Parameters("@ape_pat").Value = DT.Rows(i)(8)
                    Comando.Parameters("@ape_mat").Value = DT.Rows(i)(9)
                    Comando.Parameters("@nombres").Value = DT.Rows(i)(10)
                    Comando.Parameters("@generacion").Value = DT.Rows(i)(11)
                    Comando.Parameters("@cve_car").Value = DT.Rows(i)(12)
                    Comando.Parameters("@plan").Value = DT.Rows(i)(13)
                    Comando.Parameters("@edo").Value = DT.Rows(i)(14)
                    Comando.Parameters("@sem_actual").Value = DT.Rows(i)(15)
                    Comando.Parameters("@regular").Value = DT.Rows(i)(16)
                    Comando.Parameters("@modif").Value = DT.Rows(i)(17)
                    Comando.Parameters("@carrera").Value = DT.Rows(i)(18)

                    ' One command is reused and only its values change per row. If any insert
                    ' throws, the rows inserted before it remain in the file and the method
                    ' returns False.
                    Comando.ExecuteNonQuery()

                Next
                'cerramos la conexion
                Conexion.Close()
            End Using

        Catch ex As Exception
            ' The full exception text, including the stack trace, is shown to the user.
            MessageBox.Show(ex.ToString(), "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
            lab_estado.Visible = False
            lab_estado.Refresh()
            Return False
        End Try

        ' The status label shown at the start is hidden on both the success and the failure path.
        lab_estado.Visible = False
        lab_estado.Refresh()
        Return True

    End Function

    ''' <summary>
    ''' Reloads enrollments whenever a real cycle is chosen. Index -1 and the values "1900-1901 S1"
    ''' and "[Elige]" are ignored, leaving the grid and DT as they were.
    ''' </summary>
    Private Sub cb_ciclo_escolar_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cb_ciclo_escolar.SelectedIndexChanged

        If cb_ciclo_escolar.SelectedIndex <> -1 Then
            If cb_ciclo_escolar.SelectedValue <> "1900-1901 S1" AndAlso cb_ciclo_escolar.SelectedValue <> "[Elige]" Then

                ' Shows the third column of the selected cycle's data row as the cycle
                ' description.
                lab_detalle_ciclo.Text = DirectCast(cb_ciclo_escolar.Items(cb_ciclo_escolar.SelectedIndex), DataRowView).Row(2)
                lab_detalle_ciclo.Refresh()
                lab_ruta.Text = ""
                lab_ruta.Refresh()

                ' DT is replaced on every valid selection, even by Nothing, so a failed load also
                ' leaves nothing for export.
                DT = Regresa_Inscripciones_ZALTANO_BD(cb_ciclo_escolar.SelectedValue)

                If (DT IsNot Nothing AndAlso DT.Rows.Count > 0) Then
                    Configura_DataGridView(DT)
                Else
                    MessageBox.Show("NO hay inscripciones que EXPORTAR", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    dgv_inscripciones.DataSource = Nothing
                    dgv_inscripciones.Refresh()
                    b_exportar.Visible = False
                    b_exportar.Refresh()
                End If
            End If
        End If

    End Sub
    ''' <summary>
    ''' Binds the grid to a freshly built, still empty table so its columns exist for
    ''' Prepara_Columnas_DataGridView, then adds the rows, which the grid picks up through the
    ''' binding.
    ''' </summary>
    Private Sub Configura_DataGridView(ByVal dt_datos As DataTable)
        Dim dt_gridview As DataTable = Crea_Columnas_DataTablexCodigo()
        Dim indice As Int16 = 0
        Dim codigo As String = ""
        Dim contador As Int16 = 0

        ' Clearing the source first discards the columns generated for the previous table before
        ' the new one is bound.
        dgv_inscripciones.DataSource = Nothing

        dgv_inscripciones.DataSource = dt_gridview
        ' The same grid instance comes back, so the reassignment keeps the reference unchanged.
        dgv_inscripciones = Prepara_Columnas_DataGridView(dgv_inscripciones)

        If (dt_datos IsNot Nothing AndAlso dt_datos.Rows.Count > 0) Then
            For i As Int16 = 0 To dt_datos.Rows.Count - 1
                dt_gridview = Inserta_Renglones_DataTablexCodigo(dt_datos.Rows(i), dt_gridview, i, contador)

                If i + 1 >= dt_datos.Rows.Count Then
                    Exit For
                End If
            Next

            dgv_inscripciones.Refresh()
            dgv_inscripciones.ClearSelection()
            ' This is the only place the export button becomes visible.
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
    ''' Copies one result row into the display table, reading the source by position and writing by
    ''' column name, because the display table orders its columns differently, e.g. source index 8
    ''' (ape_pat) lands in the sixth display column. The same table is returned.
    ''' </summary>
    Private Function Inserta_Renglones_DataTablexCodigo(ByVal obj_participantes As DataRow, ByVal DT_gridview As DataTable, ByVal indice As Int16, ByRef contador As Int16) As DataTable
        Dim dr_nuevo As DataRow = Nothing

        dr_nuevo = DT_gridview.NewRow()
        dr_nuevo("cic_esc") = obj_participantes(0)
        dr_nuevo("per_imp") = obj_participantes(1)
        dr_nuevo("cve_gpo") = obj_participantes(2)
        dr_nuevo("cve_mat") = obj_participantes(3)
        dr_nuevo("cve_unica") = obj_participantes(4)
        dr_nuevo("cve_ent") = obj_participantes(5)
        dr_nuevo("hora") = obj_participantes(6)
        dr_nuevo("fecha") = obj_participantes(7)
        dr_nuevo("ape_pat") = obj_participantes(8)
        dr_nuevo("ape_mat") = obj_participantes(9)
        dr_nuevo("nombres") = obj_participantes(10)
        dr_nuevo("generacion") = obj_participantes(11)
        dr_nuevo("cve_car") = obj_participantes(12)
        dr_nuevo("plan") = obj_participantes(13)
        dr_nuevo("edo") = obj_participantes(14)
        dr_nuevo("sem_actual") = obj_participantes(15)
        dr_nuevo("regular") = obj_participantes(16)
        dr_nuevo("modif") = obj_participantes(17)
        dr_nuevo("carrera") = obj_participantes(18)

        ' Rows.Add checks the column rules: a DBNull in cve_unica, ape_pat, nombres, cve_ent,
        ' hora, fecha or generacion throws, and fecha must convert to DateTime.
        DT_gridview.Rows.Add(dr_nuevo)

        Return DT_gridview
    End Function
    ''' <summary>
    ''' Builds the display table in the grid order cic_esc, per_imp, cve_gpo, cve_mat, cve_unica,
    ''' ape_pat, ape_mat, nombres, cve_ent, hora, fecha and the rest. generacion, plan and
    ''' sem_actual are strings here even though the file stores them as numbers, since this table is
    ''' only shown.
    ''' </summary>
    Private Function Crea_Columnas_DataTablexCodigo() As DataTable
        Dim dt_nueva As New DataTable("Datos")
        Dim dc As DataColumn = Nothing

        ' Columns added this way keep the default AllowDBNull of True.
        For Each columna As String In {"cic_esc", "per_imp", "cve_gpo", "cve_mat"}
            dt_nueva.Columns.Add(columna, GetType(String))
        Next
        dc = New DataColumn("cve_unica")
        dc.DataType = Type.GetType("System.String")
        dc.AllowDBNull = False
        dc.ReadOnly = False
        dt_nueva.Columns.Add(dc)
        dc = New DataColumn("ape_pat")
        dc.DataType = Type.GetType("System.String")
        dc.AllowDBNull = False
        dc.ReadOnly = False
        dt_nueva.Columns.Add(dc)
        dc = New DataColumn("ape_mat")
        dc.DataType = Type.GetType("System.String")
        dc.AllowDBNull = True
        dc.ReadOnly = False
        dt_nueva.Columns.Add(dc)
        dc = New DataColumn("nombres")
        dc.DataType = Type.GetType("System.String")
        dc.AllowDBNull = False
        dc.ReadOnly = False
        dt_nueva.Columns.Add(dc)
        dc = New DataColumn("cve_ent")
        dc.DataType = Type.GetType("System.String")
        dc.AllowDBNull = False
        dc.ReadOnly = False
        dt_nueva.Columns.Add(dc)
        dc = New DataColumn("hora")
        dc.DataType = Type.GetType("System.String")
        dc.AllowDBNull = False
        dc.ReadOnly = False
        dt_nueva.Columns.Add(dc)
        dc = New DataColumn("fecha")
        dc.DataType = Type.GetType("System.DateTime")
        dc.AllowDBNull = False
        dc.ReadOnly = False
        dt_nueva.Columns.Add(dc)
        dc = New DataColumn("generacion")
        dc.DataType = Type.GetType("System.String")
        dc.AllowDBNull = False
        dc.ReadOnly = False
        dt_nueva.Columns.Add(dc)
        dc = New DataColumn("cve_car")
        dc.DataType = Type.GetType("System.String")
        dc.AllowDBNull = True
        dc.ReadOnly = False
        dt_nueva.Columns.Add(dc)
        dc = New DataColumn("plan")
        dc.DataType = Type.GetType("System.String")
        dc.AllowDBNull = True
        dc.ReadOnly = False
        dt_nueva.Columns.Add(dc)
        dc = New DataColumn("edo")
        dc.DataType = Type.GetType("System.String")
        dc.AllowDBNull = True
        dc.ReadOnly = False
        dt_nueva.Columns.Add(dc)
        dc = New DataColumn("sem_actual")
        dc.DataType = Type.GetType("System.String")
        dc.AllowDBNull = True
        dc.ReadOnly = False
        dt_nueva.Columns.Add(dc)
        dc = New DataColumn("regular")
        dc.DataType = Type.GetType("System.String")
        dc.AllowDBNull = True
        dc.ReadOnly = False
        dt_nueva.Columns.Add(dc)
        dc = New DataColumn("modif")
        dc.DataType = Type.GetType("System.String")
        dc.AllowDBNull = True
        dc.ReadOnly = False
        dt_nueva.Columns.Add(dc)
        dc = New DataColumn("carrera")
        dc.DataType = Type.GetType("System.String")
        dc.AllowDBNull = True
        dc.ReadOnly = False
        dt_nueva.Columns.Add(dc)
        Return dt_nueva
    End Function

    ''' <summary>
    ''' Every name here must match a column of the bound table; Columns(name) returns Nothing for an
    ''' unknown name and the next property access fails.
    ''' </summary>
    Private Function Prepara_Columnas_DataGridView(ByVal dgv_datos As DataGridView) As DataGridView
        dgv_datos = Configura_Columna(dgv_datos, "cic_esc", "cic_esc", True, True, False, DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.MiddleCenter, Color.LightGray, 1)
        dgv_datos = Configura_Columna(dgv_datos, "per_imp", "per_imp", True, True, False, DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.MiddleLeft, Color.White, 0)
        dgv_datos = Configura_Columna(dgv_datos, "cve_gpo", "cve_gpo", True, True, False, DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.MiddleCenter, Color.LightGray, 1)
        dgv_datos = Configura_Columna(dgv_datos, "cve_mat", "cve_mat", True, True, False, DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.MiddleCenter, Color.White, 3)
        dgv_datos = Configura_Columna(dgv_datos, "cve_unica", "cve_unica", True, True, False, DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.MiddleCenter, Color.LightGray, 1)
        dgv_datos = Configura_Columna(dgv_datos, "cve_ent", "cve_ent", True, True, False, DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.MiddleCenter, Color.White, 3)
        dgv_datos = Configura_Columna(dgv_datos, "hora", "hora", True, True, False, DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.MiddleCenter, Color.White, 3)
        dgv_datos = Configura_Columna(dgv_datos, "fecha", "fecha", True, True, False, DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.MiddleCenter, Color.White, 3)
        dgv_datos = Configura_Columna(dgv_datos, "ape_pat", "ape_pat", True, True, False, DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.MiddleCenter, Color.White, 3)
        dgv_datos = Configura_Columna(dgv_datos, "ape_mat", "ape_mat", True, True, False, DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.MiddleCenter, Color.White, 3)
        dgv_datos = Configura_Columna(dgv_datos, "nombres", "nombres", True, True, False, DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.MiddleCenter, Color.White, 3)
        dgv_datos = Configura_Columna(dgv_datos, "generacion", "generacion", True, True, False, DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.MiddleCenter, Color.White, 3)
        dgv_datos = Configura_Columna(dgv_datos, "cve_car", "cve_car", True, True, False, DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.MiddleCenter, Color.White, 3)
        dgv_datos = Configura_Columna(dgv_datos, "plan", "plan", True, True, False, DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.MiddleCenter, Color.White, 3)
        dgv_datos = Configura_Columna(dgv_datos, "edo", "edo", True, True, False, DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.MiddleCenter, Color.White, 3)
        dgv_datos = Configura_Columna(dgv_datos, "sem_actual", "sem_actual", True, True, False, DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.MiddleCenter, Color.White, 3)
        dgv_datos = Configura_Columna(dgv_datos, "regular", "regular", True, True, False, DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.MiddleCenter, Color.White, 3)
        dgv_datos = Configura_Columna(dgv_datos, "modif", "modif", True, True, False, DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.MiddleCenter, Color.White, 3)
        dgv_datos = Configura_Columna(dgv_datos, "carrera", "carrera", True, True, False, DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.MiddleCenter, Color.White, 3)
        Return dgv_datos
    End Function


    ''' <summary>
    ''' The font is set on the whole grid on every call. Per column it sets header and cell
    ''' alignment, disables sorting, and applies visibility and header text.
    ''' </summary>
    Private Function Configura_Columna(ByVal dgv_datos As DataGridView, ByVal col_nombre As String, ByVal encabezado As String, ByVal visible As Boolean, ByVal solo_lectura As Boolean, ByVal agregada As Boolean, ByVal align_header As DataGridViewContentAlignment, ByVal align_cell As DataGridViewContentAlignment, ByVal col_col As Drawing.Color, Optional ByVal ancho As Int16 = 0) As DataGridView

        dgv_datos.Font = New Font("ARIAL", 9)

        dgv_datos.Columns(col_nombre).HeaderCell.Style.Alignment = align_header
        dgv_datos.Columns(col_nombre).DefaultCellStyle.Alignment = align_cell
        dgv_datos.Columns(col_nombre).SortMode = DataGridViewColumnSortMode.NotSortable
        dgv_datos.Columns(col_nombre).Visible = visible
        dgv_datos.Columns(col_nombre).HeaderText = encabezado

        Return dgv_datos

    End Function

    ''' <summary>
    ''' Runs the stored procedure with the cycle and period cut from the combo value and returns a
    ''' filled table, or Nothing when it is empty or anything fails.
    ''' </summary>
    Private Function Regresa_Inscripciones_ZALTANO_BD(ciclo_periodo As String) As DataTable

        'creamos la conexion pasando la cadena de conexion
        'la cadena se encuentra en la configuracion del usuario
        Dim Conexion As New SqlClient.SqlConnection(My.Settings.conexion)
        'sentencia sql para obtener los datos de las acreditaciones en un periodo
        Dim DA As New SqlClient.SqlDataAdapter("Regresa_Inscripciones_ZALTANO2", Conexion)

        Dim dt_regreso As DataTable = Nothing

        Try
            'agregamos el parametro que recibe la fecha como cadena 
            DA.SelectCommand.CommandType = CommandType.StoredProcedure

            DA.SelectCommand.Parameters.Add("@ciclo", SqlDbType.Char, 9)
            ' The value must have at least 12 characters: for "1900-1901 S1", characters 0–8 give
            ' "1900-1901" for @ciclo and characters 10–11 give "S1" for @periodo. A shorter value
            ' throws, is caught below and yields Nothing.
            DA.SelectCommand.Parameters("@ciclo").Value = ciclo_periodo.Substring(0, 9)

            DA.SelectCommand.Parameters.Add("@periodo", SqlDbType.Char, 2)
            DA.SelectCommand.Parameters("@periodo").Value = ciclo_periodo.Substring(10, 2)

            'abrimos la conexion
            Conexion.Open()

            ' A new table is used each time, so rows from an earlier cycle never mix in.
            dt_regreso = New DataTable
            'llenamos el datatable con el adaptador que contiene 
            'la consulta, returna el # de registros afectados
            DA.Fill(dt_regreso)
            'liberamos al adaptador y cerramos la conexion 
            DA.Dispose()
            Conexion.Close()

            ' An empty result falls through to return Nothing, so callers treat no rows and an
            ' error the same way.
            If dt_regreso IsNot Nothing AndAlso dt_regreso.Rows.Count > 0 Then
                Return dt_regreso
            End If
        Catch ex As Exception
            MessageBox.Show(ex.ToString(), "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        ' Only the exception path can reach here with the connection still open.
        If Conexion.State = ConnectionState.Open Then
            Conexion.Close()
        End If

        DA.Dispose()

        Return Nothing

    End Function

    ''' <summary>
    ''' Opens the output folder in Explorer rather than the file itself.
    ''' </summary>
    Private Sub lab_ruta_Click(sender As Object, e As EventArgs) Handles lab_ruta.Click
        System.Diagnostics.Process.Start("explorer.exe", ruta_archivo)
    End Sub

    ''' <summary>
    ''' Together with MouseMove, swaps the button's colors as a hover effect; MouseMove reapplies
    ''' them on every move over the button.
    ''' </summary>
    Private Sub b_exportar_MouseLeave(sender As Object, e As EventArgs) Handles b_exportar.MouseLeave
        DirectCast(sender, Button).ForeColor = Color.Blue
        DirectCast(sender, Button).BackColor = Color.White
    End Sub

    Private Sub b_exportar_MouseMove(sender As Object, e As MouseEventArgs) Handles b_exportar.MouseMove
        DirectCast(sender, Button).ForeColor = Color.White
        DirectCast(sender, Button).BackColor = Color.Blue
    End Sub
End Class
