' Stand-in for the ExportarFotos_BDArchivo photo-export library, which can't be had here. It
' holds only what FExportarExamenUbicacion calls: the form, its constructor and its work.

''' <summary>
''' When shown, writes the photo of each cve_unica of the comma list from the database to
''' ruta\cve_unica.jpg, shows how many it wrote and closes with OK.
''' </summary>
Public Class FormExportar
    Inherits Form

    Private ReadOnly conexion As String
    Private ReadOnly lista As String
    Private ReadOnly ruta As String
    Private ReadOnly lab_estado As New Label With {.Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleCenter}

    Public Sub New(ByVal conexion As String, ByVal lista As String, ByVal ruta As String)
        Me.conexion = conexion
        Me.lista = lista
        Me.ruta = ruta
        Text = "Exportar Fotos"
        StartPosition = FormStartPosition.CenterParent
        Controls.Add(lab_estado)
    End Sub

    Protected Overrides Sub OnShown(ByVal e As EventArgs)
        MyBase.OnShown(e)
        Dim claves() As String = lista.Split(","c)
        Dim escritas As Integer = 0

        Using cnn As New SqlConnection(conexion), cmd As New SqlCommand("Regresa_Foto_Alumno", cnn)
            cmd.CommandType = CommandType.StoredProcedure
            cmd.Parameters.Add("@cve_unica", SqlDbType.VarChar, 7)
            cnn.Open()
            For Each cve_unica As String In claves
                cmd.Parameters("@cve_unica").Value = cve_unica
                Dim foto() As Byte = TryCast(cmd.ExecuteScalar(), Byte())
                If foto IsNot Nothing Then
                    File.WriteAllBytes(ruta + "\" + cve_unica + ".jpg", foto)
                    escritas += 1
                End If
            Next
        End Using

        lab_estado.Text = "Fotos exportadas: " & escritas & " de " & claves.Length
        lab_estado.Refresh()
        DialogResult = DialogResult.OK
    End Sub
End Class
