' Part of the SQL Server stand-in: one client connection speaking TDS 7.4 (MS-TDS), as Mono's
' SqlClient speaks it: PRELOGIN, LOGIN7 (any login), SQL batches, RPC calls of the stored
' procedures, SqlBulkCopy's bulk load, and attention. An error goes back as an ERROR token.

Friend Class Sesion
    Private Const TamanoPaquete As Integer = 4096
    Private Const RESULTADO_TABULAR As Byte = 4
    Private Const DONE_MORE As UShort = &H1
    Private Const DONE_ERROR As UShort = &H2
    Private Const DONE_COUNT As UShort = &H10
    Private Const DONE_ATTN As UShort = &H20

    ' VERSION 15.0.2000, ENCRYPTION NOT_SUP (no TLS), INSTOPT, THREADID and MARS off.
    Private Shared ReadOnly respuestaPrelogin() As Byte = {
        0, 0, 26, 0, 6, 1, 0, 32, 0, 1, 2, 0, 33, 0, 1, 3, 0, 34, 0, 4, 4, 0, 38, 0, 1, &HFF,
        15, 0, 7, &HD0, 0, 0, 2, 0, 0, 0, 0, 0, 0}

    Private Shared ReadOnly insertarMasivo As New Regex("^\s*insert\s+bulk\s+(\S+)\s*\(", RegexOptions.IgnoreCase)
    Private Shared ReadOnly describirTabla As New Regex("SET\s+FMTONLY\s+ON\s+select\s+\*\s+from\s+(\S+)\s+SET\s+FMTONLY\s+OFF", RegexOptions.IgnoreCase)

    Private ReadOnly cliente As TcpClient
    Private ReadOnly flujo As NetworkStream
    Private tablaMasiva As String

    Public Sub New(ByVal cliente As TcpClient)
        Me.cliente = cliente
        flujo = cliente.GetStream()
    End Sub

    Public Sub Atender()
        Try
            Do
                Dim tipo As Byte
                Dim mensaje() As Byte = LeerMensaje(tipo)
                If mensaje Is Nothing Then
                    Exit Do
                End If
                Dim respuesta As New Respuesta()
                Try
                    Select Case tipo
                        Case &H12
                            respuesta.Bytes(respuestaPrelogin)
                        Case &H10
                            Login(respuesta)
                        Case &H1
                            Lote(New Lector(mensaje), respuesta)
                        Case &H3
                            Rpc(New Lector(mensaje), respuesta)
                        Case &H7
                            CargaMasiva(New Lector(mensaje), respuesta)
                        Case &H6
                            ' Each message is fully answered before the next is read, so attention
                            ' cancels nothing here and only gets its DONE acknowledgement; SQL
                            ' Server stops the running request first.
                            respuesta.Done(DONE_ATTN, 0)
                        Case Else
                            Throw New NotSupportedException("Mensaje TDS no soportado: " & tipo)
                    End Select
                Catch ex As Exception
                    Console.Error.WriteLine(ex.Message)
                    respuesta = New Respuesta()
                    ' Result sets already written for this message are discarded and only the
                    ' error goes back, whereas SQL Server sends the results that came before the
                    ' failure.
                    respuesta.ErrorSql(ex.Message)
                    respuesta.Done(DONE_ERROR, 0)
                End Try
                Enviar(respuesta.ToArray())
            Loop
        Catch ex As IOException
        Finally
            cliente.Close()
        End Try
    End Sub

    ''' <summary>
    ''' One message: the payloads of its packets up to the one marked end of message.
    ''' </summary>
    Private Function LeerMensaje(ByRef tipo As Byte) As Byte()
        Dim mensaje As New MemoryStream()
        Dim encabezado(7) As Byte
        Do
            If Not LeerExacto(encabezado) Then
                Return Nothing
            End If
            tipo = encabezado(0)
            Dim cuerpo(encabezado(2) * 256 + encabezado(3) - 9) As Byte
            If Not LeerExacto(cuerpo) Then
                Return Nothing
            End If
            mensaje.Write(cuerpo, 0, cuerpo.Length)
        Loop Until (encabezado(1) And 1) = 1
        Return mensaje.ToArray()
    End Function

    Private Function LeerExacto(ByVal destino() As Byte) As Boolean
        Dim leidos As Integer = 0
        While leidos < destino.Length
            Dim n As Integer = flujo.Read(destino, leidos, destino.Length - leidos)
            If n = 0 Then
                Return False
            End If
            leidos += n
        End While
        Return True
    End Function

    Private Sub Enviar(ByVal datos() As Byte)
        Dim posicion As Integer = 0
        Dim numero As Integer = 1
        Do
            Dim largo As Integer = Math.Min(TamanoPaquete - 8, datos.Length - posicion)
            Dim paquete(largo + 7) As Byte
            paquete(0) = RESULTADO_TABULAR
            paquete(1) = If(posicion + largo >= datos.Length, CByte(1), CByte(0))
            paquete(2) = CByte((largo + 8) \ 256)
            paquete(3) = CByte((largo + 8) Mod 256)
            ' The SPID bytes stay zero, unlike SQL Server, which puts the session's process id in
            ' every packet header; the packet size is always TamanoPaquete, whatever the client
            ' asked for.
            paquete(6) = CByte(numero Mod 256)
            Array.Copy(datos, posicion, paquete, 8, largo)
            flujo.Write(paquete, 0, paquete.Length)
            posicion += largo
            numero += 1
        Loop While posicion < datos.Length
    End Sub

    ''' <summary>
    ''' The LOGIN7 payload is never read, so the user, password and database the client asks for are
    ''' ignored; the database is always reported as ZALTANO, whereas SQL Server checks the
    ''' credentials and opens the requested database.
    ''' </summary>
    Private Sub Login(ByVal respuesta As Respuesta)
        respuesta.CambioEntorno(1, Respuesta.BVarchar("ZALTANO"), Respuesta.BVarchar("master"))
        respuesta.CambioEntorno(7, New Byte() {5}.Concat(Respuesta.Intercalacion).ToArray(), {0})
        respuesta.CambioEntorno(4, Respuesta.BVarchar(TamanoPaquete.ToString()), Respuesta.BVarchar(TamanoPaquete.ToString()))
        respuesta.LoginAck()
        respuesta.Done(0, 0)
    End Sub

    ''' <summary>
    ''' A SQL batch, run on SQLite. SqlBulkCopy's two batches are answered as SQL Server does:
    ''' the description of the table (@@trancount, its columns with no rows, one collation row per
    ''' column) and the "insert bulk" that announces the bulk load.
    ''' </summary>
    Private Sub Lote(ByVal lector As Lector, ByVal respuesta As Respuesta)
        lector.SaltarEncabezados()
        Dim sql As String = lector.Texto()
        Dim masivo As Match = insertarMasivo.Match(sql)
        If masivo.Success Then
            tablaMasiva = NombreSimple(masivo.Groups(1).Value)
            respuesta.Done(0, 0)
            Return
        End If
        Dim descripcion As Match = describirTabla.Match(sql)
        If descripcion.Success Then
            Dim tabla As String = NombreSimple(descripcion.Groups(1).Value)
            sql = "SELECT 0; SELECT * FROM " & tabla & " LIMIT 0; " &
                  "SELECT cid + 1 AS colid, name, NULL AS tds_collation, 'SQL_Latin1_General_CP1_CI_AS' AS collation FROM pragma_table_info('" & tabla & "')"
        End If
        Dim afectadas As Integer
        For Each resultado As Resultado In Ejecutar(sql, Nothing, afectadas)
            respuesta.Resultado(resultado)
            respuesta.Done(DONE_MORE Or DONE_COUNT, resultado.Filas.Count)
        Next
        respuesta.Done(DONE_COUNT, afectadas)
    End Sub

    ''' <summary>
    ''' A stored procedure call: its name, then each parameter's name, status, type and value.
    ''' </summary>
    Private Sub Rpc(ByVal lector As Lector, ByVal respuesta As Respuesta)
        lector.SaltarEncabezados()
        Dim largo As Integer = lector.Entero16()
        ' A procedure given by number instead of by name, such as sp_executesql or sp_prepare, is
        ' rejected here, while SQL Server runs these system procedures.
        If largo = &HFFFF Then
            Throw New NotSupportedException("Procedimiento del sistema no soportado: " & lector.Entero16())
        End If
        Dim nombre As String = NombreSimple(lector.Texto(largo))
        lector.Entero16()
        Dim parametros As New Dictionary(Of String, Object)
        While lector.QuedanDatos()
            Dim parametro As String = lector.BVarchar()
            ' The parameter's status flags are skipped, so an output parameter is never sent back
            ' in a RETURNVALUE token as SQL Server does.
            lector.Octeto()
            parametros(parametro) = lector.Valor(lector.InfoTipo())
        End While
        For Each resultado As Resultado In EjecutarProcedimiento(nombre, parametros)
            respuesta.Resultado(resultado)
            respuesta.Done(DONE_MORE Or DONE_COUNT, resultado.Filas.Count, &HFF)
        Next
        ' The return status is always 0, not the value of the procedure's RETURN statement as in
        ' SQL Server.
        respuesta.EstadoRetorno(0)
        respuesta.Done(0, 0, &HFE)
    End Sub

    ''' <summary>
    ''' The bulk load that follows "insert bulk": COLMETADATA, one ROW per record and DONE. Each
    ''' row is inserted into the announced table.
    ''' </summary>
    Private Sub CargaMasiva(ByVal lector As Lector, ByVal respuesta As Respuesta)
        lector.Octeto()
        Dim columnas(lector.Entero16() - 1) As Lector.TipoTds
        Dim nombres(columnas.Length - 1) As String
        For i As Integer = 0 To columnas.Length - 1
            lector.Saltar(6)
            columnas(i) = lector.InfoTipo()
            nombres(i) = lector.BVarchar()
        Next
        Dim sql As String = "INSERT INTO " & tablaMasiva & " (" & String.Join(", ", nombres) & ") VALUES (" &
                            String.Join(", ", nombres.Select(Function(n, i) "@p" & i)) & ")"
        Dim filas As Integer = 0
        While lector.Octeto() = &HD1
            Dim valores As New Dictionary(Of String, Object)
            For i As Integer = 0 To columnas.Length - 1
                valores("@p" & i) = lector.Valor(columnas(i))
            Next
            Ejecutar(sql, valores, 0)
            filas += 1
        End While
        respuesta.Done(DONE_COUNT, filas)
    End Sub

    ''' <summary>
    ''' "[dbo].[Tabla]" or "..Tabla" gives "Tabla".
    ''' </summary>
    Private Shared Function NombreSimple(ByVal nombre As String) As String
        Return nombre.Split("."c).Last().Trim("["c, "]"c)
    End Function
End Class

''' <summary>
''' Reads a client message: little-endian integers, UCS-2 text and typed values.
''' </summary>
Friend Class Lector
    Public Structure TipoTds
        Public Tipo As Byte
        Public Largo As Integer
        Public Escala As Byte
    End Structure

    Private Shared ReadOnly ansi As Text.Encoding = Text.Encoding.GetEncoding(1252)
    Private ReadOnly datos() As Byte
    Private posicion As Integer

    Public Sub New(ByVal datos() As Byte)
        Me.datos = datos
    End Sub

    Public Function QuedanDatos() As Boolean
        Return posicion < datos.Length
    End Function

    Public Sub Saltar(ByVal n As Integer)
        posicion += n
    End Sub

    ''' <summary>
    ''' ALL_HEADERS: its total length comes first.
    ''' </summary>
    Public Sub SaltarEncabezados()
        posicion += BitConverter.ToInt32(datos, posicion)
    End Sub

    Public Function Octeto() As Byte
        posicion += 1
        Return datos(posicion - 1)
    End Function

    Public Function Entero16() As Integer
        posicion += 2
        Return BitConverter.ToUInt16(datos, posicion - 2)
    End Function

    Private Function Bloque(ByVal n As Integer) As Byte()
        Dim parte(n - 1) As Byte
        Array.Copy(datos, posicion, parte, 0, n)
        posicion += n
        Return parte
    End Function

    ''' <summary>
    ''' UCS-2 text of n characters, or the rest of the message.
    ''' </summary>
    Public Function Texto(Optional ByVal n As Integer = -1) As String
        If n < 0 Then
            n = (datos.Length - posicion) \ 2
        End If
        Return Text.Encoding.Unicode.GetString(Bloque(2 * n))
    End Function

    Public Function BVarchar() As String
        Return Texto(Octeto())
    End Function

    Public Function InfoTipo() As TipoTds
        Dim tipo As New TipoTds With {.Tipo = Octeto()}
        Select Case tipo.Tipo
            Case &H26, &H6F
                tipo.Largo = Octeto()
            Case &H6A, &H6C
                tipo.Largo = Octeto()
                Octeto()
                tipo.Escala = Octeto()
            Case &HA7, &HAF, &HE7
                tipo.Largo = Entero16()
                Saltar(5)
            Case &HA5
                tipo.Largo = Entero16()
            ' Only int, datetime, decimal/numeric, char, varchar, nvarchar and varbinary are read;
            ' other types such as bit, float or uniqueidentifier raise an error here, while SQL
            ' Server accepts them.
            Case Else
                Throw New NotSupportedException("Tipo TDS no soportado: " & tipo.Tipo)
        End Select
        Return tipo
    End Function

    Public Function Valor(ByVal tipo As TipoTds) As Object
        Select Case tipo.Tipo
            Case &HA7, &HAF, &HE7, &HA5
                Dim bytes() As Byte = If(tipo.Largo = &HFFFF, Plp(), Corto())
                If bytes Is Nothing Then
                    Return DBNull.Value
                End If
                Select Case tipo.Tipo
                    Case &HE7
                        Return Text.Encoding.Unicode.GetString(bytes)
                    Case &HA7, &HAF
                        Return ansi.GetString(bytes)
                    Case Else
                        Return bytes
                End Select
        End Select
        Dim largo As Integer = Octeto()
        If largo = 0 Then
            Return DBNull.Value
        End If
        Dim valorBytes() As Byte = Bloque(largo)
        Select Case tipo.Tipo
            Case &H26
                Return If(largo = 8, BitConverter.ToInt64(valorBytes, 0), BitConverter.ToInt32(valorBytes, 0))
            Case &H6F
                Return New DateTime(1900, 1, 1).AddDays(BitConverter.ToInt32(valorBytes, 0)).AddMilliseconds(BitConverter.ToUInt32(valorBytes, 4) / 0.3)
            Case Else
                Dim magnitud(11) As Byte
                Array.Copy(valorBytes, 1, magnitud, 0, Math.Min(12, largo - 1))
                Return New Decimal(BitConverter.ToInt32(magnitud, 0), BitConverter.ToInt32(magnitud, 4), BitConverter.ToInt32(magnitud, 8), valorBytes(0) = 0, tipo.Escala)
        End Select
    End Function

    Private Function Corto() As Byte()
        Dim largo As Integer = Entero16()
        Return If(largo = &HFFFF, Nothing, Bloque(largo))
    End Function

    ''' <summary>
    ''' Partially length-prefixed: the total length (all ones for null), then chunks up to one of
    ''' length zero.
    ''' </summary>
    Private Function Plp() As Byte()
        If BitConverter.ToUInt64(Bloque(8), 0) = ULong.MaxValue Then
            Return Nothing
        End If
        Dim todo As New MemoryStream()
        Do
            Dim largo As Integer = BitConverter.ToInt32(Bloque(4), 0)
            If largo = 0 Then
                Return todo.ToArray()
            End If
            todo.Write(Bloque(largo), 0, largo)
        Loop
    End Function
End Class

''' <summary>
''' Writes the tokens of a tabular result.
''' </summary>
Friend Class Respuesta
    ' SQL_Latin1_General_CP1_CI_AS: LCID 0x0409, code page 1252.
    Public Shared ReadOnly Intercalacion() As Byte = {&H9, &H4, &HD0, &H0, &H34}

    Private ReadOnly datos As New MemoryStream()
    Private ReadOnly escritor As New BinaryWriter(datos)

    Public Function ToArray() As Byte()
        Return datos.ToArray()
    End Function

    Public Sub Bytes(ByVal valor() As Byte)
        escritor.Write(valor)
    End Sub

    Public Shared Function BVarchar(ByVal texto As String) As Byte()
        Return {CByte(texto.Length)}.Concat(Text.Encoding.Unicode.GetBytes(texto)).ToArray()
    End Function

    Public Sub CambioEntorno(ByVal tipo As Byte, ByVal nuevo() As Byte, ByVal anterior() As Byte)
        escritor.Write(CByte(&HE3))
        escritor.Write(CUShort(1 + nuevo.Length + anterior.Length))
        escritor.Write(tipo)
        escritor.Write(nuevo)
        escritor.Write(anterior)
    End Sub

    Public Sub LoginAck()
        Dim programa() As Byte = BVarchar("Microsoft SQL Server")
        escritor.Write(CByte(&HAD))
        escritor.Write(CUShort(1 + 4 + programa.Length + 4))
        escritor.Write(CByte(1))
        escritor.Write(New Byte() {&H74, 0, 0, 4})
        escritor.Write(programa)
        escritor.Write(New Byte() {15, 0, 7, &HD0})
    End Sub

    Public Sub Done(ByVal estado As UShort, ByVal filas As Long, Optional ByVal token As Byte = &HFD)
        escritor.Write(token)
        escritor.Write(estado)
        escritor.Write(CUShort(0))
        escritor.Write(filas)
    End Sub

    Public Sub EstadoRetorno(ByVal valor As Integer)
        escritor.Write(CByte(&H79))
        escritor.Write(valor)
    End Sub

    Public Sub ErrorSql(ByVal mensaje As String)
        Dim servidor() As Byte = BVarchar("ZALTANO")
        escritor.Write(CByte(&HAA))
        escritor.Write(CUShort(4 + 1 + 1 + 2 + 2 * mensaje.Length + servidor.Length + 1 + 4))
        escritor.Write(50000)
        escritor.Write(CByte(1))
        escritor.Write(CByte(16))
        escritor.Write(CUShort(mensaje.Length))
        escritor.Write(Text.Encoding.Unicode.GetBytes(mensaje))
        escritor.Write(servidor)
        escritor.Write(CByte(0))
        escritor.Write(1)
    End Sub

    ''' <summary>
    ''' COLMETADATA, then one ROW per row.
    ''' </summary>
    Public Sub Resultado(ByVal resultado As Resultado)
        escritor.Write(CByte(&H81))
        escritor.Write(CUShort(resultado.Columnas.Count))
        For Each columna As Columna In resultado.Columnas
            ' Every column is flagged nullable, unlike SQL Server, which reports each column's
            ' real nullability.
            escritor.Write(0UI)
            escritor.Write(CUShort(1))
            escritor.Write(columna.Tipo)
            Select Case columna.Tipo
                Case Columna.NVARCHAR
                    ' Each text column is described with a maximum of 8000 bytes, whatever size it
                    ' was declared with, rather than its declared length as SQL Server reports it.
                    escritor.Write(CUShort(8000))
                    escritor.Write(Intercalacion)
                Case Columna.INTN
                    ' All integer columns, 64-bit ones included, are described and sent as 4-byte
                    ' int, while SQL Server sends bigint with 8 bytes.
                    escritor.Write(CByte(4))
                Case Columna.DECIMALN
                    escritor.Write(New Byte() {17, columna.Precision, columna.Escala})
                Case Columna.BIGVARBINARY
                    escritor.Write(UShort.MaxValue)
                Case Else
                    escritor.Write(CByte(8))
            End Select
            escritor.Write(BVarchar(columna.Nombre))
        Next
        For Each fila() As Object In resultado.Filas
            escritor.Write(CByte(&HD1))
            For i As Integer = 0 To fila.Length - 1
                Valor(resultado.Columnas(i), fila(i))
            Next
        Next
    End Sub

    Private Sub Valor(ByVal columna As Columna, ByVal valor As Object)
        Dim nulo As Boolean = valor Is Nothing OrElse IsDBNull(valor)
        Select Case columna.Tipo
            Case Columna.NVARCHAR
                If nulo Then
                    escritor.Write(UShort.MaxValue)
                Else
                    Dim texto() As Byte = Text.Encoding.Unicode.GetBytes(Convert.ToString(valor, Globalization.CultureInfo.InvariantCulture))
                    escritor.Write(CUShort(texto.Length))
                    escritor.Write(texto)
                End If
            Case Columna.BIGVARBINARY
                If nulo Then
                    escritor.Write(ULong.MaxValue)
                Else
                    Dim bytes() As Byte = DirectCast(valor, Byte())
                    escritor.Write(CULng(bytes.Length))
                    If bytes.Length > 0 Then
                        escritor.Write(bytes.Length)
                        escritor.Write(bytes)
                    End If
                    escritor.Write(0)
                End If
            Case Else
                If nulo Then
                    escritor.Write(CByte(0))
                    Return
                End If
                Select Case columna.Tipo
                    Case Columna.INTN
                        escritor.Write(CByte(4))
                        escritor.Write(Convert.ToInt32(valor))
                    Case Columna.DATETIMN
                        Dim fecha As DateTime = Convert.ToDateTime(valor)
                        escritor.Write(CByte(8))
                        escritor.Write((fecha.Date - New DateTime(1900, 1, 1)).Days)
                        escritor.Write(CInt(Math.Round(fecha.TimeOfDay.TotalMilliseconds * 0.3)))
                    Case Columna.DECIMALN
                        Dim numero As Decimal = Decimal.Round(Convert.ToDecimal(valor), columna.Escala)
                        Dim entero As Decimal = Math.Abs(numero)
                        For i As Integer = 1 To columna.Escala
                            entero *= 10
                        Next
                        Dim partes() As Integer = Decimal.GetBits(Decimal.Truncate(entero))
                        escritor.Write(CByte(17))
                        escritor.Write(If(numero < 0, CByte(0), CByte(1)))
                        escritor.Write(partes(0))
                        escritor.Write(partes(1))
                        escritor.Write(partes(2))
                        escritor.Write(0)
                End Select
        End Select
    End Sub
End Class
