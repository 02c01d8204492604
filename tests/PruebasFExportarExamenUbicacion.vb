<Collection("Formas")>
Public Class PruebasFExportarExamenUbicacion
    Private ReadOnly servidor As ServidorSql

    Public Sub New(ByVal servidor As ServidorSql)
        Me.servidor = servidor
    End Sub

    <Fact>
    Public Sub Job4_AlAbrir_LlenaCiclosEscolares1()
        Using forma As New FExportarExamenUbicacion(servidor.Cadena, "015")
            forma.Show()

            Assert.Equal({"[Elige]", "2025-2026 S1", "2024-2025 S2", "2024-2025 S1", "1900-1901 S1"}, Control(Of ComboBox)(forma, "cb_ciclo_escolar").Items.Cast(Of DataRowView)().Select(Function(r) r("ciclo2")))
        End Using
    End Sub

    <Fact>
    Public Sub Job5_ElegirCiclo_ListaSoloLosAlumnosInscritosDeSuEntidad()
        Using forma As New FExportarExamenUbicacion(servidor.Cadena, "015"), dialogos As New Dialogos()
            forma.Show()
            Control(Of ComboBox)(forma, "cb_ciclo_escolar").SelectedValue = "2024-2025 S1"

            Assert.Empty(dialogos.Mensajes)
            Assert.Equal({"1500101", "1500102", "1500103", "1500104"}, Columna(forma, "cve_unica"))
            Assert.Equal({"015"}, Columna(forma, "cve_ent").Distinct())
            Assert.Equal(11, Control(Of DataGridView)(forma, "dgv_inscripciones").Columns.Count)
        End Using
    End Sub
End Class
