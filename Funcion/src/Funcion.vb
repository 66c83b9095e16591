' Lookups on the company's tables that every part shares. Values (valor, the company) go as
' parameters; columns, tables and conditions are pasted into the SQL as given: callers pass
' conditions and expressions in them, and may end a condition with "--" to comment out the rest
' of the line, so the statement stays on one line.
Public Class Funcion
    Private ser As New BD.ABD

    Private Function Comando(ByVal cnn As SqlConnection, ByVal sql As String, ByVal ParamArray valores() As Object) As SqlCommand
        Dim cmd As New SqlCommand(sql, cnn)
        For i As Integer = 0 To valores.Length - 1
            cmd.Parameters.AddWithValue("@P" & i, valores(i))
        Next
        Return cmd
    End Function

    Private Function PrimerValor(ByVal sql As String, ByVal siNoHay As Object, ByVal ParamArray valores() As Object) As Object
        Dim cnn As SqlConnection = ser.Abrir()
        Try
            Dim dr As SqlDataReader = Comando(cnn, sql, valores).ExecuteReader()
            ' The value is read from the last column: callers may put a column of their own first.
            If dr.Read() AndAlso Not dr.IsDBNull(dr.FieldCount - 1) Then Return dr(dr.FieldCount - 1)
            Return siNoHay
        Finally
            ser.Cerrar(cnn)
        End Try
    End Function

    Private Function Consulta(ByVal sql As String, ByVal ParamArray valores() As Object) As DataSet
        Dim ds As New DataSet
        Dim cnn As SqlConnection = ser.Abrir()
        Try
            Call New SqlDataAdapter(Comando(cnn, sql, valores)).Fill(ds)
        Finally
            ser.Cerrar(cnn)
        End Try
        Return ds
    End Function

    ' The trimmed text of campo in the row of tabla where clave = valor for the company; "0" when
    ' there is none.
    Public Function Descripcion_Tabla(ByVal campo As String, ByVal tabla As String, ByVal clave As String, ByVal valor As String, ByVal codEmpresa As String) As String
        Return CStr(PrimerValor("SELECT RTRIM(" & campo & ") FROM " & tabla & " WHERE " & clave & " = @P0 AND CODEMPRESA = @P1", "0", valor, Val(codEmpresa)))
    End Function

    ' The value of campo in the row of tabla where clave = valor for the company; 0 when there is
    ' none.
    Public Function Validar_Tabla(ByVal campo As String, ByVal tabla As String, ByVal clave As String, ByVal valor As String, ByVal codEmpresa As String) As Object
        Return PrimerValor("SELECT " & campo & " FROM " & tabla & " WHERE " & clave & " = @P0 AND CODEMPRESA = @P1", 0, valor, Val(codEmpresa))
    End Function

    ' The highest campo in tabla (tabla may carry its own WHERE); 0 for an empty table, -1 on an
    ' error.
    Public Function Maximo(ByVal campo As String, ByVal tabla As String) As Long
        Try
            Return CLng(PrimerValor("SELECT ISNULL(MAX(" & campo & "), 0) FROM " & tabla, 0))
        Catch
            Return -1
        End Try
    End Function

    ' The next key of tabla, read on the caller's open connection.
    Public Function MaximoMas1(ByVal campo As String, ByVal tabla As String, ByVal cnn As SqlConnection) As Long
        Return CLng(New SqlCommand("SELECT ISNULL(MAX(" & campo & "), 0) + 1 FROM " & tabla, cnn).ExecuteScalar())
    End Function

    ' The rates of a currency on a date (the latest one up to it), in table "Table":
    ' COTIZACION1VENTA, COTIZACION2VENTA, COTIZACION1COMPRA, COTIZACION2COMPRA.
    Public Function Moneda_Cotizacion(ByVal codEmpresa As String, ByVal codMoneda As String, ByVal fecha As String) As DataSet
        Return Consulta("SELECT TOP 1 COTIZACION1VENTA, COTIZACION2VENTA, COTIZACION1COMPRA, COTIZACION2COMPRA FROM COTIZACION " &
                        "WHERE CODEMPRESA = @P0 AND CODMONEDA = @P1 AND FECHA <= @P2 ORDER BY FECHA DESC",
                        Val(codEmpresa), Val(codMoneda), CDate(fecha))
    End Function

    ' The company's default row of tabla (prioridad = 1), in table "Table".
    Public Function Predeterminado(ByVal clave As String, ByVal numero As String, ByVal descripcion As String, ByVal tabla As String, ByVal codEmpresa As String, ByVal prioridad As String) As DataSet
        Return Consulta("SELECT " & clave & ", RTRIM(" & numero & ") AS " & numero & ", RTRIM(" & descripcion & ") AS " & descripcion &
                        " FROM " & tabla & " WHERE " & prioridad & " = 1 AND CODEMPRESA = @P0", Val(codEmpresa))
    End Function

    ' True when the company's default currency keeps decimals.
    Public Function DecimalPrincipal(ByVal codEmpresa As String) As Boolean
        Return Val(Predeterminado("DECIMALES", "NUMMONEDA", "DESMONEDA", "MONEDA", codEmpresa, "PRIORIDAD").Tables(0).Rows.Cast(Of DataRow)().Select(Function(r) r(0)).FirstOrDefault()) <> 0
    End Function

    ' An open reader on the rows of tabla that meet condicion & the company, with the columns
    ' Codigo, Numero and Descripcion; it closes its connection when it is closed.
    Public Function Buscar_Tabla(ByVal clave As String, ByVal numero As String, ByVal descripcion As String, ByVal tabla As String, ByVal condicion As String, ByVal codEmpresa As String, ByVal orden As Integer) As SqlDataReader
        Dim cnn As SqlConnection = ser.Abrir()
        Return Comando(cnn, "SELECT " & clave & " AS Codigo, RTRIM(" & numero & ") AS Numero, RTRIM(" & descripcion & ") AS Descripcion FROM " & tabla &
                       " WHERE " & condicion & "@P0 ORDER BY " & If(orden = 0, clave, numero), Val(codEmpresa)).ExecuteReader(CommandBehavior.CloseConnection)
    End Function

    ' A range field: an empty box means "all" and clears the label; a number that exists shows its
    ' description; otherwise the message to show is returned and the label is cleared.
    Public Function descripcion_rango(ByVal caja As TextBox, ByVal etiqueta As Label, ByVal numero As String, ByVal tabla As String, ByVal descripcion As String, ByVal codEmpresa As String) As String
        etiqueta.Text = ""
        If caja.Text.Trim = "" Then Return ""
        Dim desc As String = Descripcion_Tabla(descripcion, tabla, numero, caja.Text.Trim, codEmpresa)
        If desc = "0" Then
            caja.Focus()
            Return "El código " & caja.Text.Trim & " no existe"
        End If
        etiqueta.Text = desc
        Return ""
    End Function

    ' A code typed while editing (boton enabled): puts its key into caja.Tag and its description
    ' into etiqueta, or returns the message to show when it does not exist.
    Public Function validacion_codigo_tabla_dependiente(ByVal boton As Control, ByVal caja As TextBox, ByVal etiqueta As Label, ByVal clave As String, ByVal tabla As String, ByVal descripcion As String, ByVal numero As String, ByVal codEmpresa As String) As String
        If Not boton.Enabled Then Return ""
        etiqueta.Text = ""
        caja.Tag = 0
        If caja.Text.Trim = "" Then Return ""
        Dim ds As DataSet = Consulta("SELECT " & clave & ", RTRIM(" & descripcion & ") FROM " & tabla & " WHERE " & numero & " = @P0 AND CODEMPRESA = @P1", caja.Text.Trim, Val(codEmpresa))
        If ds.Tables(0).Rows.Count = 0 Then
            caja.Focus()
            Return "El código " & caja.Text.Trim & " no existe"
        End If
        caja.Tag = ds.Tables(0).Rows(0)(0)
        etiqueta.Text = ds.Tables(0).Rows(0)(1).ToString
        Return ""
    End Function

    ' A new code typed while creating (boton enabled): it must not exist yet in tabla.
    Public Function crear_validated_codigo(ByVal boton As Control, ByVal caja As TextBox, ByVal importe As TextBox, ByVal clave As String, ByVal tabla As String, ByVal valor As String, ByVal codEmpresa As String) As String
        If Not boton.Enabled OrElse caja.Text.Trim = "" Then Return ""
        If Descripcion_Tabla(valor, tabla, clave, caja.Text.Trim, codEmpresa) <> "0" Then
            caja.Focus()
            Return "El código " & caja.Text.Trim & " ya existe"
        End If
        Return ""
    End Function

    ' The parts of a colour kept as an ARGB number in the settings.
    Public Function ColorRed(ByVal color As Integer) As Byte
        Return Drawing.Color.FromArgb(color).R
    End Function

    Public Function ColorGreen(ByVal color As Integer) As Byte
        Return Drawing.Color.FromArgb(color).G
    End Function

    Public Function ColorBlue(ByVal color As Integer) As Byte
        Return Drawing.Color.FromArgb(color).B
    End Function
End Class

Public Class Sistema
    ' The folder of the running program (its application domain's base), with a closing "\" when
    ' conBarra is True.
    Public Function AppPath(ByVal conBarra As Boolean) As String
        Return AppDomain.CurrentDomain.BaseDirectory.TrimEnd("\"c, "/"c) & If(conBarra, "\", "")
    End Function
End Class

Public Class Cadenas
    ' The first longitud characters of cadena.
    Public Function Truncar(ByVal cadena As String, ByVal longitud As Integer) As String
        Return If(cadena.Length > longitud, cadena.Substring(0, longitud), cadena)
    End Function

    Public Shared Function Reemplazar(ByVal cadena As String, ByVal buscar As String, ByVal poner As String) As String
        Return cadena.Replace(buscar, poner)
    End Function
End Class
