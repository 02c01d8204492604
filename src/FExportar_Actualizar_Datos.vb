' Reads a user-chosen DBF file through the VFPOLEDB provider and bulk-copies it into the SQL
' Server table Actualizar_Datos_ZALTANO. It then checks that the table's row count equals the rows
' read and that every cve_unica converts to a number. It shows the result of the
' Regresa_Actualizar_Datos_ZALTANO procedure in dgv_inscripciones, and on request writes those
' rows to a dBASE IV file named by archivo in the user's Documents folder. The class field DT
' carries the procedure's result from b_mostrar_Click to b_exportar_Click. sqlconexion is reopened
' and closed by each checking step in turn.
Imports System.IO
Imports System.Data.SqlClient
Imports System.Data.OleDb

''' <summary>
''' Loads an update DBF into Actualizar_Datos_ZALTANO, checks the copy, shows the stored
''' procedure's result and writes it to a dBASE file in Documents.
''' </summary>
Public Class FExportar_Actualizar_Datos

    ''' <summary>
    ''' Folder of the exported dBASE file, ending in a backslash; it is empty until the form's Load
    ''' event fills it, and CrearTabla and lab_ruta depend on it.
    ''' </summary>
    Dim ruta_archivo As String = ""
    ''' <summary>
    ''' Export file name, completed by the constructors: the parameterless one yields
    ''' "ACTUA015.dbf", and clave_entidad "011" yields "ACTUA011.dbf".
    ''' </summary>
    Dim archivo As String = "ACTUA"
    ''' <summary>
    ''' Shared by the delete, count and content checks; each opens and closes it, because
    ''' SqlConnection.Open throws if the connection is already open.
    ''' </summary>
    Dim sqlconexion As SqlConnection
    Dim oledbconexion As OleDbConnection
    ''' <summary>
    ''' When True, Inicia_Importacion reports failure even after a successful copy; the failure
    ''' paths reset it to False.
    ''' </summary>
    Public cancelo As Boolean = False
    ''' <summary>
    ''' Holds the stored procedure's result between the Show click and the Export click; CrearTabla
    ''' writes this table, not the grid's bound copy.
    ''' </summary>
    Dim DT As DataTable = Nothing
    ''' <summary>
    ''' Install folders checked by Regresa_Ruta_Valida, which tries RUTA2 before RUTA1.
    ''' </summary>
    Const RUTA1 As String = "C:\Program Files\Instituto Ejemplo\SIAE\"
    Const RUTA2 As String = "C:\Archivos de Programa\Instituto Ejemplo\SIAE\"
    ''' <summary>
    ''' Full path of the DBF chosen in psCopiar_Archivo; Importar_DBF_SQL builds both its connection
    ''' string and its table name from this value.
    ''' </summary>
    Dim strArchivo_Origen As String = ""

    ''' <summary>
    ''' Builds the grid's schema: sixteen String columns in the same order as the procedure's
    ''' result, because Inserta_Renglones_DataTablexCodigo copies values by position. Only the first
    ''' four columns reject nulls.
    ''' </summary>
    Private Function Crea_Columnas_DataTablexCodigo() As DataTable
        Dim dt As New DataTable("Datos")
        Dim dc As DataColumn = Nothing

        dc = New DataColumn("cve_unica")
        dc.DataType = Type.GetType("System.String")
        dc.AllowDBNull = False
        dc.ReadOnly = False
        dt.Columns.Add(dc)

        dc = New DataColumn("ape_pat")
        dc.DataType = Type.GetType("System.String")
        dc.AllowDBNull = False
        dc.ReadOnly = False
        dt.Columns.Add(dc)

        dc = New DataColumn("ape_mat")
        dc.DataType = Type.GetType("System.String")
        dc.AllowDBNull = False
        dc.ReadOnly = False
        dt.Columns.Add(dc)

        dc = New DataColumn("nombres")
        dc.DataType = Type.GetType("System.String")
        dc.AllowDBNull = False
        dc.ReadOnly = False
        dt.Columns.Add(dc)

        dc = New DataColumn("edo_sies")
        dc.DataType = Type.GetType("System.String")
        dc.AllowDBNull = True
        dc.ReadOnly = False
        dt.Columns.Add(dc)

        dc = New DataColumn("generacion")
        dc.DataType = Type.GetType("System.String")
        dc.AllowDBNull = True
        dc.ReadOnly = False
        dt.Columns.Add(dc)

        dc = New DataColumn("niv_esp")
        dc.DataType = Type.GetType("System.String")
        dc.AllowDBNull = True
        dc.ReadOnly = False
        dt.Columns.Add(dc)

        dc = New DataColumn("nivel_sig")
        dc.DataType = Type.GetType("System.String")
        dc.AllowDBNull = True
        dc.ReadOnly = False
        dt.Columns.Add(dc)


        dc = New DataColumn("cve_ent")
        dc.DataType = Type.GetType("System.String")
        dc.AllowDBNull = True
        dc.ReadOnly = False
        dt.Columns.Add(dc)

        dc = New DataColumn("car_zaltano")
        dc.DataType = Type.GetType("System.String")
        dc.AllowDBNull = True
        dc.ReadOnly = False
        dt.Columns.Add(dc)

        dc = New DataColumn("carreradui")
        dc.DataType = Type.GetType("System.String")
        dc.AllowDBNull = True
        dc.ReadOnly = False
        dt.Columns.Add(dc)

        dc = New DataColumn("car_fac")
        dc.DataType = Type.GetType("System.String")
        dc.AllowDBNull = True
        dc.ReadOnly = False
        dt.Columns.Add(dc)

        dc = New DataColumn("carrerafac")
        dc.DataType = Type.GetType("System.String")
        dc.AllowDBNull = True
        dc.ReadOnly = False
        dt.Columns.Add(dc)

        dc = New DataColumn("edo_fac")
        dc.DataType = Type.GetType("System.String")
        dc.AllowDBNull = True
        dc.ReadOnly = False
        dt.Columns.Add(dc)

        dc = New DataColumn("sem_act")
        dc.DataType = Type.GetType("System.String")
        dc.AllowDBNull = True
        dc.ReadOnly = False
        dt.Columns.Add(dc)

        dc = New DataColumn("gen_fac")
        dc.DataType = Type.GetType("System.String")
        dc.AllowDBNull = True
        dc.ReadOnly = False
        dt.Columns.Add(dc)

        Return dt


    End Function

    ''' <summary>
    ''' Applies header and cell alignment, disables sorting, and sets visibility and header text for
    ''' one column looked up by name. The column must already exist, so the grid has to be bound
    ''' before this is called. The grid's font is reset to Arial 9 on every call.
    ''' </summary>
    Private Function Configura_Columna(ByVal dgv_datos As DataGridView, ByVal col_nombre As String, ByVal encabezado As String, ByVal visible As Boolean, ByVal solo_lectura As Boolean, ByVal agregada As Boolean _
                                     , ByVal align_header As DataGridViewContentAlignment, ByVal align_cell As DataGridViewContentAlignment, ByVal col_col As Color, Optional ByVal ancho As Short = 0) As DataGridView
        dgv_datos.Font = New System.Drawing.Font("ARIAL", 9.0!)

        dgv_datos.Columns(col_nombre).HeaderCell.Style.Alignment = align_header

        dgv_datos.Columns(col_nombre).DefaultCellStyle.Alignment = align_cell
        dgv_datos.Columns(col_nombre).SortMode = DataGridViewColumnSortMode.NotSortable
        dgv_datos.Columns(col_nombre).Visible = visible
        dgv_datos.Columns(col_nombre).HeaderText = encabezado
        Return dgv_datos
    End Function

    ''' <summary>
    ''' Configures the sixteen columns by name. A missing name throws, so the names must match those
    ''' created in Crea_Columnas_DataTablexCodigo.
    ''' </summary>
    Private Function Prepara_Columnas_DataGridView(ByVal dgv_datos As DataGridView) As DataGridView
        dgv_datos = Configura_Columna(dgv_datos, "cve_unica", "cve_unica", True, True, False, DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.MiddleCenter, Color.LightGray, 1)

        dgv_datos = Configura_Columna(dgv_datos, "ape_pat", "ape_pat", True, True, False, DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.MiddleLeft, Color.White, 0)

        dgv_datos = Configura_Columna(dgv_datos, "ape_mat", "ape_mat", True, True, False, DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.MiddleCenter, Color.LightGray, 1)
        dgv_datos = Configura_Columna(dgv_datos, "nombres", "nombres", True, True, False, DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.MiddleCenter, Color.White, 3)
        dgv_datos = Configura_Columna(dgv_datos, "edo_sies", "edo_sies", True, True, False, DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.MiddleCenter, Color.LightGray, 1)
        dgv_datos = Configura_Columna(dgv_datos, "generacion", "generacion", True, True, False, DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.MiddleCenter, Color.White, 3)
        dgv_datos = Configura_Columna(dgv_datos, "niv_esp", "niv_esp", True, True, False, DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.MiddleCenter, Color.White, 3)
        dgv_datos = Configura_Columna(dgv_datos, "nivel_sig", "nivel_sig", True, True, False, DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.MiddleCenter, Color.White, 3)
        dgv_datos = Configura_Columna(dgv_datos, "cve_ent", "cve_ent", True, True, False, DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.MiddleCenter, Color.White, 3)
        dgv_datos = Configura_Columna(dgv_datos, "car_zaltano", "car_zaltano", True, True, False, DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.MiddleCenter, Color.White, 3)
        dgv_datos = Configura_Columna(dgv_datos, "carreradui", "carreradui", True, True, False, DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.MiddleCenter, Color.White, 3)
        dgv_datos = Configura_Columna(dgv_datos, "car_fac", "car_fac", True, True, False, DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.MiddleCenter, Color.White, 3)
        dgv_datos = Configura_Columna(dgv_datos, "carrerafac", "carrerafac", True, True, False, DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.MiddleCenter, Color.White, 3)
        dgv_datos = Configura_Columna(dgv_datos, "edo_fac", "edo_fac", True, True, False, DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.MiddleCenter, Color.White, 3)
        dgv_datos = Configura_Columna(dgv_datos, "sem_act", "sem_act", True, True, False, DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.MiddleCenter, Color.White, 3)
        dgv_datos = Configura_Columna(dgv_datos, "gen_fac", "gen_fac", True, True, False, DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.MiddleCenter, Color.White, 3)
        Return dgv_datos
    End Function

    ''' <summary>
    ''' Copies every row of dt into a fresh schema table bound to the grid, then switches the
    ''' visible button from Show to Export. When dt is null or empty, it shows an error and clears
    ''' the grid instead.
    ''' </summary>
    Private Sub Configura_DataGridView(ByVal dt As DataTable)

        'Se crean los encabezados del Data Table
        Dim dt_gridview As DataTable = Crea_Columnas_DataTablexCodigo()
        Dim contador As Short = 0
        Dim rengl As String = ""
        Dim calif As Short = 0
        ' Clearing DataSource before assigning the new table makes the grid regenerate its columns
        ' from the new schema.
        dgv_inscripciones.DataSource = Nothing
        dgv_inscripciones.DataSource = dt_gridview
        ' This must run after the binding above, because the columns it configures are the ones
        ' the binding generates.
        Me.dgv_inscripciones = Prepara_Columnas_DataGridView(dgv_inscripciones)

        ' Rows are added to the table that is already bound, so they appear in the grid without
        ' rebinding.
        If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
            For i As Integer = 0 To dt.Rows.Count - 1
                dt_gridview = Inserta_Renglones_DataTablexCodigo(dt.Rows(i), dt_gridview, i, contador)
                If (i + 1) >= dt.Rows.Count Then
                    Exit For
                End If
            Next

            Me.dgv_inscripciones.Refresh()
            Me.dgv_inscripciones.ClearSelection()
            Me.b_exportar.Visible = True
            Me.b_exportar.Refresh()
            Me.b_mostrar.Visible = False
            Me.b_mostrar.Refresh()
        Else
            ' Reached only when dt has no rows; b_mostrar_Click already filters that case out, so
            ' this mainly guards other callers.
            MessageBox.Show("No se logró generar el listado de los datos actualizados", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.dgv_inscripciones.DataSource = Nothing
            Me.dgv_inscripciones.Refresh()
            Me.b_exportar.Visible = False
            Me.b_exportar.Refresh()
        End If

    End Sub

    ''' <summary>
    ''' Maps source positions 0 to 15 onto the named schema columns, so the source row needs at
    ''' least sixteen columns in that order. A null in any of the first four positions is rejected
    ''' when the row is added, because those columns disallow nulls.
    ''' </summary>
    Private Function Inserta_Renglones_DataTablexCodigo(ByVal obj_participantes As DataRow, ByVal DT_gridview As DataTable, ByVal indice As Integer, ByRef contador As Short) As DataTable
        Dim renglon As DataRow = Nothing

        renglon = DT_gridview.NewRow()

        renglon("cve_unica") = obj_participantes(0)
        renglon("ape_pat") = obj_participantes(1)
        renglon("ape_mat") = obj_participantes(2)
        renglon("nombres") = obj_participantes(3)
        renglon("edo_sies") = obj_participantes(4)
        renglon("generacion") = obj_participantes(5)
        renglon("niv_esp") = obj_participantes(6)
        renglon("nivel_sig") = obj_participantes(7)
        renglon("cve_ent") = obj_participantes(8)
        renglon("car_zaltano") = obj_participantes(9)
        renglon("carreradui") = obj_participantes(10)
        renglon("car_fac") = obj_participantes(11)
        renglon("carrerafac") = obj_participantes(12)
        renglon("edo_fac") = obj_participantes(13)
        renglon("sem_act") = obj_participantes(14)
        renglon("gen_fac") = obj_participantes(15)

        ' The row is attached to the passed table, which is the same object returned, so callers
        ' can reassign or ignore the return value.
        DT_gridview.Rows.Add(renglon)
        Return DT_gridview
    End Function

    ''' <summary>
    ''' Runs the stored procedure on its own connection built from My.Settings.conexion. It returns
    ''' the filled table only when it has rows; on an empty result or any exception, it returns
    ''' Nothing after closing the connection and disposing the adapter.
    ''' </summary>
    Private Function Regresa_Actualizar_Datos_ZALTANO_BD() As DataTable
        Dim conexion_bd As New SqlConnection(My.Settings.conexion)
        Dim sqladaptador As New SqlDataAdapter("Regresa_Actualizar_Datos_ZALTANO", conexion_bd)
        Dim dt As DataTable = Nothing
        Try

            ' Without StoredProcedure, the adapter would send the procedure name as plain SQL
            ' text.
            sqladaptador.SelectCommand.CommandType = CommandType.StoredProcedure
            conexion_bd.Open()
            dt = New DataTable()
            sqladaptador.Fill(dt)
            sqladaptador.Dispose()
            conexion_bd.Close()
            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                Return dt
            End If

        Catch ex As Exception
            MessageBox.Show(ex.ToString, "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        If conexion_bd.State = ConnectionState.Open Then conexion_bd.Close()
        sqladaptador.Dispose()
        ' Reached on an empty result and after a caught exception, so callers cannot tell these
        ' two cases apart.
        Return Nothing
    End Function

    ''' <summary>
    ''' Uses entity key "015" for the file name and My.Settings.conexion as it currently stands.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        archivo += "015.dbf"
        sqlconexion = New SqlConnection(My.Settings.conexion)
    End Sub

    ''' <summary>
    ''' Sets My.Settings.ChangeConnectionString from cadena before sqlconexion is built. The entity
    ''' key is appended to the export file name, so "019" gives "ACTUA019.dbf".
    ''' </summary>
    Public Sub New(ByVal cadena As String, ByVal clave_entidad As String)
        InitializeComponent()
        My.Settings.ChangeConnectionString = cadena
        Me.archivo += clave_entidad + ".dbf"
        My.Settings.ChangeConnectionString = cadena
        sqlconexion = New SqlConnection(My.Settings.conexion)
        Select Case clave_entidad

            Case "015"


            Case "011"


            Case "019"


            Case "020"



        End Select

    End Sub


    Private Sub FExportar_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The trailing backslash lets the file name be concatenated directly onto this folder.
        ruta_archivo = My.Computer.FileSystem.SpecialDirectories.MyDocuments + "\"
    End Sub

    ''' <summary>
    ''' Runs the import in a fixed order: choose the DBF, copy and verify it into SQL Server, check
    ''' cve_unica, then load the procedure's result. Each step runs only if the previous one
    ''' succeeded. On any failure, Show is made visible again so the user can retry.
    ''' </summary>
    Private Sub b_mostrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles b_mostrar.Click
        Me.lab_ruta.Visible = False
        Me.lab_ruta.Refresh()
        Me.b_mostrar.Visible = False
        Me.b_mostrar.Refresh()
        ' A False here only means no file was chosen or the dialog failed; the copy itself starts
        ' in Inicia_Importacion.
        If psCopiar_Archivo() Then
            If Inicia_Importacion() Then
                Me.b_exportar.Visible = False
                Me.b_exportar.Refresh()
                ' Verificar_Datos_Incongruentes_TE returns True when it finds a problem, so the
                ' display proceeds only on False.
                If Verificar_Datos_Incongruentes_TE() = False Then
                    ' The result is kept in the class field so that b_exportar_Click can export
                    ' exactly what was shown.
                    DT = Regresa_Actualizar_Datos_ZALTANO_BD()
                    If DT IsNot Nothing AndAlso DT.Rows.Count > 0 Then
                        Configura_DataGridView(DT)
                    Else
                        MessageBox.Show("NO hay datos que EXPORTAR", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Me.dgv_inscripciones.DataSource = Nothing
                        Me.dgv_inscripciones.Refresh()
                        Me.b_exportar.Visible = False
                        Me.b_exportar.Refresh()
                        Me.b_mostrar.Visible = True
                        Me.b_mostrar.Refresh()
                    End If


                Else
                    Me.dgv_inscripciones.DataSource = Nothing
                    Me.dgv_inscripciones.Refresh()
                    Me.b_exportar.Visible = False
                    Me.b_exportar.Refresh()
                    Me.b_mostrar.Visible = True
                    Me.b_mostrar.Refresh()
                End If


            Else
                Me.b_mostrar.Visible = True
                Me.b_mostrar.Refresh()
            End If

        Else
            ' This message also appears when the user simply cancels the file dialog, after
            ' psCopiar_Archivo has shown its own message.
            MessageBox.Show("Ocurrió un error al Copiar el archivo", "AVISO", MessageBoxButtons.OK, MessageBoxIcon.Information)
            cancelo = False
            Me.b_exportar.Visible = False
            Me.b_exportar.Refresh()

            Me.b_mostrar.Visible = True
            Me.b_mostrar.Refresh()
        End If

        Me.lab_estado.Visible = False
        Me.lab_estado.Refresh()

    End Sub

    ''' <summary>
    ''' Exports DT only while the grid has rows. Export is hidden during the write, and Show is made
    ''' visible afterwards whether the write succeeded or failed.
    ''' </summary>
    Private Sub b_exportar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles b_exportar.Click
        If Me.dgv_inscripciones IsNot Nothing AndAlso Me.dgv_inscripciones.Rows.Count > 0 Then
            Me.b_exportar.Visible = False
            Me.b_exportar.Refresh()

            ' CrearTabla receives the class field DT, which is filled by the latest successful
            ' Show.
            If CrearTabla(DT) Then


                MessageBox.Show("Se EXPORTARON correctamente los Datos" + ControlChars.NewLine + ControlChars.NewLine + "en el archivo: " + My.Computer.FileSystem.SpecialDirectories.MyDocuments + "\" + archivo, "AVISO", MessageBoxButtons.OK, MessageBoxIcon.Information)
                ' The label shows the full file path, but clicking it opens only the folder.
                Me.lab_ruta.Text = "click para abrir: " + ruta_archivo + archivo
                Me.lab_ruta.Refresh()
                Me.lab_ruta.Visible = True
                Me.lab_ruta.Refresh()
                Me.b_exportar.Visible = False
                Me.b_exportar.Refresh()
                Me.b_mostrar.Visible = True
                Me.b_mostrar.Refresh()
            Else
                MessageBox.Show("NO Se EXPORTARON los Datos, ocurrió un error", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Me.lab_ruta.Visible = False
                Me.lab_ruta.Refresh()
                Me.b_exportar.Visible = False
                Me.b_exportar.Refresh()
                Me.dgv_inscripciones.DataSource = Nothing
                Me.dgv_inscripciones.Refresh()
            End If
            Me.b_mostrar.Visible = True
            Me.b_mostrar.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Recreates the dBASE file from DT and inserts each row with one reused parameterized command.
    ''' It returns False and shows the exception text if any step fails, which can leave a partly
    ''' written file. Columns are read by position 0 to 15, so DT must keep the procedure's column
    ''' order.
    ''' </summary>
    Public Function CrearTabla(ByVal DT As DataTable) As Boolean
        Me.lab_estado.Text = "Espere un momento, Exportando..."
        Me.lab_estado.Visible = True
        Me.lab_estado.Refresh()
        ' For the Jet dBASE driver, Data Source is a folder, and each table is a file in that
        ' folder named after the table, so CREATE TABLE below creates ruta_archivo + archivo.
        Dim cadena_conexion As String = "Provider = Microsoft.Jet.OLEDB.4.0;Data Source = " + ruta_archivo + ";Extended Properties = dBASE IV;User ID=Admin;Password=;"
        Try
            'Si el archivo existe lo Borra para crearlo de nuevo
            If File.Exists(ruta_archivo + archivo) = True Then
                ' The existing file is removed first so that CREATE TABLE starts with no file of
                ' the same name in the folder.
                File.Delete(ruta_archivo + archivo)
            End If
            ' The connection is opened once for CREATE TABLE, closed, and opened again for all the
            ' inserts; the Using block closes it if an exception interrupts either phase.
            Using conne As New OleDb.OleDbConnection(cadena_conexion)
                ' The column widths here match the parameter sizes declared below. generacion and
                ' gen_fac are integer columns, which is why their values are converted with
                ' CShort.
                Dim tabla_sql = "CREATE TABLE " + archivo + " ( cve_unica Varchar(7) , ape_pat Varchar(30), ape_mat Varchar(30), nombres Varchar(30), edo_sies Varchar(2), generacion Integer,  niv_esp char(5),  nivel_sig Varchar(30), cve_ent Varchar(3), car_zaltano char(3), carreradui Varchar(45), car_fac Varchar(3), carrerafac Varchar(45),  edo_fac char(2),  sem_act Varchar(2), gen_fac Integer ) "
                Using cmd_sql As New OleDb.OleDbCommand(tabla_sql, conne)
                    conne.Open()
                    cmd_sql.ExecuteNonQuery()
                    conne.Close()
                End Using

                Dim sSql = "Insert into " + archivo + " (cve_unica, ape_pat, ape_mat, nombres, edo_sies, generacion, niv_esp, nivel_sig, cve_ent, car_zaltano, carreradui, car_fac, carrerafac, edo_fac, sem_act,  gen_fac )  VALUES(@cve_unica, @ape_pat, @ape_mat, @nombres, @edo_sies, @generacion, @niv_esp, @nivel_sig, @cve_ent, @car_zaltano, @carreradui, @car_fac, @carrerafac, @edo_fac, @sem_act,  @gen_fac );"


                ' OleDb binds parameters by position, not by name, so the order of the
                ' Parameters.Add calls must follow the VALUES list exactly.
                Dim comando As New OleDbCommand(sSql, conne)

                comando.Parameters.Add("@cve_unica", OleDbType.VarChar, 7)
                comando.Parameters.Add("@ape_pat", OleDbType.VarChar, 30)
                comando.Parameters.Add("@ape_mat", OleDbType.VarChar, 30)
                comando.Parameters.Add("@nombres", OleDbType.VarChar, 30)
                comando.Parameters.Add("@edo_sies", OleDbType.Char, 2)
                comando.Parameters.Add("@generacion", OleDbType.SmallInt)
                comando.Parameters.Add("@niv_esp", OleDbType.Char, 5)
                comando.Parameters.Add("@nivel_sig", OleDbType.VarChar, 30)
                comando.Parameters.Add("@cve_ent", OleDbType.VarChar, 3)
                comando.Parameters.Add("@car_zaltano", OleDbType.Char, 3)
                comando.Parameters.Add("@carreradui", OleDbType.VarChar, 45)
                comando.Parameters.Add("@car_fac", OleDbType.VarChar, 3)
                comando.Parameters.Add("@carrerafac", OleDbType.VarChar, 45)
                comando.Parameters.Add("@edo_fac", OleDbType.Char, 2)
                comando.Parameters.Add("@sem_act", OleDbType.VarChar, 2)
                comando.Parameters.Add("@gen_fac", OleDbType.SmallInt)

                conne.Open()

                ' With an empty DT the loop does nothing, leaving a file that has only the table
                ' definition, and the method still returns True.
                For x As Integer = 0 To DT.Rows.Count - 1
                    comando.Parameters("@cve_unica").Value = DT.Rows(x).Item(0)
                    comando.Parameters("@ape_pat").Value = DT.Rows(x).Item(1)
                    comando.Parameters("@ape_mat").Value = DT.Rows(x).Item(2)
                    comando.Parameters("@nombres").Value = DT.Rows(x).Item(3)
                    comando.Parameters("@edo_sies").Value = DT.Rows(x).Item(4)
                    ' CShort requires a numeric value between -32768 and 32767: "2019" becomes
                    ' 2019, while a null or non-numeric value throws and makes the whole export
                    ' return False.
                    comando.Parameters("@generacion").Value = CShort(DT.Rows(x).Item(5))
                    comando.Parameters("@niv_esp").Value = DT.Rows(x).Item(6)
                    comando.Parameters("@nivel_sig").Value = DT.Rows(x).Item(7)
                    comando.Parameters("@cve_ent").Value = DT.Rows(x).Item(8)
                    comando.Parameters("@car_zaltano").Value = DT.Rows(x).Item(9)
                    comando.Parameters("@carreradui").Value = DT.Rows(x).Item(10)
                    comando.Parameters("@car_fac").Value = DT.Rows(x).Item(11)
                    comando.Parameters("@carrerafac").Value = DT.Rows(x).Item(12)
                    comando.Parameters("@edo_fac").Value = DT.Rows(x).Item(13)
                    comando.Parameters("@sem_act").Value = DT.Rows(x).Item(14)
                    comando.Parameters("@gen_fac").Value = CShort(DT.Rows(x).Item(15))

                    comando.ExecuteNonQuery()
                Next

                conne.Close()

            End Using
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.lab_estado.Visible = False
            Me.lab_estado.Refresh()
            Return False
        End Try
        Me.lab_estado.Visible = False
        Me.lab_estado.Refresh()
        Return True
    End Function

    ''' <summary>
    ''' Returns RUTA2 if that folder exists, otherwise RUTA1 if it exists, otherwise an empty
    ''' string.
    ''' </summary>
    Private Function Regresa_Ruta_Valida() As String
        If My.Computer.FileSystem.DirectoryExists(RUTA2) Then
            Return RUTA2
        ElseIf My.Computer.FileSystem.DirectoryExists(RUTA1) Then
            Return RUTA1
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Opens Explorer at the export folder, not at the file itself.
    ''' </summary>
    Private Sub lab_ruta_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lab_ruta.Click
        Process.Start("explorer.exe", ruta_archivo)
    End Sub

    ''' <summary>
    ''' Shows a wait message and runs the delete, read, copy and count steps. It returns True only
    ''' when all of these succeed and cancelo is not set.
    ''' </summary>
    Public Function Inicia_Importacion() As Boolean
        Application.DoEvents()
        Me.lab_estado.Text = "Espere un momento, preparando información..."
        Me.lab_estado.Visible = True
        Me.lab_estado.Refresh()
        If Iniciar_Copia_DBF_SQL() Then
            Application.DoEvents()
            ' On this path the wait label stays visible; b_mostrar_Click hides it at its end.
            If cancelo Then
                Return False
            Else
                Application.DoEvents()

                Return True
            End If
        Else
            Application.DoEvents()
            MessageBox.Show("Ocurrió un error al realizar la importacion de los datos", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Application.DoEvents()
            cancelo = False
            Me.lab_estado.Visible = False
            Me.lab_estado.Refresh()
            Return False
        End If

    End Function

    ''' <summary>
    ''' Returns True only if the delete procedure reports success, the DBF yields rows, the bulk
    ''' copy succeeds, and the table's count equals the rows read.
    ''' </summary>
    Private Function Iniciar_Copia_DBF_SQL() As Boolean
        ' The delete procedure must succeed before any data is read or copied; otherwise the
        ' method stops here.
        If Elimina_Actualizar_Datos_ZALTANO_BD() Then
        Else
            Return False
        End If
        ' Nothing is returned for an empty or unreadable DBF, and Copiar_DT_SQL then returns
        ' False.
        Dim dt As DataTable = Importar_DBF_SQL()
        Dim copiar As Long = 0
        ' copiar is filled by reference with the number of rows read, which the count check
        ' compares against.
        If Copiar_DT_SQL(dt, copiar) Then
            If Verificar_Archivos_Copiados_TE(copiar) Then
                Return True
            End If
            Return False
        End If
        Return False
    End Function

    ''' <summary>
    ''' Calls the delete procedure and reads its first result cell. The values 1 and 0 mean success,
    ''' -1 and -2 show numbered error messages, and any other value, an empty result or an exception
    ''' returns False.
    ''' </summary>
    Private Function Elimina_Actualizar_Datos_ZALTANO_BD() As Boolean
        Dim sqlagente As New SqlDataAdapter("Elimina_Actualizar_Datos_ZALTANO", sqlconexion)
        Dim dt_datos As New DataTable()
        sqlagente.SelectCommand.CommandType = CommandType.StoredProcedure
        Try
            Application.DoEvents()
            sqlconexion.Open()
            Application.DoEvents()
            sqlagente.Fill(dt_datos)
            sqlagente.Dispose()
            sqlconexion.Close()
            If dt_datos IsNot Nothing AndAlso dt_datos.Rows.Count > 0 Then

                Application.DoEvents()
                ' The cell is compared as Object with late binding, so a value that cannot be
                ' compared with a number throws and is handled by the Catch below.
                If dt_datos.Rows(0)(0) = 1 OrElse dt_datos.Rows(0)(0) = 0 Then
                    Return True
                ElseIf dt_datos.Rows(0)(0) = -1 Then
                    MessageBox.Show("Ocurrió un error al actualizar datos 1", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
                ElseIf dt_datos.Rows(0)(0) = -2 Then
                    MessageBox.Show("Ocurrió un error al actualizar datos 2", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("Ocurrió un error" + ControlChars.NewLine + ex.ToString, "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        ' Runs after both the error and the fall-through paths, so the shared connection is closed
        ' before the next step opens it.
        If sqlconexion.State = ConnectionState.Open Then sqlconexion.Close()
        sqlagente.Dispose()
        sqlconexion.Close()
        Application.DoEvents()
        Return False
    End Function

    ''' <summary>
    ''' Reads the whole table of the chosen DBF into memory. It returns the table only if it has
    ''' rows; on an empty table or a read error it returns Nothing.
    ''' </summary>
    Private Function Importar_DBF_SQL() As DataTable

        Dim dt_origen As New DataTable
        Dim constr As String = "Provider=VFPOLEDB.1;Data Source="
        Dim constr1 As String = ";CODEPAGE=1252"
        ' The path is wrapped in double quotes so that folders with spaces work; code page 1252
        ' sets how the DBF's text bytes are decoded.
        Dim concatena As String = constr + ChrW(34) + strArchivo_Origen + ChrW(34) + constr1
        oledbconexion = New OleDbConnection(concatena)

        ' The chosen file name must contain a dot, because the table name is the part before its
        ' first dot: "D:\datos\padron.dbf" gives "padron.dbf", then "padron".
        Dim name_db As String = strArchivo_Origen.Substring(strArchivo_Origen.LastIndexOf("\") + 1)
        Dim dbnuevo As New OleDbDataAdapter(name_db.Substring(0, name_db.IndexOf(".")), oledbconexion)

        Try
            ' With TableDirect, the command text is treated as a table name, so the adapter reads
            ' the whole table.
            dbnuevo.SelectCommand.CommandType = CommandType.TableDirect
            oledbconexion.Open()
            Application.DoEvents()
            dbnuevo.Fill(dt_origen)
            Application.DoEvents()
            oledbconexion.Close()
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Application.DoEvents()
            If oledbconexion.State = ConnectionState.Open Then oledbconexion.Close()
        End Try


        If dt_origen IsNot Nothing AndAlso dt_origen.Rows.Count > 0 Then


            Return dt_origen
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Bulk-copies dt into Actualizar_Datos_ZALTANO on a new connection. copiar is set to the row
    ''' count before the copy, so it holds that count even if the write then fails.
    ''' </summary>
    Private Function Copiar_DT_SQL(ByVal dt As DataTable, ByRef copiar As Long) As Boolean
        If dt IsNot Nothing Then
            If dt.Rows.Count > 0 Then
                copiar = dt.Rows.Count
                Try
                    Using conn As New SqlConnection(My.Settings.conexion)
                        Application.DoEvents()
                        conn.Open()

                        Using cpy As New SqlBulkCopy(conn)
                            ' No ColumnMappings are set, so SqlBulkCopy maps columns by position.
                            ' The DBF's column order must match the column order of
                            ' Actualizar_Datos_ZALTANO, or values land in the wrong columns or
                            ' the copy fails.
                            cpy.DestinationTableName = "Actualizar_Datos_ZALTANO"

                            ' The timeout is in seconds, so large files are allowed to take a long
                            ' time before the copy is aborted.
                            cpy.BulkCopyTimeout = 10000

                            Application.DoEvents()
                            cpy.WriteToServer(dt)
                            Application.DoEvents()
                            cpy.Close()
                        End Using
                        conn.Close()
                    End Using
                Catch ex As Exception
                    MessageBox.Show(ex.ToString, "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Application.DoEvents()
                    Return False
                End Try
                dt = Nothing
            Else
                Return False
            End If
        Else
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Compares count(*) of the SQL table with the number of rows read. For example, 2500 rows read
    ''' and 2500 counted returns True, while 2500 read and 2499 counted shows both numbers and
    ''' returns False. A query error also returns False.
    ''' </summary>
    Private Function Verificar_Archivos_Copiados_TE(ByVal copiar As Long) As Boolean
        Dim copiados As Long = 0
        Dim sqlagente As New SqlDataAdapter("select count(*) from Actualizar_Datos_ZALTANO", sqlconexion)
        sqlagente.SelectCommand.CommandType = CommandType.Text
        Try
            Application.DoEvents()
            sqlconexion.Open()
            Application.DoEvents()
            ' ExecuteScalar is called on the adapter's own command, so no DataTable is filled for
            ' a single value.
            copiados = CLng(sqlagente.SelectCommand.ExecuteScalar())

            Application.DoEvents()
            sqlconexion.Close()
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Application.DoEvents()
            If sqlconexion.State = ConnectionState.Open Then sqlconexion.Close()
            Return False
        End Try
        If sqlconexion.State = ConnectionState.Open Then sqlconexion.Close()
        If copiar <> copiados Then
            MessageBox.Show("NO coinciden los registros a Copiar" + ControlChars.NewLine + ControlChars.NewLine + "A copiar : " + CStr(copiar) + "   Copiados: " + copiados.ToString)
            Application.DoEvents()
            Return False

        Else
            Application.DoEvents()
            Return True
        End If
    End Function

    ''' <summary>
    ''' Asks for the source DBF and stores its path. It returns False, with a message, when the
    ''' dialog is closed without a file name.
    ''' </summary>
    Private Function psCopiar_Archivo() As Boolean
        Application.DoEvents()
        strArchivo_Origen = ""
        Try
            OpenFileDialog1.Title = "BUSCAR ubicación del archivo '.dbf' para la Actualización de Datos."
            OpenFileDialog1.FileName = ""
            ' The dialog's result is not checked; the decision is based only on whether FileName
            ' was set.
            OpenFileDialog1.ShowDialog()
            Application.DoEvents()
            If OpenFileDialog1.FileName <> "" Then
                strArchivo_Origen = OpenFileDialog1.FileName

                Application.DoEvents()

                Application.DoEvents()
                Return True
            Else
                MessageBox.Show("NO Seleccionó el Archivo, es necesario que lo Seleccione", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If

        Catch ex As Exception
            MessageBox.Show(ex.ToString, "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Application.DoEvents()
        Return False
    End Function


    ''' <summary>
    ''' Swaps Show to blue text on white when the pointer leaves, undoing the hover colors set in
    ''' MouseMove.
    ''' </summary>
    Private Sub b_mostrar_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles b_mostrar.MouseLeave
        CType(sender, Button).ForeColor = Color.Blue
        CType(sender, Button).BackColor = Color.White
    End Sub

    Private Sub b_mostrar_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles b_mostrar.MouseMove
        CType(sender, Button).ForeColor = Color.White
        CType(sender, Button).BackColor = Color.Blue
    End Sub

    ''' <summary>
    ''' The Export button uses the same hover swap as Show, but in green.
    ''' </summary>
    Private Sub b_exportar_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles b_exportar.MouseLeave
        CType(sender, Button).ForeColor = Color.Green
        CType(sender, Button).BackColor = Color.White
    End Sub

    Private Sub b_exportar_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles b_exportar.MouseMove
        CType(sender, Button).ForeColor = Color.White
        CType(sender, Button).BackColor = Color.Green
    End Sub

    ''' <summary>
    ''' Returns True when the data must not be shown: a query error, an empty table, or any
    ''' cve_unica that CDbl cannot convert. It returns False only when every row's cve_unica is
    ''' numeric.
    ''' </summary>
    Private Function Verificar_Datos_Incongruentes_TE() As Boolean
        Dim copiados As Long = 0
        Dim sqlagente As New SqlDataAdapter("select * from Actualizar_Datos_ZALTANO", sqlconexion)
        Dim dt_datos As New DataTable
        sqlagente.SelectCommand.CommandType = CommandType.Text
        Try
            Application.DoEvents()
            sqlconexion.Open()
            Application.DoEvents()
            sqlagente.Fill(dt_datos)

            Application.DoEvents()
            sqlconexion.Close()
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Application.DoEvents()
            If sqlconexion.State = ConnectionState.Open Then sqlconexion.Close()
            Return True
        End Try
        If sqlconexion.State = ConnectionState.Open Then sqlconexion.Close()
        If dt_datos IsNot Nothing AndAlso dt_datos.Rows.Count > 0 Then
            Application.DoEvents()
            Dim dato_valido As Double = 0
            Try
                For i As Integer = 0 To dt_datos.Rows.Count - 1
                    Application.DoEvents()
                    ' The first failing row stops the loop: "0012345" converts, but "A12" or a
                    ' null throws and blocks the whole process.
                    dato_valido = CDbl(dt_datos.Rows(i).Item("cve_unica"))

                Next
            Catch ex As Exception
                MessageBox.Show("Dato no numerico en la columna cve_unica" + ControlChars.NewLine + "NO puede continuar el proceso.", "AVISO", MessageBoxButtons.OK, MessageBoxIcon.Error)

                Return True
            End Try
            Return False
        End If
        ' Reached when the table is empty after the copy, which also blocks the display.
        Application.DoEvents()
        Return True
    End Function
End Class
