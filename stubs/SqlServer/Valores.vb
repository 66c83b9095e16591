' Stand-in for Microsoft SQL Server (see Programa.vb): the SQL Server data types, the values the
' engine keeps (DBNull, Long, Decimal, Double, String, DateTime, Byte()) and the conversions
' between them, as SQL Server does them (Spanish language: dmy dates, Spanish month names).
Imports System.Globalization
Imports System.Text.RegularExpressions

Public Class ErrorSql
    Inherits Exception
    Public Numero As Integer
    Public Sub New(numero As Integer, mensaje As String)
        MyBase.New(mensaje)
        Me.Numero = numero
    End Sub
End Class

Public Class Tipo
    ' INT, BIGINT, SMALLINT, TINYINT, BIT, NUMERIC, FLOAT, VARCHAR, CHAR, DATETIME, DATE, VARBINARY
    Public Nombre As String
    Public Precision As Integer
    Public Escala As Integer
    Public Largo As Integer ' texts: characters, -1 = MAX, 0 = not given

    Public Sub New(nombre As String, Optional precision As Integer = 0, Optional escala As Integer = 0, Optional largo As Integer = 0)
        Me.Nombre = nombre : Me.Precision = precision : Me.Escala = escala : Me.Largo = largo
    End Sub

    Public Shared ReadOnly Int As New Tipo("INT", 10)
    Public Shared ReadOnly BigInt As New Tipo("BIGINT", 19)
    Public Shared ReadOnly Float As New Tipo("FLOAT")
    Public Shared ReadOnly Texto As New Tipo("VARCHAR", , , 8000)
    Public Shared ReadOnly Fecha As New Tipo("DATETIME")

    Public ReadOnly Property EsTexto As Boolean
        Get
            Return Nombre = "VARCHAR" OrElse Nombre = "CHAR"
        End Get
    End Property
    Public ReadOnly Property EsEntero As Boolean
        Get
            Return Nombre = "INT" OrElse Nombre = "BIGINT" OrElse Nombre = "SMALLINT" OrElse Nombre = "TINYINT" OrElse Nombre = "BIT"
        End Get
    End Property
    Public ReadOnly Property EsNumero As Boolean
        Get
            Return EsEntero OrElse Nombre = "NUMERIC" OrElse Nombre = "FLOAT"
        End Get
    End Property
    Public ReadOnly Property EsFecha As Boolean
        Get
            Return Nombre = "DATETIME" OrElse Nombre = "DATE"
        End Get
    End Property

    Public Overrides Function ToString() As String
        Select Case Nombre
            Case "NUMERIC" : Return "NUMERIC(" & Precision & "," & Escala & ")"
            Case "VARCHAR", "CHAR" : Return If(Largo < 0, "TEXT", Nombre & "(" & Largo & ")")
            Case Else : Return Nombre
        End Select
    End Function

    ' A type as written in T-SQL or kept in SQLite: "NUMERIC(18,5)", "varchar(50)", "IMAGE" ...
    ' A text without length gets largoPorOmision (1 in declarations, 30 in CAST and CONVERT).
    Public Shared Function Leer(texto As String, Optional largoPorOmision As Integer = 1) As Tipo
        Dim m = Regex.Match(texto.Trim(), "^\[?([A-Za-z0-9_ ]+?)\]?\s*(?:\(\s*(\w+)\s*(?:,\s*(\d+)\s*)?\))?$")
        If Not m.Success Then Throw New ErrorSql(2715, "Column, parameter, or variable: cannot find data type " & texto & ".")
        Dim n = m.Groups(1).Value.ToUpperInvariant()
        Dim a = m.Groups(2).Value.ToUpperInvariant()
        Dim p = If(a = "" OrElse a = "MAX", 0, CInt(a))
        Dim s = If(m.Groups(3).Success, CInt(m.Groups(3).Value), 0)
        Select Case n
            Case "INT", "INTEGER" : Return New Tipo("INT", 10)
            Case "BIGINT" : Return New Tipo("BIGINT", 19)
            Case "SMALLINT" : Return New Tipo("SMALLINT", 5)
            Case "TINYINT" : Return New Tipo("TINYINT", 3)
            Case "BIT" : Return New Tipo("BIT", 1)
            Case "NUMERIC", "DECIMAL" : Return New Tipo("NUMERIC", If(p = 0, 18, p), s)
            ' FLOAT(n) always becomes precision 53 here, whereas SQL Server treats FLOAT(1) to
            ' FLOAT(24) as REAL with precision 24.
            Case "FLOAT" : Return New Tipo("FLOAT", 53)
            Case "VARCHAR" : Return New Tipo("VARCHAR", , , If(a = "MAX", -1, If(p = 0, largoPorOmision, p)))
            Case "CHAR" : Return New Tipo("CHAR", , , If(p = 0, largoPorOmision, p))
            Case "TEXT" : Return New Tipo("VARCHAR", , , -1)
            Case "DATETIME" : Return New Tipo("DATETIME")
            Case "DATE" : Return New Tipo("DATE")
            ' A VARBINARY length is dropped and always becomes -1 (MAX) here, while SQL Server
            ' keeps VARBINARY(n) as declared.
            Case "IMAGE", "VARBINARY" : Return New Tipo("VARBINARY", , , -1)
        End Select
        ' Types that SQL Server accepts but that are not listed above, such as NVARCHAR, MONEY,
        ' DATETIME2 or UNIQUEIDENTIFIER, raise error 2715 here, while SQL Server takes them.
        Throw New ErrorSql(2715, "Column, parameter, or variable: cannot find data type " & n & ".")
    End Function

    Private Shared Function Rango(t As Tipo) As Integer
        ' SQL Server's data type precedence, highest first
        Dim orden = {"DATETIME", "DATE", "FLOAT", "NUMERIC", "BIGINT", "INT", "SMALLINT", "TINYINT", "BIT", "VARCHAR", "CHAR", "VARBINARY"}
        Return Array.IndexOf(orden, t.Nombre)
    End Function

    ' The type of a value that may come from either of two expressions (CASE, UNION, ISNULL ...).
    Public Shared Function Mayor(a As Tipo, b As Tipo) As Tipo
        If a Is Nothing Then Return b
        If b Is Nothing Then Return a
        If a.Nombre = "NUMERIC" AndAlso b.Nombre = "NUMERIC" Then
            Dim s = Math.Max(a.Escala, b.Escala)
            Return New Tipo("NUMERIC", Math.Min(38, Math.Max(a.Precision - a.Escala, b.Precision - b.Escala) + s), s)
        End If
        If a.EsTexto AndAlso b.EsTexto Then
            Return New Tipo("VARCHAR", , , If(a.Largo < 0 OrElse b.Largo < 0, -1, Math.Max(a.Largo, b.Largo)))
        End If
        Dim r = If(Rango(a) <= Rango(b), a, b)
        If r.Nombre = "NUMERIC" AndAlso (a.EsEntero OrElse b.EsEntero) Then
            Dim otro = If(r Is a, b, a)
            Return Mayor(r, ComoNumerico(otro))
        End If
        Return r
    End Function

    Public Shared Function ComoNumerico(t As Tipo) As Tipo
        If t.Nombre = "NUMERIC" Then Return t
        Return New Tipo("NUMERIC", If(t.EsEntero, t.Precision, 18), 0)
    End Function

    ' The type of a + - * / % b on numbers, by SQL Server's rules for precision and scale.
    Public Shared Function Aritmetica(op As String, a As Tipo, b As Tipo) As Tipo
        If a Is Nothing Then Return b
        If b Is Nothing Then Return a
        If a.Nombre = "FLOAT" OrElse b.Nombre = "FLOAT" Then Return Float
        If a.EsEntero AndAlso b.EsEntero Then Return If(Rango(a) <= Rango(b), a, b)
        If Not (a.EsNumero AndAlso b.EsNumero) Then Return Mayor(a, b)
        a = ComoNumerico(a) : b = ComoNumerico(b)
        Dim p1 = a.Precision, s1 = a.Escala, p2 = b.Precision, s2 = b.Escala, p, s As Integer
        Select Case op
            Case "+", "-"
                s = Math.Max(s1, s2) : p = Math.Max(p1 - s1, p2 - s2) + s + 1
            Case "*"
                s = s1 + s2 : p = p1 + p2 + 1
            Case "/"
                s = Math.Max(6, s1 + p2 + 1) : p = p1 - s1 + s2 + s
            Case Else
                s = Math.Max(s1, s2) : p = Math.Min(p1 - s1, p2 - s2) + s
        End Select
        If p > 38 Then
            Dim enteros = p - s
            s = If(enteros < 32, Math.Min(s, 38 - enteros), Math.Min(s, 6))
            p = 38
        End If
        Return New Tipo("NUMERIC", p, s)
    End Function
End Class

Public Module Valores
    Public ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture
    Private ReadOnly Meses As String() = {"Enero", "Febrero", "Marzo", "Abril", "Mayo", "Junio", "Julio", "Agosto", "Septiembre", "Octubre", "Noviembre", "Diciembre"}
    Private ReadOnly MesesCortos As String() = {"Ene", "Feb", "Mar", "Abr", "May", "Jun", "Jul", "Ago", "Sep", "Oct", "Nov", "Dic"}

    ' Any .NET value as the engine keeps it.
    Public Function Normal(v As Object) As Object
        If v Is Nothing OrElse v Is DBNull.Value Then Return DBNull.Value
        Select Case Type.GetTypeCode(v.GetType())
            Case TypeCode.Int16, TypeCode.Int32, TypeCode.Byte, TypeCode.SByte, TypeCode.UInt16, TypeCode.UInt32 : Return CLng(v)
            Case TypeCode.Boolean : Return If(CBool(v), 1L, 0L)
            Case TypeCode.Single : Return CDbl(v)
        End Select
        Return v
    End Function

    ' A value as SQLite takes it: dates as ISO text, decimals as doubles.
    Public Function ParaSqlite(v As Object) As Object
        v = Normal(v)
        If TypeOf v Is DateTime Then Return Iso(CDate(v))
        If TypeOf v Is Decimal Then Return CDbl(v)
        Return v
    End Function

    Public Function Iso(d As DateTime) As String
        Return d.ToString("yyyy-MM-dd HH:mm:ss.fff", Inv)
    End Function

    Public Function EsNulo(v As Object) As Boolean
        Return v Is Nothing OrElse v Is DBNull.Value
    End Function

    ' The type a plain .NET value has (for values whose expression has no known type).
    Public Function TipoDe(v As Object) As Tipo
        v = Normal(v)
        If TypeOf v Is Long Then Return If(CLng(v) > Integer.MaxValue OrElse CLng(v) < Integer.MinValue, Tipo.BigInt, Tipo.Int)
        If TypeOf v Is Double Then Return Tipo.Float
        If TypeOf v Is Decimal Then Return New Tipo("NUMERIC", 38, Math.Min(20, CInt((Decimal.GetBits(CDec(v))(3) >> 16) And &HFF)))
        If TypeOf v Is DateTime Then Return Tipo.Fecha
        If TypeOf v Is Byte() Then Return New Tipo("VARBINARY", , , -1)
        If TypeOf v Is String Then Return Tipo.Texto
        Return Nothing
    End Function

    Private Function NombreOrigen(v As Object) As String
        If TypeOf v Is String Then Return "varchar"
        If TypeOf v Is Decimal Then Return "numeric"
        If TypeOf v Is Double Then Return "float"
        If TypeOf v Is DateTime Then Return "datetime"
        Return "int"
    End Function

    ' Converts v to type a as CAST/CONVERT, an assignment or an INSERT would. de is the type of
    ' the expression v comes from (SQLite hands dates over as text), estilo the CONVERT style.
    Public Function Convertir(v As Object, a As Tipo, Optional de As Tipo = Nothing, Optional estilo As Integer = -1) As Object
        v = Normal(v)
        If v Is DBNull.Value OrElse a Is Nothing Then Return v
        If de IsNot Nothing AndAlso de.EsFecha AndAlso TypeOf v Is String Then v = LeerFecha(CStr(v))
        If de IsNot Nothing AndAlso de.Nombre = "NUMERIC" AndAlso (TypeOf v Is Double OrElse TypeOf v Is Long) Then v = ANumerico(v, de.Escala)
        Select Case a.Nombre
            Case "INT", "BIGINT", "SMALLINT", "TINYINT", "BIT"
                Dim r As Long
                If TypeOf v Is String Then
                    Dim t = CStr(v).Trim()
                    If t = "" Then Return 0L
                    ' Text such as 'TRUE' or 'false' fails here with error 245 even when the
                    ' target is BIT, whereas SQL Server converts those strings to 1 and 0.
                    If Not Long.TryParse(t, NumberStyles.AllowLeadingSign, Inv, r) Then
                        Throw New ErrorSql(245, "Conversion failed when converting the varchar value '" & CStr(v) & "' to data type " & a.Nombre.ToLowerInvariant() & ".")
                    End If
                ElseIf TypeOf v Is DateTime Then
                    r = CLng(Math.Round((CDate(v) - New DateTime(1900, 1, 1)).TotalDays))
                ElseIf TypeOf v Is Byte() Then
                    r = 0
                    For Each b In CType(v, Byte()) : r = r * 256 + b : Next
                Else
                    r = CLng(Decimal.Truncate(CDec(v)))
                End If
                If a.Nombre = "BIT" Then Return If(r <> 0, 1L, 0L)
                ' Only INT is range-checked here, so out-of-range SMALLINT and TINYINT values pass
                ' through, where SQL Server raises an arithmetic overflow error.
                If a.Nombre = "INT" AndAlso (r > Integer.MaxValue OrElse r < Integer.MinValue) Then
                    Throw New ErrorSql(8115, "Arithmetic overflow error converting expression to data type int.")
                End If
                Return r
            Case "NUMERIC"
                Dim d As Decimal
                If TypeOf v Is String Then
                    If Not Decimal.TryParse(CStr(v).Trim(), NumberStyles.AllowLeadingSign Or NumberStyles.AllowDecimalPoint, Inv, d) Then
                        Throw New ErrorSql(8114, "Error converting data type varchar to numeric.")
                    End If
                ElseIf TypeOf v Is DateTime OrElse TypeOf v Is Byte() Then
                    Throw New ErrorSql(529, "Explicit conversion from data type " & NombreOrigen(v) & " to numeric is not allowed.")
                Else
                    d = ANumerico(v, a.Escala)
                End If
                d = Redondear(d, a.Escala)
                If a.Precision - a.Escala < 29 AndAlso Math.Abs(d) >= Potencia(a.Precision - a.Escala) Then
                    Throw New ErrorSql(8115, "Arithmetic overflow error converting " & NombreOrigen(v) & " to data type numeric.")
                End If
                Return d
            Case "FLOAT"
                If TypeOf v Is String Then
                    Dim f As Double
                    If Not Double.TryParse(CStr(v).Trim(), NumberStyles.Float, Inv, f) Then
                        Throw New ErrorSql(8114, "Error converting data type varchar to float.")
                    End If
                    Return f
                End If
                If TypeOf v Is DateTime Then Return (CDate(v) - New DateTime(1900, 1, 1)).TotalDays
                Return CDbl(v)
            Case "VARCHAR", "CHAR"
                Dim t As String
                If TypeOf v Is String Then
                    t = CStr(v)
                ElseIf TypeOf v Is DateTime Then
                    t = FechaTexto(CDate(v), estilo)
                ElseIf TypeOf v Is Decimal Then
                    t = CDec(v).ToString(If(de IsNot Nothing AndAlso de.Nombre = "NUMERIC", "F" & Math.Min(de.Escala, 28), ""), Inv)
                ElseIf TypeOf v Is Double Then
                    t = CDbl(v).ToString("G6", Inv)
                ElseIf TypeOf v Is Byte() Then
                    t = Text.Encoding.GetEncoding("ISO-8859-1").GetString(CType(v, Byte()))
                Else
                    t = CStr(v)
                End If
                If a.Largo > 0 AndAlso t.Length > a.Largo Then
                    ' A decimal source too long for the target length gives "*" here, while SQL
                    ' Server gives "*" only for int sources and raises an arithmetic overflow
                    ' error for decimal ones.
                    If Not TypeOf v Is String AndAlso Not TypeOf v Is DateTime Then Return "*"
                    t = t.Substring(0, a.Largo)
                End If
                If a.Nombre = "CHAR" AndAlso a.Largo > 0 Then t = t.PadRight(a.Largo)
                Return t
            Case "DATETIME", "DATE"
                Dim f As DateTime
                If TypeOf v Is DateTime Then
                    f = CDate(v)
                ElseIf TypeOf v Is String Then
                    f = LeerFecha(CStr(v))
                ElseIf TypeOf v Is Byte() Then
                    Throw New ErrorSql(529, "Explicit conversion from data type varbinary to datetime is not allowed.")
                Else
                    ' Numbers are turned into DATE as well as DATETIME here, while SQL Server
                    ' refuses an explicit conversion from int or float to date with error 529.
                    f = New DateTime(1900, 1, 1).AddDays(CDbl(v))
                End If
                ' The time keeps every millisecond here, whereas SQL Server's DATETIME rounds it
                ' to steps of .000, .003 or .007 seconds.
                Return If(a.Nombre = "DATE", f.Date, f)
            Case "VARBINARY"
                If TypeOf v Is Byte() Then Return v
                If TypeOf v Is String Then Return Text.Encoding.GetEncoding("ISO-8859-1").GetBytes(CStr(v))
                Throw New ErrorSql(529, "Implicit conversion to varbinary is not allowed.")
        End Select
        Return v
    End Function

    Private Function ANumerico(v As Object, escala As Integer) As Decimal
        If TypeOf v Is Decimal Then Return CDec(v)
        If TypeOf v Is Long Then Return CDec(CLng(v))
        Dim f = CDbl(v)
        If Double.IsNaN(f) OrElse Double.IsInfinity(f) OrElse Math.Abs(f) > 7.9E+27 Then
            Throw New ErrorSql(8115, "Arithmetic overflow error converting float to data type numeric.")
        End If
        Return CDec(f)
    End Function

    ' Rounds half away from zero and gives the decimal exactly that many places, as NUMERIC(p,s).
    Public Function Redondear(d As Decimal, escala As Integer) As Decimal
        escala = Math.Min(escala, 28)
        d = Decimal.Round(d, escala, MidpointRounding.AwayFromZero)
        Return d + New Decimal(0, 0, 0, False, CByte(escala))
    End Function

    Private Function Potencia(n As Integer) As Decimal
        Dim r = 1D
        For i = 1 To n : r *= 10D : Next
        Return r
    End Function

    Public Function NombreMes(d As DateTime) As String
        Return Meses(d.Month - 1)
    End Function

    ' CONVERT(VARCHAR, date, style) for the styles the project's SQL uses (103, 108, none).
    Public Function FechaTexto(d As DateTime, estilo As Integer) As String
        Select Case estilo
            Case 103 : Return d.ToString("dd/MM/yyyy", Inv)
            Case 108 : Return d.ToString("HH:mm:ss", Inv)
            Case Else
                Dim h = d.Hour Mod 12
                Return MesesCortos(d.Month - 1) & " " & d.Day.ToString().PadLeft(2) & " " & d.Year & " " &
                       If(h = 0, 12, h).ToString().PadLeft(2) & ":" & d.ToString("mm", Inv) & If(d.Hour < 12, "AM", "PM")
        End Select
    End Function

    ' A date written as text: dd/mm/yyyy (the session's dmy format), yyyymmdd, yyyy-mm-dd, each
    ' with an optional time.
    Public Function LeerFecha(t As String) As DateTime
        t = t.Trim()
        Dim hora = "(?:[ T]+(\d{1,2}):(\d{1,2})(?::(\d{1,2})(?:[.,:](\d{1,7}))?)?\s*([AaPp])?\.?\s*(?:[Mm]\.?)?)?$"
        Dim a, m, d As Integer
        Dim g As GroupCollection
        ' Under a dmy session SQL Server reads a dashed yyyy-mm-dd string as year-day-month when
        ' converting to DATETIME, but this stub always reads it as year-month-day.
        Dim r = Regex.Match(t, "^(\d{4})-?(\d{1,2})-?(\d{1,2})" & hora)
        If r.Success Then
            g = r.Groups : a = CInt(g(1).Value) : m = CInt(g(2).Value) : d = CInt(g(3).Value)
        Else
            r = Regex.Match(t, "^(\d{1,2})[/.-](\d{1,2})[/.-](\d{2}|\d{4})" & hora)
            If Not r.Success Then Throw New ErrorSql(241, "Conversion failed when converting date and/or time from character string.")
            g = r.Groups
            a = CInt(g(3).Value)
            If g(3).Value.Length = 2 Then a += If(a < 50, 2000, 1900)
            d = CInt(g(1).Value) : m = CInt(g(2).Value)
        End If
        Try
            ' Any year from 1 to 9999 is accepted here, while SQL Server's DATETIME starts at 1753
            ' and raises error 242 for earlier dates.
            Dim f = New DateTime(a, m, d)
            If g(4).Success Then
                Dim h = CInt(g(4).Value)
                If g(8).Success Then
                    Dim pm = g(8).Value.ToUpperInvariant() = "P"
                    If h = 12 Then h = 0
                    If pm Then h += 12
                End If
                f = f.AddHours(h).AddMinutes(CInt(g(5).Value))
                If g(6).Success Then f = f.AddSeconds(CInt(g(6).Value))
                If g(7).Success Then f = f.AddMilliseconds(CInt(g(7).Value.PadRight(3, "0"c).Substring(0, 3)))
            End If
            Return f
        Catch ex As ArgumentOutOfRangeException
            Throw New ErrorSql(242, "The conversion of a varchar data type to a datetime data type resulted in an out-of-range value.")
        End Try
    End Function

    ' A value read from SQLite as a number, for arithmetic and comparisons with text.
    Public Function ANumero(v As Object) As Object
        v = Normal(v)
        If TypeOf v Is String Then
            Dim t = CStr(v).Trim()
            Dim l As Long
            If Long.TryParse(t, NumberStyles.AllowLeadingSign, Inv, l) Then Return l
            Dim f As Double
            If Double.TryParse(t, NumberStyles.Float, Inv, f) Then Return f
            Throw New ErrorSql(245, "Conversion failed when converting the varchar value '" & CStr(v) & "' to data type int.")
        End If
        Return ParaSqlite(v)
    End Function
End Module
