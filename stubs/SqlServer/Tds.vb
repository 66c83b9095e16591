' Stand-in for Microsoft SQL Server (see Programa.vb): the part of the TDS protocol (7.4) that
' System.Data.SqlClient sends: PRELOGIN (no encryption), LOGIN7 (any login), SQL batches, RPC
' sp_executesql with typed parameters, transaction-manager requests; answered with result sets,
' row counts, transaction changes and errors.
Imports System.IO
Imports System.Net.Sockets
Imports System.Text

Public Class Resultado
    Public Columnas As New List(Of Columna)
    Public Filas As New List(Of Object())
End Class

Public Class Cuenta
    Public Filas As Long
    Public Sub New(filas As Long)
        Me.Filas = filas
    End Sub
End Class

Public Class CambioTransaccion
    Public Clase As Byte ' 8 begin, 9 commit, 10 rollback
    Public Descriptor As Long
    Public Sub New(clase As Byte, descriptor As Long)
        Me.Clase = clase : Me.Descriptor = descriptor
    End Sub
End Class

Public Class Tds
    Private ReadOnly red As NetworkStream
    Private ReadOnly socket As Socket
    Private ReadOnly sesion As Sesion
    Private tamPaquete As Integer = 4096
    ' SQL_Latin1_General_CP1_CI_AS
    Private Shared ReadOnly Intercalacion As Byte() = {&H9, &H4, &HD0, &H0, &H34}

    Public Sub New(cliente As TcpClient)
        red = cliente.GetStream()
        socket = cliente.Client
        sesion = New Sesion With {.Cancelado = AddressOf Atencion}
    End Sub

    Public Sub Atender()
        Try
            Do
                Dim tipo, estado As Byte
                Dim datos = Leer(tipo, estado)
                If datos Is Nothing Then Exit Do
                If (estado And &H18) <> 0 Then sesion.Reiniciar()
                Select Case tipo
                    Case &H12 : PreLogin()
                    Case &H10 : Login(datos)
                    Case &H1
                        Dim p = SaltarEncabezados(datos)
                        Responder(sesion.Ejecutar(Encoding.Unicode.GetString(datos, p, datos.Length - p), Nothing), False)
                    Case &H3 : Rpc(datos)
                    Case &HE : Transaccion(datos)
                    Case &H6
                        Dim r As New Escritor
                        r.Hecho(&HFD, &H20, 0, False)
                        Enviar(r)
                    Case Else
                        Exit Do
                End Select
            Loop
        Catch ex As IOException
        Catch ex As ObjectDisposedException
        Catch ex As Exception
            Console.Error.WriteLine(ex.ToString())
        Finally
            sesion.Cerrar()
            red.Close()
        End Try
    End Sub

    ' An attention packet waiting (the client's command timed out or was cancelled).
    Private Function Atencion() As Boolean
        If Not socket.Poll(0, SelectMode.SelectRead) Then Return False
        If socket.Available = 0 Then Return True ' the client has gone
        Dim tipo, estado As Byte
        Leer(tipo, estado)
        Return tipo = &H6
    End Function

    ' One message: its packets joined.
    Private Function Leer(ByRef tipo As Byte, ByRef estado As Byte) As Byte()
        Dim todo As New MemoryStream
        Dim primero = True
        Do
            Dim cab(7) As Byte
            If Not LeerExacto(cab, 8) Then Return Nothing
            If primero Then tipo = cab(0) : estado = cab(1) : primero = False
            Dim largo = (CInt(cab(2)) << 8) Or cab(3)
            Dim cuerpo(largo - 9) As Byte
            If largo > 8 AndAlso Not LeerExacto(cuerpo, largo - 8) Then Return Nothing
            todo.Write(cuerpo, 0, largo - 8)
            If (cab(1) And 1) <> 0 Then Return todo.ToArray()
        Loop
    End Function

    Private Function LeerExacto(b As Byte(), n As Integer) As Boolean
        Dim leidos = 0
        While leidos < n
            Dim k = red.Read(b, leidos, n - leidos)
            If k <= 0 Then Return False
            leidos += k
        End While
        Return True
    End Function

    Private Sub Enviar(r As Escritor, Optional tipo As Byte = &H4)
        Dim datos = r.Datos()
        Dim pos = 0, id As Byte = 1
        Do
            Dim n = Math.Min(tamPaquete - 8, datos.Length - pos)
            Dim ultimo = pos + n >= datos.Length
            Dim cab = New Byte() {tipo, CByte(If(ultimo, 1, 0)), CByte((n + 8) >> 8), CByte((n + 8) And &HFF), 0, 0, id, 0}
            red.Write(cab, 0, 8)
            red.Write(datos, pos, n)
            pos += n : id = CByte((id + 1) And &HFF)
            If ultimo Then Exit Do
        Loop
        red.Flush()
    End Sub

    Private Sub PreLogin()
        ' VERSION, ENCRYPTION (2 = not supported), INSTOPT, THREADID, MARS, terminator
        Dim r As New Escritor
        Dim opciones = {New Byte() {0, 6}, New Byte() {1, 1}, New Byte() {2, 1}, New Byte() {3, 0}, New Byte() {4, 1}}
        Dim valores = {New Byte() {15, 0, 7, &HD0, 0, 0}, New Byte() {2}, New Byte() {0}, New Byte() {}, New Byte() {0}}
        Dim pos = opciones.Length * 5 + 1
        For i = 0 To opciones.Length - 1
            r.B(opciones(i)(0)) : r.B(CByte(pos >> 8)) : r.B(CByte(pos And &HFF)) : r.B(0) : r.B(opciones(i)(1))
            pos += opciones(i)(1)
        Next
        r.B(&HFF)
        For Each v In valores : r.Bytes(v) : Next
        Enviar(r)
    End Sub

    ''' <summary>
    ''' The requested database is taken as the current one without checking that it exists, and an
    ''' empty name becomes master; SQL Server fails a login whose database does not exist or cannot
    ''' be opened.
    ''' </summary>
    Private Sub Login(datos As Byte())
        Dim pedido = BitConverter.ToInt32(datos, 8)
        Dim baseDatos = Encoding.Unicode.GetString(datos, BitConverter.ToUInt16(datos, 68), BitConverter.ToUInt16(datos, 70) * 2)
        If baseDatos = "" Then baseDatos = "master"
        Dim r As New Escritor
        r.CambioTexto(1, baseDatos, "master")
        r.CambioTexto(2, "Español", "us_english")
        r.Cambio(7, Intercalacion, New Byte() {})
        Dim prog = Encoding.Unicode.GetBytes("Microsoft SQL Server")
        r.B(&HAD) : r.U16(CUShort(1 + 4 + 1 + prog.Length + 4))
        r.B(1) : r.Bytes({&H74, 0, 0, 4})
        r.B(CByte(prog.Length \ 2)) : r.Bytes(prog)
        ' The server version in LOGINACK is a fixed value in this stub, as it is in the PRELOGIN
        ' reply; SQL Server reports its own build in both.
        r.Bytes({15, 0, 7, &HD0})
        If pedido >= 512 AndAlso pedido <= 32767 Then
            r.CambioTexto(4, CStr(pedido), CStr(tamPaquete))
        Else
            pedido = tamPaquete
        End If
        r.Hecho(&HFD, 0, 0, False)
        Enviar(r)
        tamPaquete = pedido
    End Sub

    Private Shared Function SaltarEncabezados(d As Byte()) As Integer
        Return BitConverter.ToInt32(d, 0)
    End Function

    Private Sub Transaccion(d As Byte())
        Dim p = SaltarEncabezados(d)
        Dim pedido = BitConverter.ToUInt16(d, p) : p += 2
        Dim salida As New List(Of Object)
        Try
            Select Case pedido
                Case 5 ' begin: isolation level, name
                    p += 1
                    salida.Add(sesion.Comenzar(NombreTransaccion(d, p)))
                Case 7 : salida.Add(sesion.Confirmar())
                Case 8 : salida.Add(sesion.Deshacer(NombreTransaccion(d, p)))
                Case 9 : sesion.Guardar(NombreTransaccion(d, p))
                ' Only begin, commit, rollback and save are served. SQL Server also answers the
                ' distributed-transaction requests, such as getting the DTC address or propagating
                ' and promoting a transaction, which here end in error 40000.
                Case Else : Throw New ErrorSql(40000, "Transaction request " & pedido & " is not supported by the stand-in.")
            End Select
        Catch ex As ErrorSql
            salida.Add(ex)
        End Try
        Responder(salida, False)
    End Sub

    ' A transaction's name: its length is given in bytes.
    Private Shared Function NombreTransaccion(d As Byte(), p As Integer) As String
        If p >= d.Length Then Return ""
        Return Encoding.Unicode.GetString(d, p + 1, d(p))
    End Function

    Private Shared Function LeerBVarChar(d As Byte(), ByRef p As Integer) As String
        If p >= d.Length Then Return ""
        Dim n = d(p) : p += 1
        Dim s = Encoding.Unicode.GetString(d, p, n * 2) : p += n * 2
        Return s
    End Function

    Private Sub Rpc(d As Byte())
        Dim p = SaltarEncabezados(d)
        Dim largoNombre = BitConverter.ToUInt16(d, p) : p += 2
        Dim proc As String
        If largoNombre = &HFFFF Then
            proc = If(BitConverter.ToUInt16(d, p) = 10, "sp_executesql", "#" & BitConverter.ToUInt16(d, p)) : p += 2
        Else
            proc = Encoding.Unicode.GetString(d, p, largoNombre * 2) : p += largoNombre * 2
        End If
        p += 2 ' option flags
        Dim nombres As New List(Of String), valores As New List(Of Object), tipos As New List(Of Tipo)
        While p < d.Length
            nombres.Add(LeerBVarChar(d, p))
            p += 1 ' status
            Dim t As Tipo = Nothing
            valores.Add(LeerValor(d, p, t))
            tipos.Add(t)
        End While
        Dim salida As List(Of Object)
        ' A procedure called by any name but sp_executesql, or by any ID other than 10, fails with
        ' error 2812 in this stub. SQL Server runs it, and the other IDs name system procedures
        ' such as sp_prepare and sp_execute.
        If Not proc.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase) OrElse valores.Count = 0 Then
            salida = New List(Of Object) From {New ErrorSql(2812, "Could not find stored procedure '" & proc & "'.")}
        Else
            Dim parametros As New List(Of Variable)
            ' Values 0 and 1 are the statement and its parameter declaration. The declaration is
            ' ignored here, and each parameter keeps the type of its own TYPE_INFO, whereas SQL
            ' Server types the parameters by that declaration.
            For i = 2 To valores.Count - 1
                parametros.Add(New Variable(nombres(i), tipos(i), valores(i)))
            Next
            salida = sesion.Ejecutar(CStr(valores(0)), parametros)
        End If
        Responder(salida, True)
    End Sub

    ' A parameter's TYPE_INFO and value.
    Private Shared Function LeerValor(d As Byte(), ByRef p As Integer, ByRef t As Tipo) As Object
        Dim codigo = d(p) : p += 1
        Select Case codigo
            Case &H30, &H34, &H38, &H7F, &H32, &H3E, &H3B, &H3D, &H3A, &H7A, &H3C ' fixed-length types
                Dim n = LargoFijo(codigo)
                Return Fijo(codigo, d, p, n, t)
            Case &H26, &H68, &H6D, &H6F, &H6E ' INTN, BITN, FLTN, DATETIMN, MONEYN
                p += 1
                Dim n = d(p) : p += 1
                If n = 0 Then
                    t = If(codigo = &H6F, Tipo.Fecha, If(codigo = &H6D, Tipo.Float, Tipo.Int))
                    Return DBNull.Value
                End If
                Dim fijoTipo As Byte = codigo
                Select Case codigo
                    Case &H26 : fijoTipo = If(n = 1, CByte(&H30), If(n = 2, CByte(&H34), If(n = 4, CByte(&H38), CByte(&H7F))))
                    Case &H68 : fijoTipo = &H32
                    Case &H6D : fijoTipo = If(n = 4, CByte(&H3B), CByte(&H3E))
                    Case &H6F : fijoTipo = If(n = 4, CByte(&H3A), CByte(&H3D))
                    Case &H6E : fijoTipo = If(n = 4, CByte(&H7A), CByte(&H3C))
                End Select
                Return Fijo(fijoTipo, d, p, n, t)
            Case &H6C, &H6A ' NUMERICN, DECIMALN
                p += 1
                Dim precision = d(p), escala = d(p + 1) : p += 2
                t = New Tipo("NUMERIC", precision, escala)
                Dim n = d(p) : p += 1
                If n = 0 Then Return DBNull.Value
                Dim signo = d(p)
                Dim m As New Numerics.BigInteger(d.Skip(p + 1).Take(n - 1).Concat({CByte(0)}).ToArray())
                p += n
                Dim v = CDec(m) / CDec(Numerics.BigInteger.Pow(10, escala))
                Return If(signo = 0, -v, v)
            Case &HE7, &HEF, &HA7, &HAF, &HA5, &HAD ' NVARCHAR, NCHAR, VARCHAR, CHAR, VARBINARY, BINARY
                Dim maximo = BitConverter.ToUInt16(d, p) : p += 2
                Dim texto = codigo <> &HA5 AndAlso codigo <> &HAD
                If texto Then p += 5
                Dim unicode = codigo = &HE7 OrElse codigo = &HEF
                t = If(texto, New Tipo("VARCHAR", , , If(maximo = &HFFFF, -1, If(unicode, maximo \ 2, CInt(maximo)))), New Tipo("VARBINARY", , , -1))
                Dim b As Byte()
                If maximo = &HFFFF Then
                    b = LeerPlp(d, p)
                Else
                    Dim n = BitConverter.ToUInt16(d, p) : p += 2
                    If n = &HFFFF Then
                        b = Nothing
                    Else
                        b = d.Skip(p).Take(n).ToArray() : p += n
                    End If
                End If
                If b Is Nothing Then Return DBNull.Value
                If Not texto Then Return b
                Return If(unicode, Encoding.Unicode.GetString(b), Encoding.Latin1.GetString(b))
            Case &H63, &H23, &H22 ' NTEXT, TEXT, IMAGE
                p += 4
                If codigo <> &H22 Then p += 5
                t = If(codigo = &H22, New Tipo("VARBINARY", , , -1), New Tipo("VARCHAR", , , -1))
                Dim n = BitConverter.ToInt32(d, p) : p += 4
                If n < 0 Then Return DBNull.Value
                Dim b = d.Skip(p).Take(n).ToArray() : p += n
                If codigo = &H22 Then Return b
                Return If(codigo = &H63, Encoding.Unicode.GetString(b), Encoding.Latin1.GetString(b))
            Case &H28 ' DATE
                t = New Tipo("DATE")
                Dim n = d(p) : p += 1
                If n = 0 Then Return DBNull.Value
                Dim dias = d(p) Or (CInt(d(p + 1)) << 8) Or (CInt(d(p + 2)) << 16) : p += 3
                Return New DateTime(1, 1, 1).AddDays(dias)
            Case &H2A ' DATETIME2
                Dim escala = d(p) : p += 1
                t = Tipo.Fecha
                Dim n = d(p) : p += 1
                If n = 0 Then Return DBNull.Value
                Dim tiempo As Long = 0
                For i = n - 4 To 0 Step -1 : tiempo = tiempo * 256 + d(p + i) : Next
                Dim dias = d(p + n - 3) Or (CInt(d(p + n - 2)) << 8) Or (CInt(d(p + n - 1)) << 16)
                p += n
                Return New DateTime(1, 1, 1).AddDays(dias).AddTicks(tiempo * CLng(Math.Pow(10, 7 - escala)))
        End Select
        Throw New ErrorSql(8016, "The stand-in does not take parameters of TDS type 0x" & codigo.ToString("X2") & ".")
    End Function

    Private Shared Function LargoFijo(codigo As Byte) As Integer
        Select Case codigo
            Case &H30, &H32 : Return 1
            Case &H34 : Return 2
            Case &H38, &H3B, &H3A, &H7A : Return 4
            Case Else : Return 8
        End Select
    End Function

    Private Shared Function Fijo(codigo As Byte, d As Byte(), ByRef p As Integer, n As Integer, ByRef t As Tipo) As Object
        Dim inicio = p
        p += n
        Select Case codigo
            Case &H30 : t = New Tipo("TINYINT", 3) : Return CLng(d(inicio))
            Case &H34 : t = New Tipo("SMALLINT", 5) : Return CLng(BitConverter.ToInt16(d, inicio))
            Case &H38 : t = Tipo.Int : Return CLng(BitConverter.ToInt32(d, inicio))
            Case &H7F : t = Tipo.BigInt : Return BitConverter.ToInt64(d, inicio)
            Case &H32 : t = New Tipo("BIT", 1) : Return CLng(d(inicio))
            Case &H3B : t = Tipo.Float : Return CDbl(BitConverter.ToSingle(d, inicio))
            Case &H3E : t = Tipo.Float : Return BitConverter.ToDouble(d, inicio)
            Case &H3D
                t = Tipo.Fecha
                Return New DateTime(1900, 1, 1).AddDays(BitConverter.ToInt32(d, inicio)).AddMilliseconds(Math.Round(BitConverter.ToUInt32(d, inicio + 4) / 0.3))
            Case &H3A
                t = Tipo.Fecha
                Return New DateTime(1900, 1, 1).AddDays(BitConverter.ToUInt16(d, inicio)).AddMinutes(BitConverter.ToUInt16(d, inicio + 2))
            Case &H3C
                t = New Tipo("NUMERIC", 19, 4)
                Dim v = (CLng(BitConverter.ToInt32(d, inicio)) << 32) Or BitConverter.ToUInt32(d, inicio + 4)
                Return CDec(v) / 10000D
            Case Else ' &H7A smallmoney
                t = New Tipo("NUMERIC", 10, 4)
                Return CDec(BitConverter.ToInt32(d, inicio)) / 10000D
        End Select
    End Function

    Private Shared Function LeerPlp(d As Byte(), ByRef p As Integer) As Byte()
        Dim total = BitConverter.ToUInt64(d, p) : p += 8
        If total = &HFFFFFFFFFFFFFFFFUL Then Return Nothing
        Dim m As New MemoryStream
        Do
            Dim n = BitConverter.ToInt32(d, p) : p += 4
            If n = 0 Then Exit Do
            m.Write(d, p, n) : p += n
        Loop
        Return m.ToArray()
    End Function

    ' Writes what a request gave: result sets, row counts, transaction changes, an error.
    Private Sub Responder(salida As List(Of Object), rpc As Boolean)
        Dim r As New Escritor
        Dim hecho As Byte = If(rpc, CByte(&HFF), CByte(&HFD))
        Dim huboError = False
        If salida.Count = 1 AndAlso TypeOf salida(0) Is Salto Then
            r.Hecho(&HFD, &H20, 0, 0)
            Enviar(r)
            Return
        End If
        For Each item In salida
            If TypeOf item Is Resultado Then
                Dim res = CType(item, Resultado)
                r.Filas(res, Intercalacion)
                r.Hecho(hecho, &H11, &HC1, res.Filas.Count)
            ElseIf TypeOf item Is Cuenta Then
                r.Hecho(hecho, &H11, &HC3, CType(item, Cuenta).Filas)
            ElseIf TypeOf item Is CambioTransaccion Then
                Dim c = CType(item, CambioTransaccion)
                Dim desc = BitConverter.GetBytes(c.Descriptor)
                If c.Clase = 8 Then r.Cambio(8, desc, New Byte() {}) Else r.Cambio(c.Clase, New Byte() {}, desc)
            ElseIf TypeOf item Is ErrorSql Then
                Dim e = CType(item, ErrorSql)
                Console.Error.WriteLine("error " & e.Numero & ": " & e.Message)
                r.Error(e.Numero, e.Message)
                huboError = True
            End If
        Next
        If rpc Then
            r.B(&H79) : r.I32(If(huboError, -6, 0))
            r.Hecho(&HFE, If(huboError, &H2, 0), &HE0, 0)
        Else
            r.Hecho(&HFD, If(huboError, &H2, 0), 0, 0)
        End If
        Enviar(r)
    End Sub
End Class

' Builds the tokens of a response.
Public Class Escritor
    Private ReadOnly m As New MemoryStream
    Private ReadOnly w As BinaryWriter

    Public Sub New()
        w = New BinaryWriter(m)
    End Sub
    Public Function Datos() As Byte()
        w.Flush()
        Return m.ToArray()
    End Function
    Public Sub B(v As Byte)
        w.Write(v)
    End Sub
    Public Sub Bytes(v As Byte())
        w.Write(v)
    End Sub
    Public Sub U16(v As UShort)
        w.Write(v)
    End Sub
    Public Sub I32(v As Integer)
        w.Write(v)
    End Sub
    Public Sub BVarChar(s As String)
        w.Write(CByte(s.Length)) : w.Write(Encoding.Unicode.GetBytes(s))
    End Sub

    Public Sub Hecho(token As Byte, estado As Integer, comando As Integer, filas As Long)
        w.Write(token) : w.Write(CUShort(estado)) : w.Write(CUShort(comando)) : w.Write(filas)
    End Sub

    Public Sub Cambio(clase As Byte, nuevo As Byte(), viejo As Byte())
        w.Write(CByte(&HE3)) : w.Write(CUShort(3 + nuevo.Length + viejo.Length)) : w.Write(clase)
        w.Write(CByte(nuevo.Length)) : w.Write(nuevo) : w.Write(CByte(viejo.Length)) : w.Write(viejo)
    End Sub

    Public Sub CambioTexto(clase As Byte, nuevo As String, viejo As String)
        w.Write(CByte(&HE3)) : w.Write(CUShort(3 + 2 * (nuevo.Length + viejo.Length))) : w.Write(clase)
        BVarChar(nuevo) : BVarChar(viejo)
    End Sub

    Public Sub [Error](numero As Integer, mensaje As String)
        Dim servidor = "ERP"
        w.Write(CByte(&HAA))
        w.Write(CUShort(4 + 1 + 1 + 2 + mensaje.Length * 2 + 1 + servidor.Length * 2 + 1 + 4))
        w.Write(numero) : w.Write(CByte(1)) : w.Write(CByte(16))
        w.Write(CUShort(mensaje.Length)) : w.Write(Encoding.Unicode.GetBytes(mensaje))
        BVarChar(servidor) : w.Write(CByte(0)) : w.Write(1)
    End Sub

    ' COLMETADATA and ROW tokens. Texts go as NVARCHAR, binaries as VARBINARY(MAX).
    Public Sub Filas(res As Resultado, intercalacion As Byte())
        Dim n = res.Columnas.Count
        Dim largos(n - 1) As Boolean
        For i = 0 To n - 1
            Dim c = res.Columnas(i)
            Dim k = i
            ' A text column is declared as MAX only when some row holds a string longer than 4000
            ' characters; otherwise it is sent with a fixed 8000-byte maximum, so the same column
            ' can change its declared length from one query to the next.
            If c.Tipo.EsTexto Then largos(i) = res.Filas.Any(Function(f) TypeOf f(k) Is String AndAlso CStr(f(k)).Length > 4000)
        Next
        w.Write(CByte(&H81)) : w.Write(CUShort(n))
        For i = 0 To n - 1
            Dim t = res.Columnas(i).Tipo
            w.Write(0) : w.Write(CUShort(1))
            ' Column types are narrowed here. TINYINT and SMALLINT go out as 4-byte INT, and DATE
            ' goes out as an 8-byte DATETIME with a zero time. SQL Server describes each column by
            ' its declared type.
            Select Case t.Nombre
                Case "INT", "SMALLINT", "TINYINT" : w.Write(CByte(&H26)) : w.Write(CByte(4))
                Case "BIGINT" : w.Write(CByte(&H26)) : w.Write(CByte(8))
                Case "BIT" : w.Write(CByte(&H68)) : w.Write(CByte(1))
                ' Precision is kept within 1 to 38 and scale is capped at 28, because values pass
                ' through Decimal; SQL Server allows a scale of up to 38.
                Case "NUMERIC" : w.Write(CByte(&H6C)) : w.Write(CByte(17)) : w.Write(CByte(Math.Min(38, Math.Max(1, t.Precision)))) : w.Write(CByte(Math.Min(t.Escala, 28)))
                Case "FLOAT" : w.Write(CByte(&H6D)) : w.Write(CByte(8))
                Case "DATETIME", "DATE" : w.Write(CByte(&H6F)) : w.Write(CByte(8))
                Case "VARBINARY" : w.Write(CByte(&HA5)) : w.Write(CUShort(&HFFFF))
                Case Else
                    w.Write(CByte(&HE7)) : w.Write(CUShort(If(largos(i), &HFFFF, 8000))) : w.Write(intercalacion)
            End Select
            BVarChar(res.Columnas(i).Nombre)
        Next
        For Each f In res.Filas
            w.Write(CByte(&HD1))
            For i = 0 To n - 1
                Valor(res.Columnas(i).Tipo, f(i), largos(i))
            Next
        Next
    End Sub

    Private Sub Valor(t As Tipo, v As Object, largo As Boolean)
        Dim nulo = EsNulo(v)
        Select Case t.Nombre
            Case "INT", "SMALLINT", "TINYINT"
                If nulo Then w.Write(CByte(0)) Else w.Write(CByte(4)) : w.Write(CInt(v))
            Case "BIGINT"
                If nulo Then w.Write(CByte(0)) Else w.Write(CByte(8)) : w.Write(CLng(v))
            Case "BIT"
                If nulo Then w.Write(CByte(0)) Else w.Write(CByte(1)) : w.Write(CByte(If(CLng(v) <> 0, 1, 0)))
            Case "FLOAT"
                If nulo Then w.Write(CByte(0)) Else w.Write(CByte(8)) : w.Write(CDbl(v))
            Case "DATETIME", "DATE"
                If nulo Then
                    w.Write(CByte(0))
                Else
                    Dim d = CDate(v), base = New DateTime(1900, 1, 1)
                    w.Write(CByte(8)) : w.Write(CInt((d.Date - base).TotalDays))
                    w.Write(CUInt(Math.Round((d - d.Date).TotalMilliseconds * 0.3)))
                End If
            Case "NUMERIC"
                If nulo Then
                    w.Write(CByte(0))
                Else
                    Dim d = Redondear(CDec(v), t.Escala)
                    Dim b = Numerics.BigInteger.Parse(Math.Abs(d).ToString("F" & Math.Min(t.Escala, 28), Inv).Replace(".", "")).ToByteArray()
                    w.Write(CByte(17)) : w.Write(CByte(If(d < 0, 0, 1)))
                    Dim r(15) As Byte
                    Array.Copy(b, r, Math.Min(16, b.Length))
                    w.Write(r)
                End If
            Case "VARBINARY"
                Plp(If(nulo, Nothing, CType(v, Byte())))
            Case Else
                Dim b = If(nulo, Nothing, Encoding.Unicode.GetBytes(CStr(v)))
                If largo Then
                    Plp(b)
                ElseIf b Is Nothing Then
                    w.Write(CUShort(&HFFFF))
                Else
                    w.Write(CUShort(b.Length)) : w.Write(b)
                End If
        End Select
    End Sub

    Private Sub Plp(b As Byte())
        If b Is Nothing Then w.Write(&HFFFFFFFFFFFFFFFFUL) : Return
        w.Write(CULng(b.Length))
        If b.Length > 0 Then w.Write(b.Length) : w.Write(b)
        w.Write(0)
    End Sub
End Class
