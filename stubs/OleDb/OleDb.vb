' Stand-in for the Jet 4.0 dBASE IV and VFP OLE DB providers, which only Windows has (Mono's
' OleDbConnection throws "OleDb is not implemented"). It is compiled into the library when not
' building on Windows, and declares only the members that the forms call:
' - Provider Microsoft.Jet.OLEDB.4.0 (Extended Properties dBASE IV): Data Source is a folder,
'   CREATE TABLE creates a dBASE file there and INSERT INTO appends one record to it.
' - Provider VFPOLEDB.1: Data Source is the .dbf, and a TableDirect Fill reads its records.

Namespace Global.System.Data.OleDb

    Public Class OleDbConnection
        Implements IDisposable

        Private ReadOnly propiedades As New Common.DbConnectionStringBuilder()

        Public Sub New(ByVal connectionString As String)
            propiedades.ConnectionString = connectionString
        End Sub

        Public Property State() As ConnectionState = ConnectionState.Closed

        ''' <summary>
        ''' The folder of the Jet dBASE provider, or the .dbf of the VFP provider.
        ''' </summary>
        Friend ReadOnly Property DataSource() As String
            Get
                Return CStr(propiedades("Data Source"))
            End Get
        End Property

        Public Sub Open()
            State = ConnectionState.Open
        End Sub

        Public Sub Close()
            State = ConnectionState.Closed
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Close()
        End Sub
    End Class

    ''' <summary>
    ''' The value goes into the field's type; OleDbType and size are not needed for that.
    ''' </summary>
    Public Class OleDbParameter
        Public Property ParameterName() As String
        Public Property Value() As Object
    End Class

    Public Class OleDbParameterCollection
        Inherits ObjectModel.KeyedCollection(Of String, OleDbParameter)

        Public Sub New()
            MyBase.New(StringComparer.OrdinalIgnoreCase)
        End Sub

        Protected Overrides Function GetKeyForItem(ByVal item As OleDbParameter) As String
            Return item.ParameterName
        End Function

        Public Overloads Function Add(ByVal parameterName As String, ByVal oleDbType As OleDbType, Optional ByVal size As Integer = 0, Optional ByVal sourceColumn As String = Nothing) As OleDbParameter
            Dim parametro As New OleDbParameter With {.ParameterName = parameterName}
            Add(parametro)
            Return parametro
        End Function
    End Class

    Public Class OleDbCommand
        Implements IDisposable

        Private Shared ReadOnly crear As New Text.RegularExpressions.Regex("^\s*CREATE\s+TABLE\s+(\S+)\s*\((.*)\)\s*$", Text.RegularExpressions.RegexOptions.IgnoreCase Or Text.RegularExpressions.RegexOptions.Singleline)
        Private Shared ReadOnly campo As New Text.RegularExpressions.Regex("(\w+)\s+(\w+)\s*(?:\(\s*(\d+)\s*(?:,\s*(\d+)\s*)?\))?")
        Private Shared ReadOnly insertar As New Text.RegularExpressions.Regex("^\s*INSERT\s+INTO\s+(\S+)\s*\(([^)]*)\)\s*VALUES", Text.RegularExpressions.RegexOptions.IgnoreCase)

        Public Sub New(ByVal cmdText As String, ByVal connection As OleDbConnection)
            CommandText = cmdText
            Me.Connection = connection
        End Sub

        Public Property CommandText() As String
        Public Property Connection() As OleDbConnection
        Public Property CommandType() As CommandType = CommandType.Text
        Public ReadOnly Property Parameters() As New OleDbParameterCollection()

        ''' <summary>
        ''' CREATE TABLE creates the dBASE file; INSERT INTO appends one record with the parameters
        ''' bound by position, as OLE DB binds them.
        ''' </summary>
        Public Function ExecuteNonQuery() As Integer
            Dim definicion = crear.Match(CommandText)
            If definicion.Success Then
                Dim campos As New List(Of CampoDbf)
                For Each c As Text.RegularExpressions.Match In campo.Matches(definicion.Groups(2).Value)
                    campos.Add(CampoDbf.DeTipoSql(c.Groups(1).Value, c.Groups(2).Value, c.Groups(3).Value, c.Groups(4).Value))
                Next
                ArchivoDbf.Crear(RutaTabla(definicion.Groups(1).Value), campos)
                Return 0
            End If
            Dim insercion = insertar.Match(CommandText)
            If insercion.Success Then
                Dim nombres = insercion.Groups(2).Value.Split(","c)
                Dim valores(nombres.Length - 1) As Object
                For i As Integer = 0 To nombres.Length - 1
                    valores(i) = Parameters(i).Value
                Next
                ArchivoDbf.Agregar(RutaTabla(insercion.Groups(1).Value), nombres, valores)
                Return 1
            End If
            Throw New NotSupportedException("Sentencia no soportada: " & CommandText)
        End Function

        ''' <summary>
        ''' The table's file (its name holds the extension) in the connection's folder.
        ''' </summary>
        Private Function RutaTabla(ByVal tabla As String) As String
            Return IO.Path.Combine(Connection.DataSource, tabla)
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class OleDbDataAdapter

        Public Sub New(ByVal selectCommandText As String, ByVal selectConnection As OleDbConnection)
            SelectCommand = New OleDbCommand(selectCommandText, selectConnection)
        End Sub

        Public Property SelectCommand() As OleDbCommand

        ''' <summary>
        ''' TableDirect: reads every record that is not deleted of the named table, a .dbf beside
        ''' the connection's Data Source (a rooted name stands for itself), into dataTable.
        ''' </summary>
        Public Function Fill(ByVal dataTable As DataTable) As Integer
            If SelectCommand.CommandType <> CommandType.TableDirect Then
                Throw New NotSupportedException("Solo se admite CommandType.TableDirect.")
            End If
            Dim origen As String = SelectCommand.Connection.DataSource
            Dim ruta As String = IO.Path.Combine(IO.Path.GetDirectoryName(origen), SelectCommand.CommandText & IO.Path.GetExtension(origen))
            Return ArchivoDbf.Leer(ruta, dataTable)
        End Function
    End Class

    ''' <summary>
    ''' A field of a dBASE table: type C, N, D or L, width and decimals.
    ''' </summary>
    Friend Class CampoDbf
        Public Nombre As String
        Public Tipo As Char
        Public Ancho As Integer
        Public Decimales As Integer
        Public Posicion As Integer ' in the record, after the deletion flag

        ''' <summary>
        ''' Varchar(n) and Char(n) give C, Numeric(p,s) and Integer give N, Date gives D; names are
        ''' cut to dBASE's 10 characters.
        ''' </summary>
        Public Shared Function DeTipoSql(ByVal nombre As String, ByVal tipo As String, ByVal ancho As String, ByVal decimales As String) As CampoDbf
            Dim c As New CampoDbf With {.Nombre = Left(nombre, 10)}
            Select Case tipo.ToUpperInvariant()
                Case "VARCHAR", "CHAR"
                    c.Tipo = "C"c
                    c.Ancho = CInt(ancho)
                Case "NUMERIC"
                    c.Tipo = "N"c
                    c.Ancho = CInt(ancho)
                    c.Decimales = If(decimales = "", 0, CInt(decimales))
                Case "INTEGER"
                    c.Tipo = "N"c
                    c.Ancho = 11
                Case "DATE"
                    c.Tipo = "D"c
                    c.Ancho = 8
                Case Else
                    Throw New NotSupportedException("Tipo no soportado: " & tipo)
            End Select
            Return c
        End Function
    End Class

    ''' <summary>
    ''' dBASE IV files without memo: a 32-byte header, 32 bytes per field, 0x0D, then fixed-width
    ''' records (a deletion flag and the fields as text in code page 1252) and 0x1A.
    ''' </summary>
    Friend Module ArchivoDbf
        Private ReadOnly texto As Text.Encoding = Text.Encoding.GetEncoding(1252)
        Private ReadOnly invariante As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture

        Public Sub Crear(ByVal ruta As String, ByVal campos As List(Of CampoDbf))
            If IO.File.Exists(ruta) Then
                Throw New InvalidOperationException("Table '" & IO.Path.GetFileName(ruta) & "' already exists.")
            End If
            Dim largoEncabezado As Integer = 32 + 32 * campos.Count + 1
            Dim encabezado(largoEncabezado) As Byte
            encabezado(0) = 3
            EscribirFecha(encabezado)
            BitConverter.GetBytes(CShort(largoEncabezado)).CopyTo(encabezado, 8)
            BitConverter.GetBytes(CShort(1 + campos.Sum(Function(c) c.Ancho))).CopyTo(encabezado, 10)
            encabezado(29) = 3 ' code page 1252
            For i As Integer = 0 To campos.Count - 1
                Dim inicio As Integer = 32 + 32 * i
                Text.Encoding.ASCII.GetBytes(campos(i).Nombre).CopyTo(encabezado, inicio)
                encabezado(inicio + 11) = CByte(AscW(campos(i).Tipo))
                encabezado(inicio + 16) = CByte(campos(i).Ancho)
                encabezado(inicio + 17) = CByte(campos(i).Decimales)
            Next
            encabezado(largoEncabezado - 1) = &HD
            encabezado(largoEncabezado) = &H1A
            IO.File.WriteAllBytes(ruta, encabezado)
        End Sub

        ''' <summary>
        ''' Appends one record: each value goes to the field of the same name (null as blanks);
        ''' a value wider than its field is an error.
        ''' </summary>
        Public Sub Agregar(ByVal ruta As String, ByVal nombres() As String, ByVal valores() As Object)
            Using archivo As New IO.FileStream(ruta, IO.FileMode.Open, IO.FileAccess.ReadWrite)
                Dim encabezado(31) As Byte
                archivo.Read(encabezado, 0, 32)
                Dim largoEncabezado As Integer = BitConverter.ToInt16(encabezado, 8)
                Dim resto(largoEncabezado - 33) As Byte
                archivo.Read(resto, 0, resto.Length)
                Dim campos = LeerCampos(encabezado.Concat(resto).ToArray())
                Dim registro(BitConverter.ToInt16(encabezado, 10) - 1) As Byte
                For i As Integer = 0 To registro.Length - 1
                    registro(i) = 32
                Next
                For i As Integer = 0 To nombres.Length - 1
                    Dim nombre As String = Left(nombres(i).Trim(), 10)
                    Dim c = campos.First(Function(f) String.Equals(f.Nombre, nombre, StringComparison.OrdinalIgnoreCase))
                    FormatearValor(c, valores(i)).CopyTo(registro, c.Posicion)
                Next
                Dim registros As Integer = BitConverter.ToInt32(encabezado, 4)
                archivo.Position = largoEncabezado + CLng(registros) * registro.Length
                archivo.Write(registro, 0, registro.Length)
                archivo.WriteByte(&H1A)
                EscribirFecha(encabezado)
                BitConverter.GetBytes(registros + 1).CopyTo(encabezado, 4)
                archivo.Position = 0
                archivo.Write(encabezado, 0, 8)
            End Using
        End Sub

        Private Function FormatearValor(ByVal c As CampoDbf, ByVal valor As Object) As Byte()
            Dim cadena As String
            If valor Is Nothing OrElse IsDBNull(valor) Then
                cadena = ""
            ElseIf c.Tipo = "D"c Then
                cadena = CDate(valor).ToString("yyyyMMdd", invariante)
            ElseIf c.Tipo = "N"c Then
                cadena = Convert.ToDecimal(valor, invariante).ToString("F" & c.Decimales, invariante)
            Else
                cadena = Convert.ToString(valor, invariante)
            End If
            If cadena.Length > c.Ancho Then
                Throw New InvalidOperationException("The field is too small to accept the amount of data you attempted to add: " & c.Nombre & " = '" & cadena & "'.")
            End If
            Return texto.GetBytes(If(c.Tipo = "N"c, cadena.PadLeft(c.Ancho), cadena.PadRight(c.Ancho)))
        End Function

        ''' <summary>
        ''' Reads the records that are not deleted into tabla, adding the columns it lacks: C as
        ''' String with trailing blanks cut (a blank one as ""), N as Decimal, D as DateTime and L as
        ''' Boolean, their blanks as null.
        ''' </summary>
        Public Function Leer(ByVal ruta As String, ByVal tabla As DataTable) As Integer
            Dim datos() As Byte = IO.File.ReadAllBytes(ruta)
            Dim campos = LeerCampos(datos)
            For Each c In campos
                If Not tabla.Columns.Contains(c.Nombre) Then
                    tabla.Columns.Add(c.Nombre, If(c.Tipo = "N"c, GetType(Decimal), If(c.Tipo = "D"c, GetType(DateTime), If(c.Tipo = "L"c, GetType(Boolean), GetType(String)))))
                End If
            Next
            Dim registros As Integer = BitConverter.ToInt32(datos, 4)
            Dim largoEncabezado As Integer = BitConverter.ToInt16(datos, 8)
            Dim largoRegistro As Integer = BitConverter.ToInt16(datos, 10)
            Dim leidos As Integer = 0
            For r As Integer = 0 To registros - 1
                Dim posicion As Integer = largoEncabezado + r * largoRegistro
                If datos(posicion) = AscW("*"c) Then
                    Continue For
                End If
                Dim fila As DataRow = tabla.NewRow()
                For Each c In campos
                    Dim valor As String = texto.GetString(datos, posicion + c.Posicion, c.Ancho)
                    If valor.Trim() = "" AndAlso c.Tipo <> "C"c Then
                        Continue For
                    End If
                    Select Case c.Tipo
                        Case "N"c
                            fila(c.Nombre) = Decimal.Parse(valor, Globalization.NumberStyles.Float, invariante)
                        Case "D"c
                            fila(c.Nombre) = DateTime.ParseExact(valor, "yyyyMMdd", invariante)
                        Case "L"c
                            fila(c.Nombre) = "TtYy".Contains(valor.Trim())
                        Case Else
                            fila(c.Nombre) = valor.TrimEnd()
                    End Select
                Next
                tabla.Rows.Add(fila)
                leidos += 1
            Next
            Return leidos
        End Function

        Private Function LeerCampos(ByVal encabezado() As Byte) As List(Of CampoDbf)
            Dim campos As New List(Of CampoDbf)
            Dim inicio As Integer = 32
            Dim posicion As Integer = 1
            While encabezado(inicio) <> &HD
                campos.Add(New CampoDbf With {
                    .Nombre = Text.Encoding.ASCII.GetString(encabezado, inicio, 11).TrimEnd(ChrW(0)),
                    .Tipo = ChrW(encabezado(inicio + 11)),
                    .Ancho = encabezado(inicio + 16),
                    .Decimales = encabezado(inicio + 17),
                    .Posicion = posicion})
                posicion += campos.Last().Ancho
                inicio += 32
            End While
            Return campos
        End Function

        Private Sub EscribirFecha(ByVal encabezado() As Byte)
            encabezado(1) = CByte(Today.Year - 1900)
            encabezado(2) = CByte(Today.Month)
            encabezado(3) = CByte(Today.Day)
        End Sub
    End Module
End Namespace
