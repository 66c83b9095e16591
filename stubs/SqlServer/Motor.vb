' Stand-in for Microsoft SQL Server (see Programa.vb): the engine. One SQLite connection holds
' the data; each client connection is a Sesion (its transaction is a SQLite savepoint); each
' batch runs in a Contexto that interprets T-SQL's control flow (variables, table variables,
' IF, WHILE, cursors, RETURN) and hands every query and change to SQLite through the Traductor.
Imports System.IO
Imports Microsoft.Data.Sqlite
Imports Microsoft.SqlServer.TransactSql.ScriptDom

Public Class Variable
    Public Nombre As String ' "@NAME", upper case
    Public Tipo As Tipo
    Public Valor As Object
    Public Sub New(nombre As String, tipo As Tipo, valor As Object)
        Me.Nombre = nombre.ToUpperInvariant() : Me.Tipo = tipo : Me.Valor = Normal(valor)
    End Sub
End Class

Public Class TablaVariable
    Public [Alias] As String ' the SQLite temp table
    Public Columnas As New List(Of Columna)
End Class

Public Class Cursor
    Public Consulta As SelectStatement
    Public Columnas As List(Of Columna)
    Public Filas As List(Of Object())
    Public Posicion As Integer
End Class

Public Class FuncionUsuario
    Public Nombre As String
    Public Parametros As New List(Of Variable)
    Public Retorno As Tipo
    Public Cuerpo As IList(Of TSqlStatement)
End Class

' RETURN (and a cancelled batch) leaves the statements it is in.
Public Class Salto
    Inherits Exception
    Public Clase As String
    Public Valor As Object
    Public Tipo As Tipo
    Public Sub New(clase As String, Optional valor As Object = Nothing, Optional tipo As Tipo = Nothing)
        Me.Clase = clase : Me.Valor = valor : Me.Tipo = tipo
    End Sub
End Class

Public Class Motor
    Public Shared Cn As SqliteConnection
    Public Shared ReadOnly Candado As New Object
    Public Shared ReadOnly Tablas As New Dictionary(Of String, List(Of Columna))(StringComparer.OrdinalIgnoreCase)
    Public Shared ReadOnly Funciones As New Dictionary(Of String, FuncionUsuario)(StringComparer.OrdinalIgnoreCase)
    ' An error raised inside a function that SQLite called, to be reported as itself.
    Public Shared ErrorPendiente As ErrorSql

    ' Opens the database file; a new one gets the schema.
    Public Shared Sub Abrir(archivo As String, esquema As String)
        Dim nueva = Not File.Exists(archivo)
        Cn = New SqliteConnection("Data Source=" & archivo)
        Cn.Open()
        Funciones.Clear()
        Registrar(Cn)
        ' With synchronous off, SQLite does not wait for writes to reach the disk, so a committed
        ' change can be lost on a crash or power cut, unlike SQL Server, where a commit is
        ' durable.
        Correr("PRAGMA synchronous = OFF")
        Correr("CREATE TABLE IF NOT EXISTS t_funciones (nombre TEXT PRIMARY KEY, texto TEXT)")
        Using c = Cn.CreateCommand()
            c.CommandText = "SELECT texto FROM t_funciones"
            Using r = c.ExecuteReader()
                While r.Read()
                    Dim script = Analizar(r.GetString(0))
                    CrearFuncion(CType(script.Batches(0).Statements(0), CreateFunctionStatement), Nothing)
                End While
            End Using
        End Using
        CargarTablas()
        If nueva Then
            Dim lotes = Text.RegularExpressions.Regex.Split(File.ReadAllText(esquema), "^\s*GO\s*$", Text.RegularExpressions.RegexOptions.Multiline Or Text.RegularExpressions.RegexOptions.IgnoreCase)
            Dim s As New Sesion
            For Each lote In lotes
                If lote.Trim() = "" Then Continue For
                For Each r In s.Ejecutar(lote, Nothing)
                    If TypeOf r Is ErrorSql Then Throw New Exception("schema: " & CType(r, ErrorSql).Message & vbLf & lote)
                Next
            Next
        End If
    End Sub

    Public Shared Sub Correr(sql As String)
        Using c = Cn.CreateCommand()
            c.CommandText = sql
            c.ExecuteNonQuery()
        End Using
    End Sub

    Private Shared Sub CargarTablas()
        Tablas.Clear()
        Dim nombres As New List(Of String)
        Using c = Cn.CreateCommand()
            c.CommandText = "SELECT name FROM sqlite_master WHERE type = 'table' AND name NOT LIKE 'sqlite_%' AND name <> 't_funciones'"
            Using r = c.ExecuteReader()
                While r.Read() : nombres.Add(r.GetString(0)) : End While
            End Using
        End Using
        For Each n In nombres
            Dim cols As New List(Of Columna)
            Using c = Cn.CreateCommand()
                c.CommandText = "PRAGMA table_info(" & Traductor.Q(n) & ")"
                Using r = c.ExecuteReader()
                    While r.Read() : cols.Add(New Columna(r.GetString(1), Tipo.Leer(r.GetString(2)))) : End While
                End Using
            End Using
            Tablas(n) = cols
        Next
    End Sub

    Public Shared Function Columnas(tabla As String) As List(Of Columna)
        Dim r As List(Of Columna) = Nothing
        If Tablas.TryGetValue(tabla, r) Then Return r
        Throw New ErrorSql(208, "Invalid object name '" & tabla & "'.")
    End Function

    Public Shared Function Analizar(sql As String) As TSqlScript
        Dim errores As IList(Of ParseError) = Nothing
        Dim parser As New TSql160Parser(True)
        Dim script = CType(parser.Parse(New StringReader(sql), errores), TSqlScript)
        If errores.Count > 0 Then Throw New ErrorSql(102, errores(0).Message & " (line " & errores(0).Line & ")")
        Return script
    End Function

    ' CREATE FUNCTION: kept in t_funciones (texto) and callable from SQL as t_udf_NAME.
    Public Shared Sub CrearFuncion(f As CreateFunctionStatement, texto As String)
        Dim r = TryCast(f.ReturnType, ScalarFunctionReturnType)
        If r Is Nothing Then Throw New ErrorSql(40001, "The SQL Server stand-in only runs scalar functions.")
        Dim fn As New FuncionUsuario With {.Nombre = f.Name.BaseIdentifier.Value.ToUpperInvariant(), .Retorno = Tipo.Leer(Traductor.TextoTipo(r.DataType)), .Cuerpo = f.StatementList.Statements}
        For Each p In f.Parameters
            fn.Parametros.Add(New Variable(p.VariableName.Value, Tipo.Leer(Traductor.TextoTipo(p.DataType)), Nothing))
        Next
        If texto IsNot Nothing Then
            Using c = Cn.CreateCommand()
                c.CommandText = "INSERT OR REPLACE INTO t_funciones VALUES (@n, @t)"
                c.Parameters.AddWithValue("@n", fn.Nombre) : c.Parameters.AddWithValue("@t", texto)
                c.ExecuteNonQuery()
            End Using
        End If
        Funciones(fn.Nombre) = fn
        Definir(Cn, "t_udf_" & fn.Nombre, Function(a) Llamar(fn, a))
    End Sub

    Private Shared Function Llamar(fn As FuncionUsuario, args As Object()) As Object
        Dim ctx As New Contexto(Nothing, New List(Of Object))
        For i = 0 To fn.Parametros.Count - 1
            Dim p = fn.Parametros(i)
            ctx.Variables(p.Nombre) = New Variable(p.Nombre, p.Tipo, Convertir(args(i), p.Tipo, p.Tipo))
        Next
        Try
            ctx.Ejecutar(fn.Cuerpo)
        Catch s As Salto When s.Clase = "RETURN"
            Return ParaSqlite(Convertir(s.Valor, fn.Retorno, s.Tipo))
        Finally
            ctx.Limpiar()
        End Try
        Return DBNull.Value
    End Function
End Class

' A client connection: its transaction and the batches it sends.
Public Class Sesion
    Private Shared ultimo As Integer
    Private Shared ultimoDescriptor As Long
    Private ReadOnly id As Integer
    Public Nivel As Integer ' @@TRANCOUNT
    Private nombre As String
    Private descriptor As Long
    Private ReadOnly puntos As New List(Of String)
    ' True when the client has sent an attention (it cancels the running batch).
    Public Cancelado As Func(Of Boolean) = Function() False

    Public Sub New()
        id = Threading.Interlocked.Increment(ultimo)
    End Sub

    Public Function Ejecutar(sql As String, parametros As List(Of Variable)) As List(Of Object)
        Dim salida As New List(Of Object)
        ' Every batch, like each transaction step, holds one lock for the whole engine, so
        ' sessions run strictly one at a time here, unlike SQL Server, which runs them side by
        ' side under row and page locks.
        SyncLock Motor.Candado
            Dim ctx As New Contexto(Me, salida)
            If parametros IsNot Nothing Then
                For Each p In parametros : ctx.Variables(p.Nombre) = p : Next
            End If
            Try
                Dim script = Motor.Analizar(sql)
                For Each lote In script.Batches
                    ctx.Ejecutar(lote.Statements)
                Next
            Catch ex As ErrorSql
                salida.Add(ex)
            Catch ex As SqliteException
                ' SQLite error 19 covers every constraint (NOT NULL, CHECK, foreign key, unique)
                ' and all of them become 2627 here, while SQL Server reports 2627 only for
                ' primary-key and unique violations, 515 for a NULL and 547 for foreign keys and
                ' checks.
                salida.Add(If(Motor.ErrorPendiente, New ErrorSql(If(ex.SqliteErrorCode = 19, 2627, 50000), ex.Message)))
            Catch ex As Salto When ex.Clase = "ATTENTION"
                salida.Clear()
                salida.Add(ex)
            Catch ex As Salto
            Catch ex As Exception
                Console.Error.WriteLine(ex.ToString())
                salida.Add(New ErrorSql(50000, "SQL Server stand-in: " & ex.Message))
            Finally
                Motor.ErrorPendiente = Nothing
                ctx.Limpiar()
            End Try
        End SyncLock
        Return salida
    End Function

    Private ReadOnly Property Punto As String
        Get
            Return """tx" & id & """"
        End Get
    End Property

    Public Function Comenzar(nombreTx As String) As CambioTransaccion
        SyncLock Motor.Candado
            Nivel += 1
            If Nivel > 1 Then Return Nothing
            ' All sessions share the one SQLite connection, so a session's uncommitted changes are
            ' seen by the others, and rolling back to its savepoint also undoes what other
            ' sessions changed after it, unlike SQL Server's isolated transactions.
            Motor.Correr("SAVEPOINT " & Punto)
            nombre = nombreTx
            descriptor = Threading.Interlocked.Increment(ultimoDescriptor)
            Return New CambioTransaccion(8, descriptor)
        End SyncLock
    End Function

    Public Function Confirmar() As CambioTransaccion
        SyncLock Motor.Candado
            If Nivel = 0 Then Throw New ErrorSql(3902, "The COMMIT TRANSACTION request has no corresponding BEGIN TRANSACTION.")
            Nivel -= 1
            If Nivel > 0 Then Return Nothing
            Soltar("RELEASE " & Punto)
            puntos.Clear()
            Return New CambioTransaccion(9, descriptor)
        End SyncLock
    End Function

    Public Function Deshacer(nombreTx As String) As CambioTransaccion
        SyncLock Motor.Candado
            If Nivel = 0 Then Throw New ErrorSql(3903, "The ROLLBACK TRANSACTION request has no corresponding BEGIN TRANSACTION.")
            If nombreTx <> "" AndAlso Not String.Equals(nombreTx, nombre, StringComparison.OrdinalIgnoreCase) Then
                If Not puntos.Contains(nombreTx.ToUpperInvariant()) Then
                    Throw New ErrorSql(6401, "Cannot roll back " & nombreTx & ". No transaction or savepoint of that name was found.")
                End If
                Soltar("ROLLBACK TO ""sv" & id & "_" & nombreTx.ToUpperInvariant() & """")
                Return Nothing
            End If
            Soltar("ROLLBACK TO " & Punto)
            Soltar("RELEASE " & Punto)
            Nivel = 0
            puntos.Clear()
            Return New CambioTransaccion(10, descriptor)
        End SyncLock
    End Function

    Public Sub Guardar(nombreTx As String)
        SyncLock Motor.Candado
            If Nivel = 0 Then Throw New ErrorSql(628, "Cannot issue SAVE TRANSACTION when there is no active transaction.")
            puntos.Add(nombreTx.ToUpperInvariant())
            Motor.Correr("SAVEPOINT ""sv" & id & "_" & nombreTx.ToUpperInvariant() & """")
        End SyncLock
    End Sub

    ' A savepoint another session's transaction already ended is gone with it.
    Private Shared Sub Soltar(sql As String)
        Try
            Motor.Correr(sql)
        Catch ex As SqliteException
        End Try
    End Sub

    ' sp_reset_connection (a pooled connection reused) and a closed connection roll back.
    Public Sub Reiniciar()
        If Nivel > 0 Then Deshacer("")
    End Sub

    Public Sub Cerrar()
        Reiniciar()
    End Sub
End Class

' One batch being run: its variables, table variables and cursors.
Public Class Contexto
    Private Shared ultimaTabla As Integer
    Public ReadOnly Sesion As Sesion
    Public ReadOnly Salida As List(Of Object)
    Public ReadOnly Variables As New Dictionary(Of String, Variable)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly tablas As New Dictionary(Of String, TablaVariable)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly cursores As New Dictionary(Of String, Cursor)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly traducidas As New Dictionary(Of TSqlFragment, Sentencia)
    Private estadoFetch As Long = -1

    Public Sub New(sesion As Sesion, salida As List(Of Object))
        Me.Sesion = sesion : Me.Salida = salida
    End Sub

    Public Function Variable(nombre As String) As Variable
        Dim v As Variable = Nothing
        If Variables.TryGetValue(nombre, v) Then Return v
        Throw New ErrorSql(137, "Must declare the scalar variable """ & nombre & """.")
    End Function

    Public Function TablaVariable(nombre As String) As TablaVariable
        Dim t As TablaVariable = Nothing
        If tablas.TryGetValue(nombre, t) Then Return t
        Throw New ErrorSql(1087, "Must declare the table variable """ & nombre & """.")
    End Function

    Public Sub Limpiar()
        For Each t In tablas.Values
            Try
                Motor.Correr("DROP TABLE IF EXISTS temp." & Traductor.Q(t.Alias))
            Catch ex As SqliteException
            End Try
        Next
        tablas.Clear()
    End Sub

    Private Function Traducir(f As TSqlFragment, hacer As Func(Of Traductor, Sentencia)) As Sentencia
        Dim s As Sentencia = Nothing
        If Not traducidas.TryGetValue(f, s) Then
            s = hacer(New Traductor(Me))
            traducidas(f) = s
        End If
        Return s
    End Function

    Private Function Comando(s As Sentencia) As SqliteCommand
        Dim c = Motor.Cn.CreateCommand()
        c.CommandText = s.Sql
        For Each n In s.Variables
            c.Parameters.AddWithValue(n, If(n = "@G_FETCH_STATUS", estadoFetch, ParaSqlite(Variables(n).Valor)))
        Next
        Return c
    End Function

    ' Runs a query; values come back typed by the columns' SQL Server types.
    Private Function Consultar(s As Sentencia) As List(Of Object())
        Motor.ErrorPendiente = Nothing
        Dim r As New List(Of Object())
        Using c = Comando(s), lector = c.ExecuteReader()
            While lector.Read()
                Dim f(lector.FieldCount - 1) As Object
                lector.GetValues(f)
                r.Add(f)
            End While
        End Using
        Dim tipos = s.Columnas.Select(Function(col, i) If(col.Tipo, TipoDe(r.Select(Function(f) f(i)).FirstOrDefault(Function(v) Not EsNulo(v))))).ToList()
        For Each f In r
            For i = 0 To f.Length - 1
                f(i) = If(tipos(i) Is Nothing, Normal(f(i)), Convertir(f(i), tipos(i), tipos(i)))
            Next
        Next
        For i = 0 To tipos.Count - 1
            If s.Columnas(i).Tipo Is Nothing Then s.Columnas(i).Tipo = If(tipos(i), Tipo.Int)
        Next
        Return r
    End Function

    Private Function Cambiar(s As Sentencia) As Long
        Motor.ErrorPendiente = Nothing
        Using c = Comando(s)
            Return c.ExecuteNonQuery()
        End Using
    End Function

    Public Function Evaluar(e As ScalarExpression, ByRef tipo As Tipo) As Object
        Dim s = Traducir(e, Function(t) t.Valor(e))
        Dim r = Consultar(s)
        tipo = s.Columnas(0).Tipo
        Return r(0)(0)
    End Function

    Public Function Cierto(b As BooleanExpression) As Boolean
        Dim s = Traducir(b, Function(t) t.Condicion(b))
        Return CLng(Consultar(s)(0)(0)) = 1
    End Function

    Private Sub Asignar(nombre As String, valor As Object, de As Tipo)
        Dim v = Variable(nombre)
        v.Valor = Convertir(valor, v.Tipo, de)
    End Sub

    Public Sub Ejecutar(sentencias As IList(Of TSqlStatement))
        For Each st In sentencias
            Ejecutar(st)
        Next
    End Sub

    Public Sub Ejecutar(st As TSqlStatement)
        Select Case True
            Case TypeOf st Is DeclareVariableStatement
                For Each d In CType(st, DeclareVariableStatement).Declarations
                    Dim t = Tipo.Leer(Traductor.TextoTipo(d.DataType))
                    If Not Variables.ContainsKey(d.VariableName.Value) Then Variables(d.VariableName.Value) = New Variable(d.VariableName.Value, t, Nothing)
                    If d.Value IsNot Nothing Then
                        Dim de As Tipo = Nothing
                        Dim v = Evaluar(d.Value, de)
                        Asignar(d.VariableName.Value, v, de)
                    End If
                Next
            Case TypeOf st Is DeclareTableVariableStatement
                Dim b = CType(st, DeclareTableVariableStatement).Body
                ' Declared once per batch, as in SQL Server: a DECLARE met again (in a loop) keeps the rows.
                If tablas.ContainsKey(b.VariableName.Value) Then Return
                Dim tv As New TablaVariable With {.Alias = "tv" & Threading.Interlocked.Increment(ultimaTabla)}
                Motor.Correr(Traductor.CrearTabla("temp." & Traductor.Q(tv.Alias), b.Definition, tv.Columnas))
                tablas(b.VariableName.Value) = tv
            Case TypeOf st Is SetVariableStatement
                Dim s = CType(st, SetVariableStatement)
                If s.Expression Is Nothing OrElse s.Variable Is Nothing Then Throw NoSoportado(st)
                Dim de As Tipo = Nothing
                Dim valor = Evaluar(s.Expression, de)
                Asignar(s.Variable.Name, valor, de)
            Case TypeOf st Is SelectStatement
                Seleccionar(CType(st, SelectStatement))
            Case TypeOf st Is InsertStatement
                Dim i = CType(st, InsertStatement).InsertSpecification
                Salida.Add(New Cuenta(Cambiar(Traducir(st, Function(t) t.Insercion(i)))))
            Case TypeOf st Is UpdateStatement
                Dim u = CType(st, UpdateStatement).UpdateSpecification
                Salida.Add(New Cuenta(Cambiar(Traducir(st, Function(t) t.Actualizacion(u)))))
            Case TypeOf st Is DeleteStatement
                Dim d = CType(st, DeleteStatement).DeleteSpecification
                Salida.Add(New Cuenta(Cambiar(Traducir(st, Function(t) t.Borrado(d)))))
            Case TypeOf st Is IfStatement
                Dim s = CType(st, IfStatement)
                If Cierto(s.Predicate) Then
                    Ejecutar(s.ThenStatement)
                ElseIf s.ElseStatement IsNot Nothing Then
                    Ejecutar(s.ElseStatement)
                End If
            Case TypeOf st Is WhileStatement
                Dim s = CType(st, WhileStatement)
                While Cierto(s.Predicate)
                    ' A cancel is noticed only between WHILE iterations; a single long query or a
                    ' batch with no loop runs to its end, whereas SQL Server stops the running
                    ' statement.
                    If Sesion IsNot Nothing AndAlso Sesion.Cancelado() Then Throw New Salto("ATTENTION")
                    Ejecutar(s.Statement)
                End While
            Case TypeOf st Is BeginEndBlockStatement
                Ejecutar(CType(st, BeginEndBlockStatement).StatementList.Statements)
            Case TypeOf st Is ReturnStatement
                Dim r = CType(st, ReturnStatement)
                Dim de As Tipo = Nothing
                Throw New Salto("RETURN", If(r.Expression Is Nothing, DBNull.Value, Evaluar(r.Expression, de)), de)
            Case TypeOf st Is DeclareCursorStatement
                Dim d = CType(st, DeclareCursorStatement)
                ' Cursor options are not read: OPEN takes every row at once, so later changes to
                ' the tables are not seen, unlike SQL Server's dynamic and keyset cursors, which
                ' see later updates.
                cursores(d.Name.Value) = New Cursor With {.Consulta = d.CursorDefinition.Select}
            Case TypeOf st Is OpenCursorStatement
                Dim c = BuscarCursor(CType(st, OpenCursorStatement).Cursor)
                If c.Filas IsNot Nothing Then Throw New ErrorSql(16905, "The cursor is already open.")
                Dim q = c.Consulta.QueryExpression
                Dim s = Traducir(c.Consulta, Function(t) t.Seleccion(q))
                c.Filas = Consultar(s)
                c.Columnas = s.Columnas
                c.Posicion = -1
            Case TypeOf st Is FetchCursorStatement
                Dim f = CType(st, FetchCursorStatement)
                Dim c = BuscarCursor(f.Cursor)
                If c.Filas Is Nothing Then Throw New ErrorSql(16917, "Cursor is not open.")
                ' The fetch direction is ignored: FETCH PRIOR, FIRST, LAST, ABSOLUTE or RELATIVE
                ' all move to the next row here, unlike SQL Server.
                c.Posicion += 1
                If c.Posicion < c.Filas.Count Then
                    estadoFetch = 0
                    For i = 0 To f.IntoVariables.Count - 1
                        Asignar(f.IntoVariables(i).Name, c.Filas(c.Posicion)(i), c.Columnas(i).Tipo)
                    Next
                Else
                    estadoFetch = -1
                End If
            Case TypeOf st Is CloseCursorStatement
                ' Closing a cursor that is not open raises no error here, unlike SQL Server, which
                ' reports that the cursor is not open.
                BuscarCursor(CType(st, CloseCursorStatement).Cursor).Filas = Nothing
            Case TypeOf st Is DeallocateCursorStatement
                Dim c = CType(st, DeallocateCursorStatement).Cursor
                BuscarCursor(c)
                cursores.Remove(c.Name.Value)
            Case TypeOf st Is CreateTableStatement
                Dim c = CType(st, CreateTableStatement)
                Dim nombre = c.SchemaObjectName.BaseIdentifier.Value
                Dim cols As New List(Of Columna)
                Motor.Correr(Traductor.CrearTabla(Traductor.Q(nombre), c.Definition, cols))
                Motor.Tablas(nombre) = cols
            Case TypeOf st Is CreateFunctionStatement
                Dim texto = String.Concat(Enumerable.Range(st.FirstTokenIndex, st.LastTokenIndex - st.FirstTokenIndex + 1).Select(Function(i) st.ScriptTokenStream(i).Text))
                Motor.CrearFuncion(CType(st, CreateFunctionStatement), texto)
            Case Else
                Throw NoSoportado(st)
        End Select
    End Sub

    Private Shared Function NoSoportado(st As TSqlFragment) As ErrorSql
        Return New ErrorSql(40001, "The SQL Server stand-in does not support " & st.GetType().Name & ".")
    End Function

    Private Function BuscarCursor(c As CursorId) As Cursor
        Dim r As Cursor = Nothing
        If cursores.TryGetValue(c.Name.Value, r) Then Return r
        Throw New ErrorSql(16916, "A cursor with the name '" & c.Name.Value & "' does not exist.")
    End Function

    ' SELECT: a result set for the client, or SELECT @v = ... assigning from the last row.
    Private Sub Seleccionar(st As SelectStatement)
        If st.Into IsNot Nothing Then Throw NoSoportado(st)
        Dim s = Traducir(st, Function(t) t.Seleccion(st.QueryExpression))
        Dim r = Consultar(s)
        If s.Asignaciones.Count > 0 Then
            If r.Count > 0 Then
                Dim ultima = r(r.Count - 1)
                For i = 0 To s.Asignaciones.Count - 1
                    Asignar(s.Asignaciones(i).Variable.Name, ultima(i), s.Columnas(i).Tipo)
                Next
            End If
            Return
        End If
        Dim res As New Resultado With {.Filas = r}
        res.Columnas.AddRange(s.Columnas.Select(Function(c) New Columna(c.Nombre, c.Tipo)))
        Salida.Add(res)
    End Sub
End Class
