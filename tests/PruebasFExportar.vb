''' <summary>
''' Drives FExportar on the shared sample database. Picking a cycle in cb_ciclo_escolar fills
''' dgv_inscripciones and the cycle's detail label, and b_exportar writes EXAUBI015.dbf to
''' Documentos. Each test builds its own form, and creates a Dialogos first wherever a message box
''' may appear, so boxes raised inside SelectedValue or PerformClick are recorded instead of
''' blocking.
''' </summary>
<Collection("Formas")>
Public Class PruebasFExportar
    Private ReadOnly servidor As ServidorSql

    Public Sub New(ByVal servidor As ServidorSql)
        Me.servidor = servidor
    End Sub

    <Fact>
    Public Sub AlAbrir_LlenaCiclosEscolaresConElPrimeroElige()
        Using forma As New FExportar(servidor.Cadena, "015")
            ' Show raises Load and creates the controls before anything is read or set.
            forma.Show()
            Dim combo = Control(Of ComboBox)(forma, "cb_ciclo_escolar")

            ' The items are DataRowViews of the bound table and are compared by their ciclo2
            ' column.
            Assert.Equal(CiclosDeMuestra, combo.Items.Cast(Of DataRowView)().Select(Function(r) r("ciclo2")))
            Assert.Equal("[Elige]", combo.Text)
        End Using
    End Sub

    <Fact>
    Public Sub ElegirCiclo_ListaSusInscripcionesYElDetalle()
        Using forma As New FExportar(servidor.Cadena, "015"), dialogos As New Dialogos()
            forma.Show()
            ' Setting SelectedValue raises the selection change synchronously, so the grid is
            ' already filled when the next line runs.
            Control(Of ComboBox)(forma, "cb_ciclo_escolar").SelectedValue = "2024-2025 S1"

            Assert.Empty(dialogos.Mensajes)
            ' 1500104 appears twice, once per subject. Those are rows four and five, which the
            ' next line reads as FRA01 and ING01.
            Assert.Equal({"1500101", "1500102", "1500103", "1500104", "1500104", "1100201", "1100202"}, Columna(forma, "cve_unica"))
            Assert.Equal({"FRA01", "ING01"}, Columna(forma, "cve_mat").Skip(3).Take(2))
            ' The 19 columns match the 19 fields of the EXAUBI file checked in the export test.
            Assert.Equal(19, Control(Of DataGridView)(forma, "dgv_inscripciones").Columns.Count)
            Assert.Equal("Semestre agosto 2024 - enero 2025", Control(Of Label)(forma, "lab_detalle_ciclo").Text)
            Assert.True(Control(Of Button)(forma, "b_exportar").Visible)
        End Using
    End Sub

    <Fact>
    Public Sub EligeY1900_NoCarganNada_YCicloSinInscripcionesAvisaYOcultaExportar()
        Using forma As New FExportar(servidor.Cadena, "015"), dialogos As New Dialogos()
            forma.Show()
            Dim combo = Control(Of ComboBox)(forma, "cb_ciclo_escolar")
            Dim rejilla = Control(Of DataGridView)(forma, "dgv_inscripciones")
            combo.SelectedValue = "2024-2025 S2"
            ' This reference lets Assert.Same prove that the next two selections leave the same
            ' table bound.
            Dim listado As Object = rejilla.DataSource

            combo.SelectedValue = "1900-1901 S1"
            combo.SelectedValue = "[Elige]"
            Assert.Same(listado, rejilla.DataSource)
            Assert.Equal("Semestre febrero - julio 2025", Control(Of Label)(forma, "lab_detalle_ciclo").Text)
            Assert.Empty(dialogos.Mensajes)

            combo.SelectedValue = "2025-2026 S1"
            Assert.Equal({"NO hay inscripciones que EXPORTAR"}, dialogos.Mensajes)
            Assert.Null(rejilla.DataSource)
            Assert.False(Control(Of Button)(forma, "b_exportar").Visible)
        End Using
    End Sub

    <Fact>
    Public Sub Exportar_ReemplazaEXAUBIConLasInscripcionesListadas()
        Dim ruta As String = Path.Combine(Documentos, "EXAUBI015.dbf")
        ' The file holds plain text, so Dbf below can only parse it if the export replaced it.
        File.WriteAllText(ruta, "archivo de una exportacion anterior")
        Using forma As New FExportar(servidor.Cadena, "015"), dialogos As New Dialogos()
            forma.Show()
            Control(Of ComboBox)(forma, "cb_ciclo_escolar").SelectedValue = "2024-2025 S1"
            Control(Of Button)(forma, "b_exportar").PerformClick()

            Dim archivo As New Dbf(ruta)
            Assert.Equal({"cic_esc C(5,0)", "per_imp C(2,0)", "cve_gpo C(3,0)", "cve_mat C(5,0)", "cve_unica C(7,0)", "cve_ent C(3,0)", "hora C(8,0)", "fecha D(8,0)", "ape_pat C(30,0)", "ape_mat C(30,0)", "nombres C(30,0)", "generacion N(2,0)", "cve_car C(3,0)", "plan N(2,0)", "edo C(1,0)", "sem_actual N(2,0)", "regular C(1,0)", "modif C(8,0)", "carrera C(120,0)"}, archivo.Campos)
            IgualALaRejilla(forma, archivo)
            ' Single also shows that choosing the cycle raised no message before the export.
            Assert.StartsWith("Se EXPORTARON correctamente los Datos", dialogos.Mensajes.Single())
            Assert.Equal("click para abrir: " & Documentos & "\EXAUBI015.dbf", Control(Of Label)(forma, "lab_ruta").Text)
        End Using
    End Sub
End Class
