''' <summary>
''' Drives FExportarExamenUbicacion, which lists only the students of the entity it is given.
''' Exporting writes ZALTANO015.dbf, plus one .jpg for each listed student that has a photo, into a
''' folder named after the entity under Documentos. The export test checks the file against the grid
''' and the photos against the server's Alumnos table.
''' </summary>
<Collection("Formas")>
Public Class PruebasFExportarExamenUbicacion
    Private ReadOnly servidor As ServidorSql

    Public Sub New(ByVal servidor As ServidorSql)
        Me.servidor = servidor
    End Sub

    <Fact>
    Public Sub AlAbrir_LlenaCiclosEscolares1()
        Using forma As New FExportarExamenUbicacion(servidor.Cadena, "015")
            forma.Show()

            Assert.Equal(CiclosDeMuestra, Control(Of ComboBox)(forma, "cb_ciclo_escolar").Items.Cast(Of DataRowView)().Select(Function(r) r("ciclo2")))
        End Using
    End Sub

    <Fact>
    Public Sub ElegirCiclo_ListaSoloLosAlumnosInscritosDeSuEntidad()
        Using forma As New FExportarExamenUbicacion(servidor.Cadena, "015"), dialogos As New Dialogos()
            forma.Show()
            Control(Of ComboBox)(forma, "cb_ciclo_escolar").SelectedValue = "2024-2025 S1"

            Assert.Empty(dialogos.Mensajes)
            ' Four students, each listed once. FExportar lists seven rows for the same cycle, with
            ' 1500104 twice.
            Assert.Equal({"1500101", "1500102", "1500103", "1500104"}, Columna(forma, "cve_unica"))
            ' A single distinct value means every row carries entity 015.
            Assert.Equal({"015"}, Columna(forma, "cve_ent").Distinct())
            ' The 11 columns match the 11 fields of the ZALTANO file.
            Assert.Equal(11, Control(Of DataGridView)(forma, "dgv_inscripciones").Columns.Count)
        End Using
    End Sub

    <Fact>
    Public Sub Exportar_EscribeZALTANOYLasFotosDeLosListados()
        Dim carpeta As String = Path.Combine(Documentos, "015")
        ' Removing the folder first means the photo list below holds only files this export wrote.
        If Directory.Exists(carpeta) Then
            Directory.Delete(carpeta, True)
        End If
        Using forma As New FExportarExamenUbicacion(servidor.Cadena, "015"), dialogos As New Dialogos()
            forma.Show()
            Control(Of ComboBox)(forma, "cb_ciclo_escolar").SelectedValue = "2024-2025 S1"
            Control(Of Button)(forma, "b_exportar").PerformClick()

            Dim archivo As New Dbf(Path.Combine(carpeta, "ZALTANO015.dbf"))
            Assert.Equal({"cve_unica C(7,0)", "ape_pat C(30,0)", "ape_mat C(30,0)", "nombres C(30,0)", "cve_car C(3,0)", "carrera C(120,0)", "cve_ent C(3,0)", "tel C(10,0)", "sexo C(1,0)", "fnac D(8,0)", "cap_dif C(1,0)"}, archivo.Campos)
            IgualALaRejilla(forma, archivo)
            Assert.StartsWith("Se EXPORTARON correctamente los Datos", dialogos.Mensajes.Single())

            ' 1500103 has no photo, and 1500105 has one but is not enrolled in the cycle.
            Assert.Equal({"1500101.jpg", "1500102.jpg", "1500104.jpg"}, Directory.GetFiles(carpeta, "*.jpg").Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f))
            For Each alumno As DataRow In servidor.Consultar("SELECT cve_unica, foto FROM Alumnos WHERE cve_unica IN ('1500101', '1500102', '1500104')").Rows
                ' Each photo file must equal its student's foto column byte for byte.
                Assert.Equal(CType(alumno("foto"), Byte()), File.ReadAllBytes(Path.Combine(carpeta, alumno("cve_unica") & ".jpg")))
            Next
        End Using
    End Sub
End Class
