' Stand-in for SQL Server, which can't be had here: a small TDS 7.4 server on a localhost port,
' without TLS, that does the work on one SQLite database (Mono.Data.Sqlite) shared by all its
' connections. At start it runs db/ZALTANO.sql (tables and stored procedures) and datos.sql
' (sample data).
' Usage: mono SqlServer.exe [puerto]     (1433 by default)

Module Servidor

    Private ReadOnly bd As New SqliteConnection("Data Source=:memory:")
    Private ReadOnly procedimientos As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly separador As New Regex("^\s*GO\s*$", RegexOptions.Multiline Or RegexOptions.IgnoreCase)
    Private ReadOnly crearProcedimiento As New Regex("\bCREATE\s+PROC(?:EDURE)?\s+\[?(\w+)\]?.*?\bAS\b(.*)$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)

    Sub Main(ByVal args() As String)
        Dim puerto As Integer = If(args.Length > 0, CInt(args(0)), 1433)
        bd.Open()
        For Each guion As String In {"ZALTANO.sql", "datos.sql"}
            For Each lote As String In separador.Split(File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, guion)))
                Dim procedimiento As Match = crearProcedimiento.Match(lote)
                If procedimiento.Success Then
                    procedimientos(procedimiento.Groups(1).Value) = procedimiento.Groups(2).Value
                ElseIf lote.Trim() <> "" Then
                    Ejecutar(lote, Nothing, 0)
                End If
            Next
        Next

        Dim escucha As New TcpListener(IPAddress.Loopback, puerto)
        escucha.Start()
        Console.WriteLine("SQL Server (stand-in) listo en localhost," & puerto)
        Do
            Dim sesion As New Sesion(escucha.AcceptTcpClient())
            Dim hilo As New Threading.Thread(AddressOf sesion.Atender) With {.IsBackground = True}
            hilo.Start()
        Loop
    End Sub

    ''' <summary>
    ''' Runs T-SQL on SQLite with the parameters bound and returns its results; afectadas gets the
    ''' rows that it inserted, changed or deleted. What SQLite can't read is rewritten first:
    ''' varbinary(max) and the like lose "(max)", and 0x... binary literals become X'...'.
    ''' </summary>
    Friend Function Ejecutar(ByVal sql As String, ByVal parametros As IDictionary(Of String, Object), ByRef afectadas As Integer) As List(Of Resultado)
        sql = Regex.Replace(sql, "\(\s*max\s*\)", "", RegexOptions.IgnoreCase)
        sql = Regex.Replace(sql, "\b0x([0-9A-Fa-f]+)\b", "X'$1'")
        Dim resultados As New List(Of Resultado)
        SyncLock bd
            Using comando As New SqliteCommand(sql, bd)
                If parametros IsNot Nothing Then
                    For Each parametro In parametros
                        comando.Parameters.AddWithValue(parametro.Key, parametro.Value)
                    Next
                End If
                Using lector As SqliteDataReader = comando.ExecuteReader()
                    Do
                        If lector.FieldCount > 0 Then
                            resultados.Add(New Resultado(lector))
                        End If
                    Loop While lector.NextResult()
                    afectadas = Math.Max(lector.RecordsAffected, 0)
                End Using
            End Using
        End SyncLock
        Return resultados
    End Function

    ''' <summary>
    ''' Runs the body of a procedure of db/ZALTANO.sql with its @parameters bound.
    ''' </summary>
    Friend Function EjecutarProcedimiento(ByVal nombre As String, ByVal parametros As IDictionary(Of String, Object)) As List(Of Resultado)
        Dim cuerpo As String = Nothing
        If Not procedimientos.TryGetValue(nombre, cuerpo) Then
            Throw New InvalidOperationException("Could not find stored procedure '" & nombre & "'.")
        End If
        Return Ejecutar(cuerpo, parametros, 0)
    End Function
End Module

''' <summary>
''' One result set: its columns, typed for TDS from what SQLite declares, and its rows.
''' </summary>
Friend Class Resultado
    Public ReadOnly Columnas As New List(Of Columna)
    Public ReadOnly Filas As New List(Of Object())

    Public Sub New(ByVal lector As SqliteDataReader)
        For i As Integer = 0 To lector.FieldCount - 1
            Columnas.Add(New Columna(lector.GetName(i), lector.GetFieldType(i), lector.GetDataTypeName(i)))
        Next
        While lector.Read()
            Dim fila(lector.FieldCount - 1) As Object
            lector.GetValues(fila)
            Filas.Add(fila)
        End While
    End Sub
End Class

Friend Class Columna
    Public Const NVARCHAR As Byte = &HE7
    Public Const INTN As Byte = &H26
    Public Const DECIMALN As Byte = &H6A
    Public Const DATETIMN As Byte = &H6F
    Public Const BIGVARBINARY As Byte = &HA5

    Public ReadOnly Nombre As String
    Public ReadOnly Tipo As Byte
    Public ReadOnly Precision As Byte = 18
    Public ReadOnly Escala As Byte = 0

    ''' <summary>
    ''' Text as nvarchar, integers as int, decimals as decimal(p,s) of the declared type, dates
    ''' as datetime, binary as varbinary(max).
    ''' </summary>
    Public Sub New(ByVal nombre As String, ByVal tipo As Type, ByVal declarado As String)
        Me.Nombre = nombre
        Select Case Type.GetTypeCode(tipo)
            Case TypeCode.Int32, TypeCode.Int64
                Me.Tipo = INTN
            Case TypeCode.Decimal
                Me.Tipo = DECIMALN
                Dim medida As Match = Regex.Match(declarado, "\(\s*(\d+)\s*(?:,\s*(\d+)\s*)?\)")
                If medida.Success Then
                    Precision = CByte(medida.Groups(1).Value)
                    Escala = CByte(Val(medida.Groups(2).Value))
                End If
            Case TypeCode.DateTime
                Me.Tipo = DATETIMN
            Case Else
                Me.Tipo = If(tipo Is GetType(Byte()), BIGVARBINARY, NVARCHAR)
        End Select
    End Sub
End Class
