' The audit trail: one AUDITORIA row per change, written through the caller's command so that it
' joins the caller's transaction and is rolled back with it.
Public Class Auditoria
    ''' <summary>
    ''' These flags go in as the insertar, modificar and eliminar arguments. Every action constant
    ''' is 1 and every No constant is 0, so the argument's position, not the constant, records the
    ''' action. A delete passes modNoInsertar, modNoModificar, modEliminar, which stores 0, 0, 1.
    ''' </summary>
    Public Const modInsertar As Integer = 1
    Public Const modModificar As Integer = 1
    Public Const modEliminar As Integer = 1
    Public Const modNoInsertar As Integer = 0
    Public Const modNoModificar As Integer = 0
    Public Const modNoEliminar As Integer = 0

    ' A change to a master table.
    Public Sub InsertarTabla(ByVal tabla As String, ByVal codigo As String, ByVal descripcion As String,
                             Optional ByVal insertar As Integer = 0, Optional ByVal modificar As Integer = 0, Optional ByVal eliminar As Integer = 0,
                             Optional ByVal codUsuario As Long = 0, Optional ByVal codEmpresa As Long = 0, Optional ByVal cmd As SqlCommand = Nothing)
        ' FECGRA comes from the server's GETDATE(), so the time stamp is the database clock when
        ' the insert runs inside the caller's transaction.
        Grabar(cmd, "INSERT INTO AUDITORIA(TABLA, CODIGO, DESCRIPCION, INSERTAR, MODIFICAR, ELIMINAR, CODUSUARIO, CODEMPRESA, FECGRA) " &
                    "VALUES(@TABLA, @CODIGO, @DESCRIPCION, @INSERTAR, @MODIFICAR, @ELIMINAR, @CODUSUARIO, @CODEMPRESA, GETDATE())",
               "@TABLA", tabla, "@CODIGO", codigo, "@DESCRIPCION", descripcion, "@INSERTAR", insertar, "@MODIFICAR", modificar,
               "@ELIMINAR", eliminar, "@CODUSUARIO", codUsuario, "@CODEMPRESA", codEmpresa)
    End Sub

    ' A change to a document (order, receipt, return ...).
    Public Sub InsertarMovimiento(ByVal movimiento As String, ByVal sucursal As String, ByVal comprobante As String, ByVal numero As String,
                                  ByVal moneda As String, ByVal cotizacion1 As String, ByVal cotizacion2 As String, ByVal fecha As String,
                                  ByVal fechaGrabacion As String, ByVal observacion As String, ByVal importe As String, ByVal lineas As String,
                                  ByVal insertar As Integer, ByVal modificar As Integer, ByVal eliminar As Integer,
                                  ByVal codUsuario As Long, ByVal codEmpresa As Long, ByVal cmd As SqlCommand)
        ' Apart from the flags and the user and company codes, every value arrives as a string and
        ' is bound as text. The server converts it to the column's type, and a text it cannot
        ' convert makes ExecuteNonQuery throw to the caller.
        Grabar(cmd, "INSERT INTO AUDITORIA(TABLA, SUCURSAL, COMPROBANTE, CODIGO, MONEDA, COTIZACION1, COTIZACION2, FECHA, FECHAGRABACION, " &
                    "DESCRIPCION, IMPORTE, LINEAS, INSERTAR, MODIFICAR, ELIMINAR, CODUSUARIO, CODEMPRESA, FECGRA) " &
                    "VALUES(@TABLA, @SUCURSAL, @COMPROBANTE, @CODIGO, @MONEDA, @COTIZACION1, @COTIZACION2, @FECHA, @FECHAGRABACION, " &
                    "@DESCRIPCION, @IMPORTE, @LINEAS, @INSERTAR, @MODIFICAR, @ELIMINAR, @CODUSUARIO, @CODEMPRESA, GETDATE())",
               "@TABLA", movimiento, "@SUCURSAL", sucursal, "@COMPROBANTE", comprobante, "@CODIGO", numero, "@MONEDA", moneda,
               "@COTIZACION1", cotizacion1, "@COTIZACION2", cotizacion2, "@FECHA", fecha, "@FECHAGRABACION", fechaGrabacion,
               "@DESCRIPCION", observacion, "@IMPORTE", importe, "@LINEAS", lineas, "@INSERTAR", insertar, "@MODIFICAR", modificar,
               "@ELIMINAR", eliminar, "@CODUSUARIO", codUsuario, "@CODEMPRESA", codEmpresa)
    End Sub

    ' Runs the insert on cmd, then leaves it with no parameters for the caller's next statement.
    Private Sub Grabar(ByVal cmd As SqlCommand, ByVal sql As String, ByVal ParamArray nombresYValores() As Object)
        cmd.Parameters.Clear()
        ' Replacing CommandText leaves the caller's Connection and Transaction on cmd untouched,
        ' which is how the row joins that transaction. The caller must set its own CommandText
        ' again before reusing cmd.
        cmd.CommandText = sql
        ' The list alternates name and value, so its length must be even. InsertarTabla passes 16
        ' items, read as 8 pairs at i = 0, 2, ... 14.
        For i As Integer = 0 To nombresYValores.Length - 1 Step 2
            ' A Nothing value is sent as DBNull, since a parameter left with no value makes the
            ' command fail for a missing parameter.
            cmd.Parameters.AddWithValue(CStr(nombresYValores(i)), If(nombresYValores(i + 1), DBNull.Value))
        Next
        cmd.ExecuteNonQuery()
        cmd.Parameters.Clear()
    End Sub
End Class
