' Stand-in for Microsoft SQL Server (see Programa.vb): turns the T-SQL of one statement, parsed by
' ScriptDom, into SQLite SQL, and works out the SQL Server type of each expression so that
' results come back typed as SQL Server types them. Variables become SQLite parameters; what
' SQLite lacks (dates, conversions, T-SQL string functions, scalar functions of the schema) are
' functions registered on the connection (Funciones.vb).
Imports Microsoft.SqlServer.TransactSql.ScriptDom

''' <summary>
''' Translates only the T-SQL forms handled below into SQLite text. Any other construct raises
''' ErrorSql 40001 through NoSoportado instead of running as it would on SQL Server.
''' </summary>
Public Class Columna
    Public Nombre As String
    Public Tipo As Tipo
    Public SqlNombre As String ' its name in the SQLite text
    Public Sub New(nombre As String, tipo As Tipo, Optional sqlNombre As String = Nothing)
        Me.Nombre = nombre : Me.Tipo = tipo : Me.SqlNombre = If(sqlNombre, nombre)
    End Sub
End Class

Public Class Expr
    Public Sql As String
    Public Tipo As Tipo
    Public Texto As String ' the value of a string literal
    Public Sub New(sql As String, tipo As Tipo, Optional texto As String = Nothing)
        Me.Sql = sql : Me.Tipo = tipo : Me.Texto = texto
    End Sub
    Public ReadOnly Property EsTexto As Boolean
        Get
            Return Tipo IsNot Nothing AndAlso Tipo.EsTexto
        End Get
    End Property
    Public ReadOnly Property EsNumero As Boolean
        Get
            Return Tipo IsNot Nothing AndAlso Tipo.EsNumero
        End Get
    End Property
    Public ReadOnly Property EsFecha As Boolean
        Get
            Return Tipo IsNot Nothing AndAlso Tipo.EsFecha
        End Get
    End Property
End Class

' A table, table variable or derived table in a FROM clause.
Public Class Fuente
    Public [Alias] As String
    Public Tabla As String
    Public Columnas As List(Of Columna)
    Public Sub New([alias] As String, tabla As String, columnas As List(Of Columna))
        Me.Alias = [alias] : Me.Tabla = tabla : Me.Columnas = columnas
    End Sub
End Class

Public Class Ambito
    Public Fuentes As New List(Of Fuente)
    Public Padre As Ambito
    Public Salida As Dictionary(Of String, String) ' select-list names -> SQLite alias, for ORDER BY
    Public Sub New(padre As Ambito)
        Me.Padre = padre
    End Sub
End Class

' A translated statement or query: SQLite text, the variables it reads, its columns.
Public Class Sentencia
    Public Sql As String
    Public Variables As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
    Public Columnas As New List(Of Columna)
    Public Asignaciones As New List(Of SelectSetVariable) ' SELECT @v = ...
End Class

Public Class Traductor
    Private ReadOnly ctx As Contexto
    Private s As Sentencia

    Public Sub New(ctx As Contexto)
        Me.ctx = ctx
    End Sub

    Public Shared Function Q(nombre As String) As String
        Return """" & nombre.Replace("""", """""") & """"
    End Function

    Public Shared Function Cadena(v As String) As String
        Return "'" & v.Replace("'", "''") & "'"
    End Function

    Private Shared Function NoSoportado(f As TSqlFragment) As ErrorSql
        Dim texto = ""
        If f.ScriptTokenStream IsNot Nothing Then
            For i = f.FirstTokenIndex To Math.Min(f.LastTokenIndex, f.FirstTokenIndex + 20)
                texto &= f.ScriptTokenStream(i).Text
            Next
        End If
        Return New ErrorSql(40001, "The SQL Server stand-in does not support " & f.GetType().Name & ": " & texto)
    End Function

    ' ---- Entry points: each returns one SQLite statement ----

    Public Function Seleccion(qe As QueryExpression) As Sentencia
        s = New Sentencia
        Dim c = Consulta(qe, Nothing, False)
        s.Sql = c.Sql : s.Columnas = c.Columnas : s.Asignaciones = c.Asignaciones
        Return s
    End Function

    ' SELECT expr, or a CASE for a condition: what SET, IF and WHILE evaluate.
    Public Function Valor(e As ScalarExpression) As Sentencia
        s = New Sentencia
        Dim x = Escalar(e, New Ambito(Nothing))
        s.Sql = "SELECT " & x.Sql
        s.Columnas.Add(New Columna("", x.Tipo))
        Return s
    End Function

    Public Function Condicion(b As BooleanExpression) As Sentencia
        s = New Sentencia
        s.Sql = "SELECT CASE WHEN " & Condicion(b, New Ambito(Nothing)) & " THEN 1 ELSE 0 END"
        s.Columnas.Add(New Columna("", Tipo.Int))
        Return s
    End Function

    ''' <summary>
    ''' The TOP and OUTPUT clauses of an INSERT are not read here, and Actualizacion and Borrado do
    ''' not read them for UPDATE and DELETE either. They therefore have no effect, whereas SQL
    ''' Server limits or returns the affected rows.
    ''' </summary>
    Public Function Insercion(ins As InsertSpecification) As Sentencia
        s = New Sentencia
        Dim destino = FuenteDestino(ins.Target)
        Dim cols As List(Of Columna)
        If ins.Columns.Count = 0 Then
            cols = destino.Columnas
        Else
            cols = ins.Columns.Select(Function(c) BuscarEn(destino, Ultimo(c.MultiPartIdentifier))).ToList()
        End If
        Dim sql = "INSERT INTO " & Tabla(destino) & " (" & String.Join(", ", cols.Select(Function(c) Q(c.SqlNombre))) & ") "
        If TypeOf ins.InsertSource Is ValuesInsertSource Then
            Dim v = CType(ins.InsertSource, ValuesInsertSource)
            Dim filas As New List(Of String)
            For Each fila In v.RowValues
                ' A count mismatch in either direction raises error 110 with the "fewer columns"
                ' text. SQL Server raises 109 ("more columns in the INSERT statement than values")
                ' when the values are the fewer.
                If fila.ColumnValues.Count <> cols.Count Then
                    Throw New ErrorSql(110, "There are fewer columns in the INSERT statement than values specified in the VALUES clause.")
                End If
                Dim vals As New List(Of String)
                For i = 0 To cols.Count - 1
                    vals.Add(ConvertirA(Escalar(fila.ColumnValues(i), New Ambito(Nothing)), cols(i).Tipo))
                Next
                filas.Add("(" & String.Join(", ", vals) & ")")
            Next
            s.Sql = sql & "VALUES " & String.Join(", ", filas)
        ElseIf TypeOf ins.InsertSource Is SelectInsertSource Then
            Dim c = Consulta(CType(ins.InsertSource, SelectInsertSource).Select, Nothing, True)
            If c.Columnas.Count <> cols.Count Then
                Throw New ErrorSql(120, "The select list for the INSERT statement contains a different number of items than the insert list.")
            End If
            Dim vals As New List(Of String)
            For i = 0 To cols.Count - 1
                vals.Add(ConvertirA(New Expr(Q(c.Columnas(i).SqlNombre), c.Columnas(i).Tipo), cols(i).Tipo))
            Next
            s.Sql = sql & "SELECT " & String.Join(", ", vals) & " FROM (" & c.Sql & ")"
        Else
            Throw NoSoportado(ins.InsertSource)
        End If
        Return s
    End Function

    Public Function Actualizacion(u As UpdateSpecification) As Sentencia
        s = New Sentencia
        Dim amb As New Ambito(Nothing)
        Dim desde = ""
        Dim objetivo As Fuente = Nothing
        If u.FromClause IsNot Nothing Then
            desde = ClausulaFrom(u.FromClause, amb)
            objetivo = BuscarObjetivo(amb, u.Target)
        End If
        Dim destino = If(objetivo Is Nothing, FuenteDestino(u.Target), New Fuente(objetivo.Tabla, objetivo.Tabla, objetivo.Columnas))
        If objetivo Is Nothing Then
            objetivo = destino
            If desde = "" Then
                amb.Fuentes.Add(destino)
            Else
                amb.Fuentes.Insert(0, destino)
                desde = Tabla(destino) & ", " & desde
            End If
        End If
        Dim asignaciones As New List(Of Tuple(Of Columna, String))
        For Each sc In u.SetClauses
            Dim a = TryCast(sc, AssignmentSetClause)
            ' A SET clause that assigns a variable, alone or together with a column (SET @v = col
            ' = expr), raises NoSoportado here, while SQL Server accepts both forms in UPDATE.
            If a Is Nothing OrElse a.Column Is Nothing OrElse a.Variable IsNot Nothing Then Throw NoSoportado(sc)
            Dim col = BuscarEn(objetivo, Ultimo(a.Column.MultiPartIdentifier))
            Dim v = Escalar(a.NewValue, amb)
            asignaciones.Add(Tuple.Create(col, ConvertirA(v, col.Tipo)))
        Next
        Dim donde = If(u.WhereClause IsNot Nothing, Condicion(u.WhereClause.SearchCondition, amb), Nothing)
        If desde = "" Then
            s.Sql = "UPDATE " & Tabla(destino) & " SET " &
                String.Join(", ", asignaciones.Select(Function(a) Q(a.Item1.SqlNombre) & " = " & a.Item2)) &
                If(donde Is Nothing, "", " WHERE " & donde)
        Else
            ' UPDATE ... FROM: the joined rows are computed first, then matched to the target by rowid.
            Dim i = 0
            Dim sub1 = "SELECT " & Q(objetivo.Alias) & ".rowid AS r__" &
                String.Concat(asignaciones.Select(Function(a)
                                                      i += 1
                                                      Return ", " & a.Item2 & " AS v__" & i
                                                  End Function)) &
                " FROM " & desde & If(donde Is Nothing, "", " WHERE " & donde)
            i = 0
            s.Sql = "UPDATE " & Tabla(destino) & " SET " &
                String.Join(", ", asignaciones.Select(Function(a)
                                                           i += 1
                                                           Return Q(a.Item1.SqlNombre) & " = s__.v__" & i
                                                       End Function)) &
                " FROM (" & sub1 & ") AS s__ WHERE " & Tabla(destino) & ".rowid = s__.r__"
        End If
        Return s
    End Function

    Public Function Borrado(d As DeleteSpecification) As Sentencia
        s = New Sentencia
        Dim amb As New Ambito(Nothing)
        If d.FromClause Is Nothing Then
            Dim destino = FuenteDestino(d.Target)
            amb.Fuentes.Add(destino)
            s.Sql = "DELETE FROM " & Tabla(destino) &
                If(d.WhereClause IsNot Nothing, " WHERE " & Condicion(d.WhereClause.SearchCondition, amb), "")
        Else
            Dim desde = ClausulaFrom(d.FromClause, amb)
            Dim objetivo = BuscarObjetivo(amb, d.Target)
            Dim destino = If(objetivo Is Nothing, FuenteDestino(d.Target), New Fuente(objetivo.Tabla, objetivo.Tabla, objetivo.Columnas))
            If objetivo Is Nothing Then
                objetivo = destino
                amb.Fuentes.Insert(0, destino)
                desde = Tabla(destino) & ", " & desde
            End If
            s.Sql = "DELETE FROM " & Tabla(destino) & " WHERE rowid IN (SELECT " & Q(objetivo.Alias) & ".rowid FROM " & desde &
                If(d.WhereClause IsNot Nothing, " WHERE " & Condicion(d.WhereClause.SearchCondition, amb), "") & ")"
        End If
        Return s
    End Function

    ' CREATE TABLE for a table or a table variable: the T-SQL type is kept as SQLite's declared type.
    Public Shared Function CrearTabla(nombre As String, def As TableDefinition, columnas As List(Of Columna)) As String
        Dim partes As New List(Of String)
        For Each c In def.ColumnDefinitions
            Dim t = Tipo.Leer(TextoTipo(c.DataType))
            columnas.Add(New Columna(c.ColumnIdentifier.Value, t))
            partes.Add(Q(c.ColumnIdentifier.Value) & " " & t.ToString() & If(t.EsTexto, " COLLATE CI", ""))
        Next
        Return "CREATE TABLE " & nombre & " (" & String.Join(", ", partes) & ")"
    End Function

    Public Shared Function TextoTipo(t As DataTypeReference) As String
        Dim n = t.Name.BaseIdentifier.Value
        Dim p = TryCast(t, ParameterizedDataTypeReference)
        If p IsNot Nothing AndAlso p.Parameters.Count > 0 Then
            n &= "(" & String.Join(",", p.Parameters.Select(Function(l) If(TypeOf l Is MaxLiteral, "MAX", l.Value))) & ")"
        End If
        Return n
    End Function

    Private Shared Function Ultimo(m As MultiPartIdentifier) As String
        Return m.Identifiers(m.Count - 1).Value
    End Function

    ' ---- Tables ----

    Private Function FuenteDestino(t As TableReference) As Fuente
        If TypeOf t Is NamedTableReference Then
            Dim n = CType(t, NamedTableReference)
            Return New Fuente(n.SchemaObject.BaseIdentifier.Value, n.SchemaObject.BaseIdentifier.Value, Motor.Columnas(n.SchemaObject.BaseIdentifier.Value))
        End If
        If TypeOf t Is VariableTableReference Then
            Dim tv = ctx.TablaVariable(CType(t, VariableTableReference).Variable.Name)
            Return New Fuente(tv.Alias, "temp." & tv.Alias, tv.Columnas)
        End If
        Throw NoSoportado(t)
    End Function

    Private Shared Function Tabla(f As Fuente) As String
        If f.Tabla.StartsWith("temp.") Then Return "temp." & Q(f.Tabla.Substring(5))
        Return Q(f.Tabla)
    End Function

    ' The target of UPDATE/DELETE ... FROM among the FROM clause's tables: by alias, then by name.
    Private Function BuscarObjetivo(amb As Ambito, t As TableReference) As Fuente
        Dim nombre As String, tabla As String
        If TypeOf t Is NamedTableReference Then
            nombre = CType(t, NamedTableReference).SchemaObject.BaseIdentifier.Value : tabla = nombre
        ElseIf TypeOf t Is VariableTableReference Then
            nombre = ctx.TablaVariable(CType(t, VariableTableReference).Variable.Name).Alias : tabla = "temp." & nombre
        Else
            Throw NoSoportado(t)
        End If
        For Each f In amb.Fuentes
            If f.Tabla IsNot Nothing AndAlso String.Equals(f.Alias, nombre, StringComparison.OrdinalIgnoreCase) Then Return f
        Next
        For Each f In amb.Fuentes
            If String.Equals(f.Tabla, tabla, StringComparison.OrdinalIgnoreCase) Then Return f
        Next
        Return Nothing
    End Function

    Private Function ClausulaFrom(f As FromClause, amb As Ambito) As String
        Return String.Join(", ", f.TableReferences.Select(Function(t) TablaRef(t, amb)))
    End Function

    Private Function TablaRef(t As TableReference, amb As Ambito) As String
        If TypeOf t Is NamedTableReference Then
            Dim n = CType(t, NamedTableReference)
            Dim nombre = n.SchemaObject.BaseIdentifier.Value
            Dim [alias] = If(n.Alias?.Value, nombre)
            amb.Fuentes.Add(New Fuente([alias], nombre, Motor.Columnas(nombre)))
            Return Q(nombre) & " AS " & Q([alias])
        ElseIf TypeOf t Is VariableTableReference Then
            Dim v = CType(t, VariableTableReference)
            Dim tv = ctx.TablaVariable(v.Variable.Name)
            Dim [alias] = If(v.Alias?.Value, tv.Alias)
            amb.Fuentes.Add(New Fuente([alias], "temp." & tv.Alias, tv.Columnas))
            Return "temp." & Q(tv.Alias) & " AS " & Q([alias])
        ElseIf TypeOf t Is QualifiedJoin Then
            Dim j = CType(t, QualifiedJoin)
            Dim i = TablaRef(j.FirstTableReference, amb)
            Dim d = TablaRef(j.SecondTableReference, amb)
            ' Only LEFT OUTER is told apart, so RIGHT OUTER and FULL OUTER joins come out as INNER
            ' JOIN. This drops the unmatched rows that SQL Server keeps.
            Return i & If(j.QualifiedJoinType = QualifiedJoinType.LeftOuter, " LEFT JOIN ", " INNER JOIN ") & d & " ON " & Condicion(j.SearchCondition, amb)
        ElseIf TypeOf t Is QueryDerivedTable Then
            Dim d = CType(t, QueryDerivedTable)
            Dim c = Consulta(d.QueryExpression, amb.Padre, False)
            amb.Fuentes.Add(New Fuente(d.Alias.Value, Nothing, c.Columnas))
            Return "(" & c.Sql & ") AS " & Q(d.Alias.Value)
        End If
        Throw NoSoportado(t)
    End Function

    Private Function BuscarEn(f As Fuente, columna As String) As Columna
        For Each c In f.Columnas
            If String.Equals(c.Nombre, columna, StringComparison.OrdinalIgnoreCase) Then Return c
        Next
        Throw New ErrorSql(207, "Invalid column name '" & columna & "'.")
    End Function

    ' ---- Queries ----

    Private Function Consulta(qe As QueryExpression, padre As Ambito, posicional As Boolean) As Sentencia
        Dim r As Sentencia
        Dim amb As Ambito = Nothing
        If TypeOf qe Is QuerySpecification Then
            r = Especificacion(CType(qe, QuerySpecification), padre, posicional, amb)
        ElseIf TypeOf qe Is BinaryQueryExpression Then
            Dim b = CType(qe, BinaryQueryExpression)
            Dim i = Miembro(b.FirstQueryExpression, padre, posicional)
            Dim d = Miembro(b.SecondQueryExpression, padre, posicional)
            ' The kind of BinaryQueryExpression is not read, so EXCEPT and INTERSECT are also
            ' emitted as UNION, unlike SQL Server.
            r = New Sentencia With {.Sql = i.Sql & " UNION" & If(b.All, " ALL ", " ") & d.Sql}
            For k = 0 To i.Columnas.Count - 1
                r.Columnas.Add(New Columna(i.Columnas(k).Nombre, Tipo.Mayor(i.Columnas(k).Tipo, If(k < d.Columnas.Count, d.Columnas(k).Tipo, Nothing)), i.Columnas(k).SqlNombre))
            Next
        Else
            Throw NoSoportado(qe)
        End If
        If qe.OrderByClause IsNot Nothing Then
            Dim partes As New List(Of String)
            For Each o In qe.OrderByClause.OrderByElements
                Dim x As Expr = Nothing
                Dim c = TryCast(o.Expression, ColumnReferenceExpression)
                If c IsNot Nothing AndAlso c.MultiPartIdentifier IsNot Nothing Then
                    Dim nombre = Ultimo(c.MultiPartIdentifier)
                    Dim col = r.Columnas.FirstOrDefault(Function(k) String.Equals(k.Nombre, nombre, StringComparison.OrdinalIgnoreCase))
                    If col IsNot Nothing AndAlso (amb Is Nothing OrElse c.MultiPartIdentifier.Count = 1) Then x = New Expr(Q(col.SqlNombre), col.Tipo)
                End If
                If x Is Nothing Then
                    If amb Is Nothing Then
                        If TypeOf o.Expression Is IntegerLiteral Then
                            x = New Expr(CType(o.Expression, IntegerLiteral).Value, Nothing)
                        Else
                            Dim k = PosicionEnUnion(qe, o.Expression)
                            If k < 0 Then Throw NoSoportado(o)
                            x = New Expr(CStr(k + 1), Nothing)
                        End If
                    Else
                        x = Escalar(o.Expression, amb)
                    End If
                End If
                partes.Add(If(x.EsTexto, Colacion(x.Sql), x.Sql) & If(o.SortOrder = SortOrder.Descending, " DESC", ""))
            Next
            r.Sql &= " ORDER BY " & String.Join(", ", partes)
        End If
        ' An OFFSET ... FETCH clause of the query is not read, so it neither skips nor caps rows
        ' as it does in SQL Server.
        If TypeOf qe Is QuerySpecification AndAlso CType(qe, QuerySpecification).TopRowFilter IsNot Nothing Then
            Dim t = CType(qe, QuerySpecification).TopRowFilter
            ' TOP ... PERCENT raises NoSoportado here, though SQL Server supports it.
            If t.Percent Then Throw NoSoportado(t)
            ' WITH TIES is not read, so rows tied with the last one past the limit are left out,
            ' where SQL Server returns them.
            r.Sql &= " LIMIT " & Escalar(t.Expression, amb).Sql
        End If
        Return r
    End Function

    ' An ORDER BY expression of a UNION that repeats an item of the first query's select list (as
    ' SQL Server allows): that item's position, -1 when none.
    Private Shared Function PosicionEnUnion(qe As QueryExpression, e As ScalarExpression) As Integer
        While TypeOf qe Is BinaryQueryExpression
            qe = CType(qe, BinaryQueryExpression).FirstQueryExpression
        End While
        Dim qs = TryCast(qe, QuerySpecification)
        If qs Is Nothing Then Return -1
        Dim texto = Function(f As TSqlFragment) String.Concat(Enumerable.Range(f.FirstTokenIndex, f.LastTokenIndex - f.FirstTokenIndex + 1).
            Where(Function(i) f.ScriptTokenStream(i).TokenType <> TSqlTokenType.WhiteSpace).Select(Function(i) f.ScriptTokenStream(i).Text.ToUpperInvariant()))
        For k = 0 To qs.SelectElements.Count - 1
            Dim s = TryCast(qs.SelectElements(k), SelectScalarExpression)
            If s IsNot Nothing AndAlso texto(s.Expression) = texto(e) Then Return k
        Next
        Return -1
    End Function

    ' A member of UNION: SQLite takes no ORDER BY or LIMIT inside one, so such a member is wrapped.
    Private Function Miembro(qe As QueryExpression, padre As Ambito, posicional As Boolean) As Sentencia
        Dim r = Consulta(qe, padre, posicional)
        Dim qs = TryCast(qe, QuerySpecification)
        If qe.OrderByClause IsNot Nothing OrElse (qs IsNot Nothing AndAlso qs.TopRowFilter IsNot Nothing) Then r.Sql = "SELECT * FROM (" & r.Sql & ")"
        Return r
    End Function

    Private Function Especificacion(qe As QuerySpecification, padre As Ambito, posicional As Boolean, ByRef amb As Ambito) As Sentencia
        Dim r As New Sentencia
        amb = New Ambito(padre)
        Dim desde = If(qe.FromClause IsNot Nothing, " FROM " & ClausulaFrom(qe.FromClause, amb), "")
        Dim cols As New List(Of String)
        amb.Salida = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        For Each el In qe.SelectElements
            If TypeOf el Is SelectStarExpression Then
                Dim calificador = CType(el, SelectStarExpression).Qualifier
                For Each f In amb.Fuentes
                    If calificador IsNot Nothing AndAlso Not String.Equals(f.Alias, Ultimo(calificador), StringComparison.OrdinalIgnoreCase) Then Continue For
                    For Each c In f.Columnas
                        Agregar(r, cols, c.Nombre, New Expr(Q(f.Alias) & "." & Q(c.SqlNombre), c.Tipo), posicional)
                    Next
                Next
            ElseIf TypeOf el Is SelectScalarExpression Then
                Dim e = CType(el, SelectScalarExpression)
                Dim x = Escalar(e.Expression, amb)
                Dim nombre = ""
                If e.ColumnName IsNot Nothing Then
                    nombre = e.ColumnName.Value
                ElseIf TypeOf e.Expression Is ColumnReferenceExpression AndAlso CType(e.Expression, ColumnReferenceExpression).MultiPartIdentifier IsNot Nothing Then
                    nombre = Ultimo(CType(e.Expression, ColumnReferenceExpression).MultiPartIdentifier)
                End If
                Agregar(r, cols, nombre, x, posicional)
            ElseIf TypeOf el Is SelectSetVariable Then
                Dim v = CType(el, SelectSetVariable)
                Dim x = Escalar(v.Expression, amb)
                r.Asignaciones.Add(v)
                Agregar(r, cols, "", x, True)
            Else
                Throw NoSoportado(el)
            End If
        Next
        For Each c In r.Columnas
            If c.Nombre <> "" AndAlso Not amb.Salida.ContainsKey(c.Nombre) Then amb.Salida(c.Nombre) = c.SqlNombre
        Next
        Dim sql = "SELECT " & If(qe.UniqueRowFilter = UniqueRowFilter.Distinct, "DISTINCT ", "") & String.Join(", ", cols) & desde
        If qe.WhereClause IsNot Nothing Then sql &= " WHERE " & Condicion(qe.WhereClause.SearchCondition, amb)
        ' The HAVING clause is never read, so every group is returned unfiltered, where SQL Server
        ' would drop the groups that fail it.
        If qe.GroupByClause IsNot Nothing Then
            Dim g As New List(Of String)
            For Each e In qe.GroupByClause.GroupingSpecifications
                Dim eg = TryCast(e, ExpressionGroupingSpecification)
                ' Only plain expressions are grouped. ROLLUP, CUBE and GROUPING SETS raise
                ' NoSoportado, though SQL Server supports them.
                If eg Is Nothing Then Throw NoSoportado(e)
                Dim x = Escalar(eg.Expression, amb)
                g.Add(If(x.EsTexto, Colacion(x.Sql), x.Sql))
            Next
            sql &= " GROUP BY " & String.Join(", ", g)
        End If
        r.Sql = sql
        Return r
    End Function

    Private Shared Sub Agregar(r As Sentencia, cols As List(Of String), nombre As String, x As Expr, posicional As Boolean)
        Dim sqlNombre = If(posicional OrElse nombre = "", "c" & (r.Columnas.Count + 1), nombre)
        cols.Add(x.Sql & " AS " & Q(sqlNombre))
        r.Columnas.Add(New Columna(nombre, x.Tipo, sqlNombre))
    End Sub

    ' ---- Scalar expressions ----

    Private Function Variable(nombre As String) As Expr
        Dim v = ctx.Variable(nombre)
        s.Variables.Add(v.Nombre)
        Return New Expr(v.Nombre, v.Tipo)
    End Function

    Private Function Escalar(e As ScalarExpression, amb As Ambito) As Expr
        If TypeOf e Is IntegerLiteral Then
            Dim v = CType(e, IntegerLiteral).Value
            Return New Expr(v, If(v.Length > 9 AndAlso Decimal.Parse(v) > Integer.MaxValue, New Tipo("NUMERIC", v.Length, 0), Tipo.Int))
        ElseIf TypeOf e Is NumericLiteral Then
            Dim v = CType(e, NumericLiteral).Value
            Dim partes = v.Split("."c)
            Dim escala = If(partes.Length > 1, partes(1).Length, 0)
            Return New Expr(v, New Tipo("NUMERIC", Math.Max(1, partes(0).TrimStart("0"c).Length) + escala, escala))
        ElseIf TypeOf e Is StringLiteral Then
            Dim v = CType(e, StringLiteral).Value
            ' The N prefix of a national literal is not read, so N'...' is typed VARCHAR rather
            ' than NVARCHAR as in SQL Server.
            Return New Expr(Cadena(v), New Tipo("VARCHAR", , , Math.Max(1, v.Length)), v)
        ElseIf TypeOf e Is NullLiteral Then
            Return New Expr("NULL", Nothing)
        ElseIf TypeOf e Is VariableReference Then
            Return Variable(CType(e, VariableReference).Name)
        ElseIf TypeOf e Is GlobalVariableExpression Then
            ' @@FETCH_STATUS is the only global variable handled. Others such as @@ROWCOUNT or
            ' @@IDENTITY raise NoSoportado, though SQL Server defines them.
            If Not CType(e, GlobalVariableExpression).Name.Equals("@@FETCH_STATUS", StringComparison.OrdinalIgnoreCase) Then Throw NoSoportado(e)
            s.Variables.Add("@G_FETCH_STATUS")
            Return New Expr("@G_FETCH_STATUS", Tipo.Int)
        ElseIf TypeOf e Is ColumnReferenceExpression Then
            Return ColumnaRef(CType(e, ColumnReferenceExpression), amb)
        ElseIf TypeOf e Is ParenthesisExpression Then
            Dim x = Escalar(CType(e, ParenthesisExpression).Expression, amb)
            Return New Expr("(" & x.Sql & ")", x.Tipo, x.Texto)
        ElseIf TypeOf e Is UnaryExpression Then
            Dim x = Escalar(CType(e, UnaryExpression).Expression, amb)
            ' The kind of unary operator is not read, so unary plus and bitwise NOT (~) are also
            ' emitted as negation, unlike SQL Server.
            Return New Expr("(-" & Num(x) & ")", If(x.EsTexto, Tipo.Float, x.Tipo))
        ElseIf TypeOf e Is BinaryExpression Then
            Dim b = CType(e, BinaryExpression)
            Return Binaria(b.BinaryExpressionType, Escalar(b.FirstExpression, amb), Escalar(b.SecondExpression, amb))
        ElseIf TypeOf e Is FunctionCall Then
            Dim r = Funcion(CType(e, FunctionCall), amb)
            ' An aggregate of outer columns only is the outer query's (T-SQL); SQLite takes it there
            ' when it stands alone in a subquery of its own.
            If AgregadoExterno(CType(e, FunctionCall), amb) Then Return New Expr("(SELECT " & r.Sql & ")", r.Tipo)
            Return r
        ElseIf TypeOf e Is LeftFunctionCall Then
            Dim p = CType(e, LeftFunctionCall).Parameters
            Return New Expr("t_left(" & Txt(Escalar(p(0), amb)) & ", " & Escalar(p(1), amb).Sql & ")", Tipo.Texto)
        ElseIf TypeOf e Is RightFunctionCall Then
            Dim p = CType(e, RightFunctionCall).Parameters
            Return New Expr("t_right(" & Txt(Escalar(p(0), amb)) & ", " & Escalar(p(1), amb).Sql & ")", Tipo.Texto)
        ElseIf TypeOf e Is CastCall Then
            Dim c = CType(e, CastCall)
            Dim t = Tipo.Leer(TextoTipo(c.DataType), 30)
            Return New Expr(ConvertirA(Escalar(c.Parameter, amb), t, -1, True), t)
        ElseIf TypeOf e Is ConvertCall Then
            Dim c = CType(e, ConvertCall)
            Dim t = Tipo.Leer(TextoTipo(c.DataType), 30)
            Dim estilo = -1
            If c.Style IsNot Nothing Then
                If Not TypeOf c.Style Is IntegerLiteral Then Throw NoSoportado(c.Style)
                estilo = CInt(CType(c.Style, IntegerLiteral).Value)
            End If
            Return New Expr(ConvertirA(Escalar(c.Parameter, amb), t, estilo, True), t)
        ElseIf TypeOf e Is SearchedCaseExpression Then
            Dim c = CType(e, SearchedCaseExpression)
            Dim sql = "CASE"
            Dim t As Tipo = Nothing
            For Each w In c.WhenClauses
                Dim x = Escalar(w.ThenExpression, amb)
                sql &= " WHEN " & Condicion(w.WhenExpression, amb) & " THEN " & x.Sql
                t = Tipo.Mayor(t, x.Tipo)
            Next
            If c.ElseExpression IsNot Nothing Then
                Dim x = Escalar(c.ElseExpression, amb)
                sql &= " ELSE " & x.Sql
                t = Tipo.Mayor(t, x.Tipo)
            End If
            Return New Expr(sql & " END", t)
        ElseIf TypeOf e Is SimpleCaseExpression Then
            Dim c = CType(e, SimpleCaseExpression)
            Dim entrada = Escalar(c.InputExpression, amb)
            Dim sql = "CASE"
            Dim t As Tipo = Nothing
            For Each w In c.WhenClauses
                Dim x = Escalar(w.ThenExpression, amb)
                sql &= " WHEN " & Comparacion(entrada, "=", Escalar(w.WhenExpression, amb)) & " THEN " & x.Sql
                t = Tipo.Mayor(t, x.Tipo)
            Next
            If c.ElseExpression IsNot Nothing Then
                Dim x = Escalar(c.ElseExpression, amb)
                sql &= " ELSE " & x.Sql
                t = Tipo.Mayor(t, x.Tipo)
            End If
            Return New Expr(sql & " END", t)
        ElseIf TypeOf e Is ScalarSubquery Then
            Dim c = Consulta(CType(e, ScalarSubquery).QueryExpression, amb, False)
            ' A scalar subquery that yields several rows gives SQLite's first-row value here,
            ' where SQL Server raises error 512.
            Return New Expr("(" & c.Sql & ")", If(c.Columnas.Count > 0, c.Columnas(0).Tipo, Nothing))
        End If
        Throw NoSoportado(e)
    End Function

    Private Function ColumnaRef(c As ColumnReferenceExpression, amb As Ambito) As Expr
        If c.ColumnType <> ColumnType.Regular OrElse c.MultiPartIdentifier Is Nothing Then Throw NoSoportado(c)
        Dim ids = c.MultiPartIdentifier.Identifiers
        Dim nombre = ids(ids.Count - 1).Value
        Dim calificador = If(ids.Count > 1, ids(ids.Count - 2).Value, Nothing)
        Dim a = amb
        While a IsNot Nothing
            For Each f In a.Fuentes
                If calificador IsNot Nothing AndAlso Not String.Equals(f.Alias, calificador, StringComparison.OrdinalIgnoreCase) AndAlso
                   Not String.Equals(f.Tabla, calificador, StringComparison.OrdinalIgnoreCase) Then Continue For
                For Each col In f.Columnas
                    If String.Equals(col.Nombre, nombre, StringComparison.OrdinalIgnoreCase) Then
                        ' A bare name that two tables of the same FROM have is ambiguous, as in SQL Server.
                        If calificador Is Nothing AndAlso a.Fuentes.Any(Function(o) o IsNot f AndAlso o.Columnas.Any(Function(k) String.Equals(k.Nombre, nombre, StringComparison.OrdinalIgnoreCase))) Then
                            Throw New ErrorSql(209, "Ambiguous column name '" & nombre & "'.")
                        End If
                        Return New Expr(Q(f.Alias) & "." & Q(col.SqlNombre), col.Tipo)
                    End If
                Next
            Next
            a = a.Padre
        End While
        If calificador Is Nothing AndAlso amb IsNot Nothing AndAlso amb.Salida IsNot Nothing AndAlso amb.Salida.ContainsKey(nombre) Then
            Return New Expr(Q(amb.Salida(nombre)), Nothing)
        End If
        If calificador IsNot Nothing Then
            Throw New ErrorSql(4104, "The multi-part identifier """ & String.Join(".", ids.Select(Function(i) i.Value)) & """ could not be bound.")
        End If
        Throw New ErrorSql(207, "Invalid column name '" & nombre & "'.")
    End Function

    Private Class Referencias
        Inherits TSqlFragmentVisitor
        Public Lista As New List(Of ColumnReferenceExpression)
        Public Overrides Sub Visit(c As ColumnReferenceExpression)
            Lista.Add(c)
        End Sub
    End Class

    Private Shared Function AgregadoExterno(f As FunctionCall, amb As Ambito) As Boolean
        If amb.Padre Is Nothing OrElse Not {"SUM", "MAX", "MIN", "COUNT"}.Contains(f.FunctionName.Value.ToUpperInvariant()) Then Return False
        Dim v As New Referencias
        For Each p In f.Parameters : p.Accept(v) : Next
        Return v.Lista.Count > 0 AndAlso v.Lista.All(Function(c) c.MultiPartIdentifier IsNot Nothing AndAlso Not amb.Fuentes.Any(
            Function(k) (c.MultiPartIdentifier.Count = 1 OrElse {k.Alias, k.Tabla}.Contains(c.MultiPartIdentifier(c.MultiPartIdentifier.Count - 2).Value, StringComparer.OrdinalIgnoreCase)) AndAlso
                        k.Columnas.Any(Function(col) String.Equals(col.Nombre, Ultimo(c.MultiPartIdentifier), StringComparison.OrdinalIgnoreCase))))
    End Function

    ' A number from an expression that may be text: T-SQL converts text to the number's type.
    Private Function Num(x As Expr) As String
        If x.EsTexto Then
            If x.Texto IsNot Nothing Then
                Dim v = ANumero(x.Texto)
                Return Convert.ToString(v, Inv)
            End If
            Return "t_num(" & x.Sql & ")"
        End If
        Return x.Sql
    End Function

    ' Text from an expression that may be a number or a date, as T-SQL converts it.
    Private Function Txt(x As Expr) As String
        If x.Tipo Is Nothing OrElse x.EsTexto Then Return x.Sql
        Return ConvertirA(x, New Tipo("VARCHAR", , , 8000))
    End Function

    Private Function Binaria(op As BinaryExpressionType, x As Expr, y As Expr) As Expr
        ' Text against a number takes the number's type (T-SQL's data type precedence).
        If x.EsTexto AndAlso y.EsNumero Then x = New Expr(Num(x), y.Tipo)
        If y.EsTexto AndAlso x.EsNumero Then y = New Expr(Num(y), x.Tipo)
        Select Case op
            Case BinaryExpressionType.Add
                If (x.EsTexto AndAlso (y.EsTexto OrElse y.Tipo Is Nothing)) OrElse (y.EsTexto AndAlso x.Tipo Is Nothing) Then
                    Dim largo = If(x.Tipo Is Nothing OrElse y.Tipo Is Nothing OrElse x.Tipo.Largo < 0 OrElse y.Tipo.Largo < 0, 8000, Math.Min(8000, x.Tipo.Largo + y.Tipo.Largo))
                    Return New Expr("(" & x.Sql & " || " & y.Sql & ")", New Tipo("VARCHAR", , , largo))
                End If
                Return New Expr("(" & Num(x) & " + " & Num(y) & ")", Tipo.Aritmetica("+", Numerico(x), Numerico(y)))
            Case BinaryExpressionType.Subtract
                Return New Expr("(" & Num(x) & " - " & Num(y) & ")", Tipo.Aritmetica("-", Numerico(x), Numerico(y)))
            Case BinaryExpressionType.Multiply
                Return New Expr("(" & Num(x) & " * " & Num(y) & ")", Tipo.Aritmetica("*", Numerico(x), Numerico(y)))
            Case BinaryExpressionType.Divide
                Dim t = Tipo.Aritmetica("/", Numerico(x), Numerico(y))
                Return New Expr("t_div(" & Num(x) & ", " & Num(y) & ", " & If(t IsNot Nothing AndAlso t.EsEntero, 1, 0) & ")", t)
            Case BinaryExpressionType.Modulo
                Return New Expr("(" & Num(x) & " % " & Num(y) & ")", Tipo.Aritmetica("%", Numerico(x), Numerico(y)))
        End Select
        ' The bitwise operators &, | and ^ reach this line and raise error 40001, though SQL
        ' Server supports them on integers.
        Throw New ErrorSql(40001, "The SQL Server stand-in does not support the operator " & op.ToString())
    End Function

    Private Shared Function Numerico(x As Expr) As Tipo
        If x.EsTexto Then Return If(x.Texto IsNot Nothing AndAlso Not x.Texto.Contains("."), Tipo.Int, Tipo.Float)
        Return x.Tipo
    End Function

    ' Converts an expression to a type where T-SQL would (assignment, INSERT, CAST, CONVERT).
    Private Function ConvertirA(x As Expr, t As Tipo, Optional estilo As Integer = -1, Optional explicito As Boolean = False) As String
        If t Is Nothing OrElse x.Sql = "NULL" Then Return x.Sql
        If x.Texto IsNot Nothing AndAlso t.EsFecha Then
            Try
                Return Cadena(Iso(CDate(Convertir(x.Texto, t, Nothing, estilo))))
            Catch ex As ErrorSql
            End Try
        End If
        If x.Tipo Is Nothing Then Return x.Sql
        If Not explicito AndAlso Compatible(x.Tipo, t) Then Return x.Sql
        If explicito AndAlso x.Tipo.ToString() = t.ToString() Then Return x.Sql
        Dim c = "t_conv(" & x.Sql & ", '" & x.Tipo.ToString() & "', '" & t.ToString() & "', " & estilo & ")"
        ' An empty blob a function returns reaches SQLite as NULL: zeroblob(0) puts it back.
        If t.Nombre = "VARBINARY" Then c = "coalesce(" & c & ", CASE WHEN " & x.Sql & " IS NOT NULL THEN zeroblob(0) END)"
        Return c
    End Function

    Private Shared Function Compatible(de As Tipo, a As Tipo) As Boolean
        If a.EsEntero Then Return de.EsEntero
        If a.Nombre = "NUMERIC" Then Return de.EsEntero OrElse (de.Nombre = "NUMERIC" AndAlso de.Escala <= a.Escala)
        If a.Nombre = "FLOAT" Then Return de.EsNumero
        If a.Nombre = "VARCHAR" Then Return de.EsTexto
        If a.Nombre = "CHAR" Then Return de.Nombre = "CHAR"
        If a.Nombre = "DATETIME" Then Return de.EsFecha
        Return de.Nombre = a.Nombre
    End Function

    Private Function Funcion(f As FunctionCall, amb As Ambito) As Expr
        Dim nombre = f.FunctionName.Value.ToUpperInvariant()
        Dim args = f.Parameters
        If f.CallTarget IsNot Nothing OrElse Motor.Funciones.ContainsKey(nombre) Then
            Dim fn As FuncionUsuario = Nothing
            If Not Motor.Funciones.TryGetValue(nombre, fn) Then
                Throw New ErrorSql(4121, "Cannot find either column ""dbo"" or the user-defined function or aggregate ""dbo." & f.FunctionName.Value & """, or the name is ambiguous.")
            End If
            If args.Count <> fn.Parametros.Count Then
                Throw New ErrorSql(313, "An insufficient number of arguments were supplied for the procedure or function dbo." & f.FunctionName.Value & ".")
            End If
            Dim xs As New List(Of String)
            For i = 0 To args.Count - 1
                xs.Add(ConvertirA(Escalar(args(i), amb), fn.Parametros(i).Tipo))
            Next
            Return New Expr("t_udf_" & nombre & "(" & String.Join(", ", xs) & ")", fn.Retorno)
        End If
        Dim x = If(args.Count > 0 AndAlso Not (TypeOf args(0) Is ColumnReferenceExpression AndAlso CType(args(0), ColumnReferenceExpression).ColumnType = ColumnType.Wildcard) AndAlso
                   nombre <> "DATENAME", Escalar(args(0), amb), Nothing)
        Dim distinto = If(f.UniqueRowFilter = UniqueRowFilter.Distinct, "DISTINCT ", "")
        Select Case nombre
            Case "ISNULL"
                Dim y = Escalar(args(1), amb)
                Return New Expr("ifnull(" & x.Sql & ", " & ConvertirA(y, x.Tipo) & ")", If(x.Tipo, y.Tipo))
            Case "GETDATE"
                Return New Expr("t_getdate()", Tipo.Fecha)
            Case "YEAR", "MONTH"
                Return New Expr("t_datepart('" & nombre & "', " & x.Sql & ")", Tipo.Int)
            Case "DATENAME"
                Return New Expr("t_datename('" & Parte(args(0)) & "', " & Escalar(args(1), amb).Sql & ")", New Tipo("VARCHAR", , , 30))
            Case "SUM"
                ' A text argument is summed as FLOAT here, where SQL Server rejects SUM over a
                ' character type with an operand type error.
                Dim t = If(x.Tipo Is Nothing OrElse x.EsTexto, Tipo.Float, x.Tipo)
                If t.Nombre = "NUMERIC" Then t = New Tipo("NUMERIC", 38, t.Escala)
                If t.EsEntero AndAlso t.Nombre <> "BIGINT" Then t = Tipo.Int
                Return New Expr("sum(" & distinto & Num(x) & ")", t)
            Case "MAX", "MIN"
                Return New Expr(nombre.ToLowerInvariant() & "(" & distinto & If(x.EsTexto, Colacion(x.Sql), x.Sql) & ")", x.Tipo)
            Case "COUNT"
                Return New Expr("count(" & If(x Is Nothing, "*", distinto & x.Sql) & ")", Tipo.Int)
            Case "ROUND"
                Dim t = If(x.EsTexto OrElse x.Tipo Is Nothing, Tipo.Float, x.Tipo)
                Return New Expr("t_round(" & Num(x) & ", " & Escalar(args(1), amb).Sql & If(args.Count > 2, ", " & Escalar(args(2), amb).Sql, ", 0") & ")", t)
            Case "ABS"
                Return New Expr("abs(" & Num(x) & ")", If(x.EsTexto, Tipo.Float, x.Tipo))
            Case "LEN"
                Return New Expr("t_len(" & Txt(x) & ")", Tipo.Int)
            Case "LTRIM", "RTRIM"
                Return New Expr(nombre.ToLowerInvariant() & "(" & Txt(x) & ", ' ')", New Tipo("VARCHAR", , , If(x.EsTexto AndAlso x.Tipo.Largo <> 0, x.Tipo.Largo, 8000)))
            Case "UPPER"
                Return New Expr("t_upper(" & Txt(x) & ")", If(x.EsTexto, x.Tipo, Tipo.Texto))
            Case "SUBSTRING"
                Return New Expr("t_substring(" & Txt(x) & ", " & Num(Escalar(args(1), amb)) & ", " & Num(Escalar(args(2), amb)) & ")", If(x.EsTexto, x.Tipo, Tipo.Texto))
            Case "CHARINDEX"
                Return New Expr("t_charindex(" & Txt(x) & ", " & Txt(Escalar(args(1), amb)) & If(args.Count > 2, ", " & Num(Escalar(args(2), amb)), ", 1") & ")", Tipo.Int)
            Case "REPLICATE"
                Return New Expr("t_replicate(" & Txt(x) & ", " & Num(Escalar(args(1), amb)) & ")", Tipo.Texto)
            Case "STR"
                Return New Expr("t_str(" & Num(x) & If(args.Count > 1, ", " & Num(Escalar(args(1), amb)), ", 10") & If(args.Count > 2, ", " & Num(Escalar(args(2), amb)), ", 0") & ")", Tipo.Texto)
            Case "ISNUMERIC"
                Return New Expr("t_isnumeric(" & x.Sql & ")", Tipo.Int)
        End Select
        ' Built-in functions outside this list, such as LOWER, AVG or DATEADD, give error 195
        ' here, though SQL Server has them.
        Throw New ErrorSql(195, "'" & f.FunctionName.Value & "' is not a recognized built-in function name.")
    End Function

    ' The date part named as the first argument of DATENAME (MONTH, mm, m).
    Private Shared Function Parte(e As ScalarExpression) As String
        Dim n = If(TypeOf e Is StringLiteral, CType(e, StringLiteral).Value, e.ScriptTokenStream(e.FirstTokenIndex).Text).ToUpperInvariant()
        ' Only the month part is accepted. Any other datepart, valid for DATENAME in SQL Server,
        ' raises error 155 here.
        If {"MONTH", "MM", "M"}.Contains(n) Then Return "MONTH"
        Throw New ErrorSql(155, "'" & n & "' is not a recognized datepart option.")
    End Function

    ' ---- Conditions ----

    Private Function Condicion(b As BooleanExpression, amb As Ambito) As String
        If TypeOf b Is BooleanComparisonExpression Then
            Dim c = CType(b, BooleanComparisonExpression)
            Dim op As String
            Select Case c.ComparisonType
                Case BooleanComparisonType.Equals : op = "="
                Case BooleanComparisonType.GreaterThan : op = ">"
                Case BooleanComparisonType.LessThan : op = "<"
                Case BooleanComparisonType.GreaterThanOrEqualTo : op = ">="
                Case BooleanComparisonType.LessThanOrEqualTo : op = "<="
                Case BooleanComparisonType.NotEqualToBrackets : op = "<>"
                ' The !=, !< and !> comparison forms fall through to NoSoportado, though SQL
                ' Server accepts them.
                Case Else : Throw NoSoportado(b)
            End Select
            Return Comparacion(Escalar(c.FirstExpression, amb), op, Escalar(c.SecondExpression, amb))
        ElseIf TypeOf b Is BooleanBinaryExpression Then
            Dim c = CType(b, BooleanBinaryExpression)
            Return "(" & Condicion(c.FirstExpression, amb) & If(c.BinaryExpressionType = BooleanBinaryExpressionType.And, " AND ", " OR ") & Condicion(c.SecondExpression, amb) & ")"
        ElseIf TypeOf b Is BooleanNotExpression Then
            Return "NOT (" & Condicion(CType(b, BooleanNotExpression).Expression, amb) & ")"
        ElseIf TypeOf b Is BooleanParenthesisExpression Then
            Return "(" & Condicion(CType(b, BooleanParenthesisExpression).Expression, amb) & ")"
        ElseIf TypeOf b Is BooleanIsNullExpression Then
            Dim c = CType(b, BooleanIsNullExpression)
            Return Escalar(c.Expression, amb).Sql & If(c.IsNot, " IS NOT NULL", " IS NULL")
        ElseIf TypeOf b Is BooleanTernaryExpression Then
            Dim c = CType(b, BooleanTernaryExpression)
            Dim x = Escalar(c.FirstExpression, amb)
            ' The kind of ternary expression is not read, so NOT BETWEEN is translated as BETWEEN
            ' and selects the opposite rows to SQL Server.
            Return "(" & Comparacion(x, ">=", Escalar(c.SecondExpression, amb)) & " AND " & Comparacion(x, "<=", Escalar(c.ThirdExpression, amb)) & ")"
        ElseIf TypeOf b Is InPredicate Then
            Dim c = CType(b, InPredicate)
            Dim x = Escalar(c.Expression, amb)
            Dim lista As String
            If c.Subquery IsNot Nothing Then
                Dim sq = Consulta(c.Subquery.QueryExpression, amb, False)
                Dim t = If(sq.Columnas.Count > 0, sq.Columnas(0).Tipo, Nothing)
                lista = If(t IsNot Nothing AndAlso t.EsTexto AndAlso x.EsNumero, "SELECT t_num(" & Q(sq.Columnas(0).SqlNombre) & ") FROM (" & sq.Sql & ")", sq.Sql)
            Else
                lista = String.Join(", ", c.Values.Select(Function(v) Operandos(x, Escalar(v, amb)).Item2))
            End If
            Return If(x.EsTexto, Colacion(x.Sql), x.Sql) & If(c.NotDefined, " NOT IN (", " IN (") & lista & ")"
        ElseIf TypeOf b Is LikePredicate Then
            Dim c = CType(b, LikePredicate)
            ' The LIKE predicate's ESCAPE clause is not read, so escaped wildcards in the pattern
            ' still act as wildcards, unlike SQL Server.
            Return Txt(Escalar(c.FirstExpression, amb)) & If(c.NotDefined, " NOT LIKE ", " LIKE ") & Txt(Escalar(c.SecondExpression, amb))
        ElseIf TypeOf b Is ExistsPredicate Then
            Return "EXISTS (" & Consulta(CType(b, ExistsPredicate).Subquery.QueryExpression, amb, False).Sql & ")"
        End If
        Throw NoSoportado(b)
    End Function

    ' Text compared as SQL Server's default collation does: case-insensitive, trailing blanks ignored.
    Private Shared Function Colacion(sql As String) As String
        If System.Text.RegularExpressions.Regex.IsMatch(sql, "^(""[^""]*""\.)?""[^""]*""$") Then Return sql & " COLLATE CI"
        Return "(" & sql & ") COLLATE CI"
    End Function

    ' The two sides of a comparison, the text one converted where the other is a date or a number.
    Private Function Operandos(x As Expr, y As Expr) As Tuple(Of String, String)
        If x.EsFecha AndAlso y.EsTexto Then Return Tuple.Create(x.Sql, ConvertirA(y, x.Tipo))
        If y.EsFecha AndAlso x.EsTexto Then Return Tuple.Create(ConvertirA(x, y.Tipo), y.Sql)
        If x.EsNumero AndAlso y.EsTexto Then Return Tuple.Create(x.Sql, Num(y))
        If y.EsNumero AndAlso x.EsTexto Then Return Tuple.Create(Num(x), y.Sql)
        Return Tuple.Create(x.Sql, y.Sql)
    End Function

    Private Function Comparacion(x As Expr, op As String, y As Expr) As String
        Dim o = Operandos(x, y)
        Return o.Item1 & " " & op & " " & If(x.EsTexto AndAlso y.EsTexto, Colacion(o.Item2), o.Item2)
    End Function
End Class
