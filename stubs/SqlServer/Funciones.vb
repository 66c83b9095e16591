' Stand-in for Microsoft SQL Server (see Programa.vb): the T-SQL built-in functions that SQLite
' lacks or does differently, and SQL Server's default collation (case-insensitive, trailing blanks
' ignored), registered on the SQLite connection under the names the translator writes (t_...).
Imports System.Globalization
Imports Microsoft.Data.Sqlite

Public Module Funciones
    Private ReadOnly Tipos As New Dictionary(Of String, Tipo)

    Public Sub Registrar(cn As SqliteConnection)
        cn.CreateCollation("CI", Function(a As String, b As String) String.Compare(a.TrimEnd(" "c), b.TrimEnd(" "c), CultureInfo.InvariantCulture, CompareOptions.IgnoreCase))
        Definir(cn, "t_conv", Function(a) ParaSqlite(Convertir(a(0), TipoDe(CStr(a(2))), TipoDe(CStr(a(1))), CInt(CLng(a(3))))))
        Definir(cn, "t_num", Function(a) ANumero(a(0)))
        Definir(cn, "t_div", AddressOf Dividir)
        Definir(cn, "t_getdate", Function(a) Iso(DateTime.Now))
        ' DATEPART here reads only YEAR and gives the month for any other part, unlike SQL Server,
        ' which also returns the day, hour and its other parts.
        Definir(cn, "t_datepart", Function(a) If(EsNulo(a(1)), DBNull.Value, CObj(CLng(If(CStr(a(0)) = "YEAR", Fecha(a(1)).Year, Fecha(a(1)).Month)))))
        ' DATENAME here ignores the part it is asked for and returns NombreMes of the date
        ' whatever the part, unlike SQL Server, where the part chooses what is named.
        Definir(cn, "t_datename", Function(a) If(EsNulo(a(1)), DBNull.Value, CObj(NombreMes(Fecha(a(1))))))
        Definir(cn, "t_round", AddressOf Redondeo)
        Definir(cn, "t_len", Function(a) If(EsNulo(a(0)), DBNull.Value, CObj(CLng(CStr(a(0)).TrimEnd(" "c).Length))))
        Definir(cn, "t_upper", Function(a) If(EsNulo(a(0)), DBNull.Value, CObj(CStr(a(0)).ToUpperInvariant())))
        Definir(cn, "t_substring", Function(a) Subcadena(a(0), a(1), a(2)))
        Definir(cn, "t_left", Function(a) Subcadena(a(0), 1L, a(1)))
        Definir(cn, "t_right", Function(a) If(EsNulo(a(0)) OrElse EsNulo(a(1)), DBNull.Value, Subcadena(a(0), CStr(a(0)).Length - CLng(a(1)) + 1, a(1))))
        Definir(cn, "t_charindex", Function(a) If(EsNulo(a(0)) OrElse EsNulo(a(1)), DBNull.Value,
            CObj(CLng(CStr(a(1)).IndexOf(CStr(a(0)), Math.Min(CStr(a(1)).Length, Math.Max(0, CInt(CLng(ANumero(a(2))) - 1))), StringComparison.OrdinalIgnoreCase) + 1))))
        Definir(cn, "t_replicate", Function(a) If(EsNulo(a(0)) OrElse EsNulo(a(1)) OrElse CLng(a(1)) < 0, DBNull.Value,
            CObj(String.Concat(Enumerable.Repeat(CStr(a(0)), CInt(CLng(a(1))))))))
        Definir(cn, "t_str", AddressOf Str)
        Definir(cn, "t_isnumeric", Function(a) EsNumerico(a(0)))
    End Sub

    ' A function whose SQL Server errors reach the client as such (see Motor.ErrorPendiente).
    Public Sub Definir(cn As SqliteConnection, nombre As String, f As Func(Of Object(), Object))
        cn.CreateFunction(Of Object)(nombre, Function(a As Object())
                                                 Try
                                                     Return f(a)
                                                 Catch ex As ErrorSql
                                                     Motor.ErrorPendiente = ex
                                                     Throw
                                                 End Try
                                             End Function, False)
    End Sub

    Private Function TipoDe(texto As String) As Tipo
        Dim t As Tipo = Nothing
        SyncLock Tipos
            If Not Tipos.TryGetValue(texto, t) Then t = Tipo.Leer(texto, 30) : Tipos(texto) = t
        End SyncLock
        Return t
    End Function

    Private Function Fecha(v As Object) As DateTime
        If TypeOf v Is String Then Return LeerFecha(CStr(v))
        Return CDate(Convertir(v, Tipo.Fecha))
    End Function

    Private Function Dividir(a As Object()) As Object
        If EsNulo(a(0)) OrElse EsNulo(a(1)) Then Return DBNull.Value
        Dim x = ANumero(a(0)), y = ANumero(a(1))
        If CDbl(y) = 0 Then Throw New ErrorSql(8134, "Divide by zero error encountered.")
        If CLng(a(2)) = 1 AndAlso TypeOf x Is Long AndAlso TypeOf y Is Long Then Return CLng(x) \ CLng(y)
        Return CDbl(x) / CDbl(y)
    End Function

    ' ROUND(x, n[, f]): half away from zero on the exact decimal value; f <> 0 truncates.
    Private Function Redondeo(a As Object()) As Object
        If EsNulo(a(0)) OrElse EsNulo(a(1)) Then Return DBNull.Value
        Dim x = ANumero(a(0))
        Dim n = CInt(CLng(ANumero(a(1))))
        Dim trunca = Not EsNulo(a(2)) AndAlso CLng(ANumero(a(2))) <> 0
        If TypeOf x Is Long AndAlso n >= 0 Then Return x
        Dim d = If(TypeOf x Is Long, CDec(CLng(x)), CDec(CDbl(x)))
        Dim f = 1D
        For i = 1 To Math.Abs(n) : f *= 10D : Next
        If n >= 0 Then
            d = If(trunca, Decimal.Truncate(d * f) / f, Decimal.Round(d, Math.Min(n, 28), MidpointRounding.AwayFromZero))
        Else
            d = If(trunca, Decimal.Truncate(d / f), Decimal.Round(d / f, MidpointRounding.AwayFromZero)) * f
        End If
        If TypeOf x Is Long Then Return CLng(d)
        Return CDbl(d)
    End Function

    ' SUBSTRING as T-SQL counts it: a start before 1 shortens the length.
    Private Function Subcadena(s As Object, inicio As Object, largo As Object) As Object
        If EsNulo(s) OrElse EsNulo(inicio) OrElse EsNulo(largo) Then Return DBNull.Value
        Dim t = CStr(s)
        Dim i = CLng(ANumero(inicio)), n = CLng(ANumero(largo))
        If n < 0 Then Throw New ErrorSql(537, "Invalid length parameter passed to the LEFT or SUBSTRING function.")
        Dim desde = Math.Max(i, 1), hasta = Math.Min(i + n - 1, t.Length)
        If hasta < desde Then Return ""
        Return t.Substring(CInt(desde - 1), CInt(hasta - desde + 1))
    End Function

    ' STR(x, length, decimals): right-aligned; asterisks when it does not fit.
    Private Function Str(a As Object()) As Object
        If EsNulo(a(0)) Then Return DBNull.Value
        Dim largo = CInt(CLng(a(1))), dec = Math.Min(16, CInt(CLng(a(2))))
        Dim t = CDec(CDbl(ANumero(a(0)))).ToString("F" & dec, Inv)
        If t.Length > largo AndAlso dec > 0 Then
            Dim entera = t.IndexOf("."c)
            If entera <= largo Then t = CDec(t).ToString("F" & Math.Max(0, largo - entera - 1), Inv)
        End If
        If t.Length > largo Then Return New String("*"c, largo)
        Return t.PadLeft(largo)
    End Function

    Private Function EsNumerico(v As Object) As Object
        If EsNulo(v) Then Return 0L
        If Not TypeOf v Is String Then Return 1L
        Dim d As Decimal
        Return If(Decimal.TryParse(CStr(v).Trim(), NumberStyles.Number Or NumberStyles.AllowCurrencySymbol, Inv, d), 1L, 0L)
    End Function
End Module
