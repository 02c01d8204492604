''' <summary>
''' Drives FExportar_Actualizar_Datos with an update file. Actualizacion writes the file with
''' Dbf.Escribir, and Dialogos types its path into the file dialog that b_mostrar opens. The form
''' then stages the records in the server's Actualizar_Datos_ZALTANO table and lists them with
''' columns from the faculty's data. b_exportar writes ACTUA015.dbf to Documentos. The failing cases
''' check the exact message and what stays visible or bound.
''' </summary>
<Collection("Formas")>
Public Class PruebasFExportar_Actualizar_Datos
    Private ReadOnly servidor As ServidorSql

    Public Sub New(ByVal servidor As ServidorSql)
        Me.servidor = servidor
    End Sub

    ''' <summary>
    ''' Writes an update file with one record per cve_unica, in a folder of its own whose path has
    ''' no dot but the extension's, as the form needs.
    ''' </summary>
    Private Shared Function Actualizacion(ByVal ParamArray cves() As String) As String
        ' Every test uses the same folder and file name, and WriteAllBytes replaces the previous
        ' file.
        Dim carpeta As String = Path.Combine(Path.GetTempPath(), "actualizar_zaltano")
        Directory.CreateDirectory(carpeta)
        Dim ruta As String = Path.Combine(carpeta, "ACTUALIZA.dbf")
        Dbf.Escribir(ruta, {"cve_unica C(7,0)", "ape_pat C(30,0)", "ape_mat C(30,0)", "nombres C(30,0)", "edo_sies C(2,0)", "generacion N(2,0)", "niv_esp C(5,0)", "nivel_sig C(30,0)", "cve_ent C(3,0)", "car_zaltan C(3,0)", "carreradui C(45,0)"},
                     cves.Select(Function(c) {c, "AP" & c, "MATERNO", "NOMBRE", "A", "24", "B1", "INTERMEDIO", If(c.StartsWith("15"), "015", "011"), "301", "Idiomas"}).ToArray())
        Return ruta
    End Function

    Private Shared Function Mostrar(ByVal forma As Form, ByVal dialogos As Dialogos) As List(Of String)
        forma.Show()
        Control(Of Button)(forma, "b_mostrar").PerformClick()
        ' Returns the live Mensajes list, not a copy, so messages raised later, such as by
        ' b_exportar, are added to it as well.
        Return dialogos.Mensajes
    End Function

    <Fact>
    Public Sub Mostrar_CopiaElArchivoYListaConLosDatosDeLaFacultad()
        Using forma As New FExportar_Actualizar_Datos(servidor.Cadena, "015"), dialogos As New Dialogos(Actualizacion("1500102", "1500101", "1100201"))
            Assert.Empty(Mostrar(forma, dialogos))

            ' The server holds exactly the three staged records.
            Assert.Equal(3, servidor.Consultar("SELECT cve_unica FROM Actualizar_Datos_ZALTANO").Rows.Count)
            ' The grid lists the records sorted by cve_unica, not in the file's order of 1500102,
            ' 1500101, 1100201.
            Assert.Equal({"1100201", "1500101", "1500102"}, Columna(forma, "cve_unica"))
            ' car_fac comes from the faculty's data, not from the file's car_zaltan of 301.
            Assert.Equal({"201", "101", "102"}, Columna(forma, "car_fac"))
            Assert.Equal({"Ingeniería Civil", "Licenciatura en Contaduría", "Licenciatura en Administración"}, Columna(forma, "carrerafac"))
            Assert.Equal({"24", "24", "24"}, Columna(forma, "gen_fac"))
            ' The 16 columns are the file's 11 fields plus car_fac, carrerafac, edo_fac, sem_act
            ' and gen_fac, the same 16 fields the export writes.
            Assert.Equal(16, Control(Of DataGridView)(forma, "dgv_inscripciones").Columns.Count)
            Assert.True(Control(Of Button)(forma, "b_exportar").Visible)
        End Using
    End Sub

    <Fact>
    Public Sub Exportar_EscribeACTUAConLoListado()
        Dim ruta As String = Path.Combine(Documentos, "ACTUA015.dbf")
        Using forma As New FExportar_Actualizar_Datos(servidor.Cadena, "015"), dialogos As New Dialogos(Actualizacion("1500101", "1100202"))
            Mostrar(forma, dialogos)
            Control(Of Button)(forma, "b_exportar").PerformClick()

            Dim archivo As New Dbf(ruta)
            ' generacion was written as N(2,0) but comes back as N(11,0), so the export sets its
            ' own field layout rather than copying the update file's.
            Assert.Equal({"cve_unica C(7,0)", "ape_pat C(30,0)", "ape_mat C(30,0)", "nombres C(30,0)", "edo_sies C(2,0)", "generacion N(11,0)", "niv_esp C(5,0)", "nivel_sig C(30,0)", "cve_ent C(3,0)", "car_zaltan C(3,0)", "carreradui C(45,0)", "car_fac C(3,0)", "carrerafac C(45,0)", "edo_fac C(2,0)", "sem_act C(2,0)", "gen_fac N(11,0)"}, archivo.Campos)
            IgualALaRejilla(forma, archivo)
            ' Single also shows that Mostrar raised no message.
            Assert.StartsWith("Se EXPORTARON correctamente los Datos", dialogos.Mensajes.Single())
        End Using
    End Sub

    <Fact>
    Public Sub Exportar_ValorMasAnchoQueSuCampo_DiceQueNoSeExportaron()
        ' 1500104's career has more than the 45 characters of carrerafac.
        Using forma As New FExportar_Actualizar_Datos(servidor.Cadena, "015"), dialogos As New Dialogos(Actualizacion("1500104"))
            Mostrar(forma, dialogos)
            Control(Of Button)(forma, "b_exportar").PerformClick()

            Assert.Equal("NO Se EXPORTARON los Datos, ocurrió un error", dialogos.Mensajes.Last())
            ' A failed export leaves the grid unbound.
            Assert.Null(Control(Of DataGridView)(forma, "dgv_inscripciones").DataSource)
        End Using
    End Sub

    <Fact>
    Public Sub Mostrar_DialogoSinArchivo_DiceQueNoSelecciono()
        Using forma As New FExportar_Actualizar_Datos(servidor.Cadena, "015"), dialogos As New Dialogos()
            ' With no file name the dialog closes as cancelled, and the first message must say
            ' that no file was chosen.
            Assert.Equal("NO Seleccionó el Archivo, es necesario que lo Seleccione", Mostrar(forma, dialogos).First())
            Assert.True(Control(Of Button)(forma, "b_mostrar").Visible)
        End Using
    End Sub

    <Fact>
    Public Sub Mostrar_CveUnicaNoNumerica_SeDetiene()
        Using forma As New FExportar_Actualizar_Datos(servidor.Cadena, "015"), dialogos As New Dialogos(Actualizacion("1500101", "A150010"))
            ' A150010 contains a letter, so processing stops with this as the only message.
            Assert.Equal({"Dato no numerico en la columna cve_unica" & vbCrLf & "NO puede continuar el proceso."}, Mostrar(forma, dialogos))
            Assert.Null(Control(Of DataGridView)(forma, "dgv_inscripciones").DataSource)
            Assert.False(Control(Of Button)(forma, "b_exportar").Visible)
        End Using
    End Sub

    <Fact>
    Public Sub Mostrar_MasDe32767Registros_LosLista()
        ' 32768 is one past Int16's maximum of 32767, and the repeated key still yields one row
        ' per record.
        Using forma As New FExportar_Actualizar_Datos(servidor.Cadena, "015"), dialogos As New Dialogos(Actualizacion(Enumerable.Repeat("1500101", 32768).ToArray()))
            Assert.Empty(Mostrar(forma, dialogos))
            Assert.Equal(32768, Columna(forma, "cve_unica").Length)
        End Using
    End Sub

    <Fact>
    Public Sub Mostrar_CopiadosNoCoincidenConLeidos_SeDetiene()
        ' A trigger on the stand-in's SQLite doubles every staged row.
        servidor.Consultar("CREATE TRIGGER duplica AFTER INSERT ON Actualizar_Datos_ZALTANO BEGIN INSERT INTO Actualizar_Datos_ZALTANO (cve_unica) VALUES (NEW.cve_unica); END")
        ' The trigger lives on the server shared by the whole collection, so Finally drops it even
        ' when an assertion fails.
        Try
            Using forma As New FExportar_Actualizar_Datos(servidor.Cadena, "015"), dialogos As New Dialogos(Actualizacion("1500101", "1500102"))
                ' Two records are read, but four rows exist after the trigger doubles each insert.
                Assert.Equal("NO coinciden los registros a Copiar" & vbCrLf & vbCrLf & "A copiar : 2   Copiados: 4", Mostrar(forma, dialogos).First())
                Assert.False(Control(Of Button)(forma, "b_exportar").Visible)
                Assert.True(Control(Of Button)(forma, "b_mostrar").Visible)
            End Using
        Finally
            servidor.Consultar("DROP TRIGGER duplica")
        End Try
    End Sub
End Class
