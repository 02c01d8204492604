''' <summary>
''' The calling system's part: opens the named form with a connection string and cve_entidad,
''' as the school's administration system does.
''' Usage: ejemplo.exe FExportar|FExportarExamenUbicacion|FExportar_Actualizar_Datos cve_entidad cadena
''' </summary>
Module Programa

    Sub Main(ByVal args() As String)
        Dim cve_entidad As String = args(1)
        Dim cadena As String = args(2)
        Application.EnableVisualStyles()
        Select Case args(0)
            Case "FExportar"
                Application.Run(New FExportar(cadena, cve_entidad))
            Case "FExportarExamenUbicacion"
                Application.Run(New FExportarExamenUbicacion(cadena, cve_entidad))
            Case "FExportar_Actualizar_Datos"
                Application.Run(New FExportar_Actualizar_Datos(cadena, cve_entidad))
            Case Else
                Throw New ArgumentException("Forma desconocida: " & args(0))
        End Select
    End Sub
End Module
