Imports System.Reflection
Imports System.Text.RegularExpressions

''' <summary>
''' Shared helpers for the form tests. The xUnit collection "Formas" gives every test class that
''' joins it one ServidorSql, which starts the stub server once and kills it when the collection
''' ends, and xUnit runs the classes of one collection one after another. A test builds a form on
''' Cadena, opens a Dialogos to answer the boxes the form raises, and drives the form by control
''' name through the Formas module. Exported files are read back with Dbf, which checks the header
''' while parsing, and update files are built with Dbf.Escribir.
''' </summary>
<CollectionDefinition("Formas")>
Public Class ColeccionFormas
    Implements ICollectionFixture(Of ServidorSql)
End Class

''' <summary>
''' The SQL Server stand-in of stubs/SqlServer, started with its sample data on a free port.
''' </summary>
Public NotInheritable Class ServidorSql
    Implements IDisposable

    ''' <summary>
    ''' Connection string for the port chosen below; it is set once in the constructor and used by
    ''' the tests and by Consultar.
    ''' </summary>
    Public ReadOnly Cadena As String
    Private ReadOnly proceso As Process

    Public Sub New()
        Dim raiz As String = AppDomain.CurrentDomain.BaseDirectory
        ' Climbs from the test binaries' folder until it reaches the folder that holds the
        ' solution file, so the stub path below resolves at any build output depth.
        While Not File.Exists(Path.Combine(raiz, "ExportarZALTANO.slnx"))
            ' Trimming the trailing slash makes GetDirectoryName drop a real folder level rather
            ' than just the slash.
            raiz = Path.GetDirectoryName(raiz.TrimEnd("/"c))
        End While
        ' Port 0 makes the operating system pick a free loopback port. The listener is stopped at
        ' once so the stub can bind that port itself.
        Dim escucha As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        escucha.Start()
        Dim puerto As Integer = CType(escucha.LocalEndpoint, Net.IPEndPoint).Port
        escucha.Stop()
        ' Runs the stub under mono with the port as its only argument. The quotes keep spaces in
        ' the path intact, and stdout is redirected so the next step can wait on it.
        Dim inicio As New ProcessStartInfo("mono", """" & Path.Combine(raiz, "stubs/SqlServer/bin/Debug/net48/SqlServer.exe") & """ " & puerto) With {
            .UseShellExecute = False, .RedirectStandardOutput = True}
        proceso = Process.Start(inicio)
        ' Blocks until the stub writes its first line, so no test connects before the server is
        ' up.
        proceso.StandardOutput.ReadLine()
        Cadena = "Data Source=localhost," & puerto & ";Initial Catalog=ZALTANO;User ID=zaltano;Password=zaltano"
    End Sub

    ''' <summary>
    ''' Runs any SQL on a fresh connection. Statements with no result set, such as the trigger DDL
    ''' in the update tests, return an empty table.
    ''' </summary>
    Public Function Consultar(ByVal sql As String) As DataTable
        Dim tabla As New DataTable()
        Using adaptador As New SqlClient.SqlDataAdapter(sql, Cadena)
            adaptador.Fill(tabla)
        End Using
        Return tabla
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        proceso.Kill()
    End Sub
End Class

''' <summary>
''' Answers the modal dialogs that a form opens while a test drives it: keeps the text of each
''' message box and closes it, and answers the file dialog with Archivo (Nothing cancels it).
''' </summary>
Friend NotInheritable Class Dialogos
    Implements IDisposable

    ''' <summary>
    ''' Text of every answered message box, in the order the boxes appeared.
    ''' </summary>
    Public ReadOnly Mensajes As New List(Of String)
    Public Archivo As String
    ''' <summary>
    ''' A WinForms timer ticks on the UI thread, and it keeps ticking inside the nested message loop
    ''' that a modal dialog runs. So it can close a dialog while the test's call that opened it is
    ''' still blocked.
    ''' </summary>
    Private WithEvents reloj As New Timer With {.Interval = 100}

    Public Sub New(Optional ByVal archivo As String = Nothing)
        Me.Archivo = archivo
        ' The timer starts in the constructor, so a Dialogos must exist before the action that
        ' opens a dialog.
        reloj.Start()
    End Sub

    ''' <summary>
    ''' Reads a private instance field by reflection. tipo is needed for fields declared on a base
    ''' class, because GetField on the derived type does not return a base class's private fields.
    ''' If the field is missing, GetField returns Nothing and GetValue throws.
    ''' </summary>
    Private Shared Function Campo(ByVal objeto As Object, ByVal nombre As String, Optional ByVal tipo As Type = Nothing) As Object
        Return If(tipo, objeto.GetType()).GetField(nombre, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(objeto)
    End Function

    Private Sub reloj_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles reloj.Tick
        ' Copies the open forms first, because closing a form while enumerating
        ' Application.OpenForms would change the collection under the loop.
        For Each forma As Form In Application.OpenForms.Cast(Of Form)().ToList()
            ' Dialogs are recognised by runtime type name and private field names of the WinForms
            ' implementation in use, not through public API.
            Select Case forma.GetType().Name
                Case "MessageBoxForm"
                    Mensajes.Add(CStr(Campo(forma, "msgbox_text")))
                    forma.Close()
                Case "DialogForm"
                    Dim dialogo As Object = Campo(forma, "owner")
                    If Archivo Is Nothing Then
                        forma.Close()
                    Else
                        ' Types the name into the dialog and then clicks its open/save button, so
                        ' the dialog accepts the file as a user would.
                        CType(Campo(dialogo, "fileNameComboBox", GetType(FileDialog)), ComboBox).Text = Archivo
                        CType(Campo(dialogo, "openSaveButton", GetType(FileDialog)), Button).PerformClick()
                    End If
            End Select
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' After this the timer is stopped, and a dialog opened later stays open and blocks the
        ' test.
        reloj.Dispose()
    End Sub
End Class

Friend Module Formas

    Public Function Control(Of T As Windows.Forms.Control)(ByVal forma As Form, ByVal nombre As String) As T
        ' Only the form's direct children are searched. A control inside a container, or a wrong
        ' name, comes back as Nothing.
        Return CType(forma.Controls(nombre), T)
    End Function

    ''' <summary>
    ''' The rows that the form's grid is bound to, one column's values.
    ''' </summary>
    Public Function Columna(ByVal forma As Form, ByVal nombre As String) As String()
        ' When the grid has no DataSource, for example after a failed load, tabla is Nothing and
        ' the next line throws.
        Dim tabla As DataTable = CType(Control(Of DataGridView)(forma, "dgv_inscripciones").DataSource, DataTable)
        ' Rows come in the table's own order, not the grid's display order. DBNull becomes an
        ' empty string.
        Return tabla.Rows.Cast(Of DataRow)().Select(Function(r) r(nombre).ToString()).ToArray()
    End Function

    ''' <summary>
    ''' The file holds the rows that the grid lists, field by field (dates as yyyymmdd).
    ''' </summary>
    Public Sub IgualALaRejilla(ByVal forma As Form, ByVal archivo As Dbf)
        Dim tabla As DataTable = CType(Control(Of DataGridView)(forma, "dgv_inscripciones").DataSource, DataTable)
        ' Counts are compared first, so a missing or extra record fails here rather than as an
        ' index error inside the loop.
        Assert.Equal(tabla.Rows.Count, archivo.Registros.Count)
        For i As Integer = 0 To tabla.Rows.Count - 1
            For Each columna As DataColumn In tabla.Columns
                Dim valor As Object = tabla.Rows(i)(columna)
                ' Dates compare as eight-digit yyyyMMdd text, and other values are trimmed,
                ' matching the way Dbf returns each field with blanks cut.
                Dim esperado As String = If(TypeOf valor Is DateTime, CDate(valor).ToString("yyyyMMdd"), valor.ToString().Trim())
                ' Fields are looked up by the first ten characters of the column name, the longest
                ' name a dBASE field holds. Record i must match row i, so the file must keep the
                ' table's row order.
                Assert.Equal(esperado, archivo.Registros(i)(Left(columna.ColumnName, 10)))
            Next
        Next
    End Sub

    Public ReadOnly Documentos As String = My.Computer.FileSystem.SpecialDirectories.MyDocuments

    ''' <summary>
    ''' The cycles of the sample data in the order the combo boxes list them.
    ''' </summary>
    Public ReadOnly CiclosDeMuestra() As String = {"[Elige]", "2025-2026 S1", "2024-2025 S2", "2024-2025 S1", "1900-1901 S1"}
End Module

''' <summary>
''' A dBASE file as any dBASE reader sees it: its fields as "name T(width,decimals)" and the text
''' of each record's fields, blanks cut; or written from the same description.
''' </summary>
Friend Class Dbf
    ''' <summary>
    ''' Entries are in file order, for example "cve_unica C(7,0)", the same form that Escribir
    ''' parses.
    ''' </summary>
    Public ReadOnly Campos As New List(Of String)
    Public ReadOnly Registros As New List(Of Dictionary(Of String, String))
    ''' <summary>
    ''' Code page 1252 is one byte per character, so a field of width w decodes from exactly w
    ''' bytes, and padded text encodes back to w bytes.
    ''' </summary>
    Private Shared ReadOnly ansi As Text.Encoding = Text.Encoding.GetEncoding(1252)

    Public Sub New(ByVal ruta As String)
        Dim datos() As Byte = File.ReadAllBytes(ruta)
        Dim nombres As New List(Of String)
        Dim anchos As New List(Of Integer)
        ' Field descriptors are 32 bytes each and follow the 32-byte header. Their list ends at a
        ' 0x0D byte.
        Dim i As Integer = 32
        While datos(i) <> &HD
            ' The name fills the first 11 bytes. The type letter sits at offset 11, the width at
            ' 16 and the decimals at 17.
            nombres.Add(Text.Encoding.ASCII.GetString(datos, i, 11).TrimEnd(ChrW(0)))
            anchos.Add(datos(i + 16))
            Campos.Add(nombres.Last() & " " & ChrW(datos(i + 11)) & "(" & datos(i + 16) & "," & datos(i + 17) & ")")
            i += 32
        End While
        ' The header length at offset 8 is 32 + 32·n + 1 for n fields, for example 385 for the 11
        ' fields of the update file.
        Assert.Equal(i + 1, BitConverter.ToInt16(datos, 8))
        ' The record length at offset 10 is one leading byte plus all widths, for example 1 + 187
        ' = 188 for that same file.
        Assert.Equal(1 + anchos.Sum(), BitConverter.ToInt16(datos, 10))
        Dim posicion As Integer = i + 1
        For r As Integer = 1 To BitConverter.ToInt32(datos, 4)
            Dim registro As New Dictionary(Of String, String)
            ' Skips the single byte that leads each record.
            posicion += 1
            For c As Integer = 0 To nombres.Count - 1
                ' Fields sit back to back by width. Trim cuts padding on both sides, so
                ' right-padded text and left-padded numbers both come out bare.
                registro(nombres(c)) = ansi.GetString(datos, posicion, anchos(c)).Trim()
                posicion += anchos(c)
            Next
            Registros.Add(registro)
        Next
        ' A record count or width that doesn't match the bytes leaves posicion away from the
        ' trailing 0x1A and fails here.
        Assert.Equal(&H1A, CInt(datos(posicion)))
    End Sub

    Public Shared Sub Escribir(ByVal ruta As String, ByVal campos() As String, ByVal registros()() As String)
        ' The groups are name, type letter, width and decimals. A description that doesn't match
        ' leaves the groups empty, and the conversions below throw.
        Dim definiciones = campos.Select(Function(c) Regex.Match(c, "(\w+) (\w)\((\d+),(\d+)\)")).ToArray()
        Dim datos As New List(Of Byte) From {3, 124, 12, 16}
        Dim anchos = definiciones.Select(Function(d) CInt(d.Groups(3).Value)).ToArray()
        ' The record count is written as an Int32, which has room for the 32768 records of the
        ' large-file test.
        datos.AddRange(BitConverter.GetBytes(registros.Length))
        datos.AddRange(BitConverter.GetBytes(CShort(33 + 32 * campos.Length)))
        datos.AddRange(BitConverter.GetBytes(CShort(1 + anchos.Sum())))
        ' Zeros bring the header to 32 bytes: 4 + 4 + 2 + 2 + 20.
        datos.AddRange(New Byte(19) {})
        For Each d In definiciones
            ' The name is NUL-padded to 11 bytes and followed by the type byte. After four zeros,
            ' width lands at offset 16 and decimals at 17, and 14 more zeros make 32 bytes.
            datos.AddRange(Text.Encoding.ASCII.GetBytes(d.Groups(1).Value.PadRight(11, ChrW(0))))
            datos.Add(CByte(AscW(d.Groups(2).Value)))
            datos.AddRange({0, 0, 0, 0, CByte(d.Groups(3).Value), CByte(d.Groups(4).Value)})
            datos.AddRange(New Byte(13) {})
        Next
        datos.Add(&HD)
        For Each registro In registros
            datos.Add(32)
            For c As Integer = 0 To campos.Length - 1
                ' Numeric (N) fields are right-aligned with left padding, and all other fields are
                ' left-aligned.
                Dim valor As String = If(definiciones(c).Groups(2).Value = "N", registro(c).PadLeft(anchos(c)), registro(c).PadRight(anchos(c)))
                datos.AddRange(ansi.GetBytes(valor))
            Next
        Next
        datos.Add(&H1A)
        File.WriteAllBytes(ruta, datos.ToArray())
    End Sub
End Class
