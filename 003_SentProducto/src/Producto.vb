Imports System.Data
Imports System.Data.SqlClient

Imports Funcion

Imports BD
Imports System.IO
Imports System.Windows.Forms

Public Class Producto

#Region "Variables"
    ''' <summary>
    ''' Each Producto instance shares one connection, command, transaction and set of DataTables
    ''' across all its methods, so one instance should not run two of its methods at the same time.
    ''' </summary>
    Private funcion As New Funcion.Funcion
    ''' <summary>
    ''' The audit object receives the same SqlCommand as the caller, so its write is enlisted in
    ''' whatever transaction that command carries.
    ''' </summary>
    Private auditoria As New SentAuditoria.Auditoria
    Private ser As ABD
    Private sqlc As SqlConnection
    Private cmd As SqlCommand
    ''' <summary>
    ''' Holds the transaction of the last Insertar, Modificar or Eliminar call; ActualizarEstado
    ''' reuses whatever it references at the time.
    ''' </summary>
    Private myTrans As SqlTransaction
    Private sql As String
    ''' <summary>
    ''' dtCodigo, dtDescripcion, dtdetalle and dt are reused on every call and returned by
    ''' reference, so a caller that keeps a table sees it cleared and refilled by the next call.
    ''' </summary>
    Private dtCodigo, dtdetalle As DataTable
    Private dtDescripcion As DataTable
    Private dt As DataTable
    Private dr As SqlDataReader
    Private da As SqlDataAdapter

    'Variables para exportación
    Private file As FileStream
    ''' <summary>
    ''' Buffer for the whole image file read in Insertar and Modificar; it is resized on every image
    ''' upload.
    ''' </summary>
    Private datos() As Byte
    Dim i As Integer
    Private CADENAS As New Funcion.Cadenas

#End Region

#Region "Métodos"
    ''' <summary>
    ''' Creates the shared tables and the single SqlCommand that every method reconfigures, which is
    ''' why parameter-using methods clear cmd.Parameters in their Finally blocks.
    ''' </summary>
    Public Sub New()
        Me.ser = New ABD
        Me.dtCodigo = New DataTable("CODIGO")
        Me.dtDescripcion = New DataTable("DESCRIPCION")
        Me.dtdetalle = New DataTable("detalle")
        Me.dt = New DataTable("Datos")
        Me.cmd = New SqlCommand
        Me.sqlc = New SqlConnection
    End Sub

    ''' <summary>
    ''' Inserts a product and its image in one transaction, then writes an audit row through the
    ''' same command, and returns True only after the commit; any failure rolls back and returns
    ''' False.
    ''' </summary>
    Public Function Insertar(ByVal codigoBarra As String, ByVal codigoOriginal As String, ByVal codProveedor As Long, ByVal codFamilia As Long, _
                                    ByVal codLinea As Long, ByVal codRubro As Long, ByVal numColor As String, ByVal co_codEmpresa As String, _
                                    ByVal numtalle As String, ByVal ta_codempresa As String, ByVal codIva As Integer, _
                                    ByVal codMedida As Integer, ByVal codEstadoProducto As String, ByVal codMoneda As Integer, ByVal codDescuento As Integer, _
                                    ByVal cuentaMercaderia As String, ByVal cuentaVenta As String, ByVal cuentaCosto As String, _
                                    ByVal desProducto As String, ByVal fechaIngreso As String, ByVal productoActivo As Integer, ByVal ultimoCosto As String, _
                                    ByVal costoAnterior As String, ByVal porcenComi As String, ByVal stockMinimo As String, ByVal stockMaximo As String, _
                                    ByVal pesoMinimo As String, ByVal pesoMaximo As String, ByVal cantidadMayorista As String, ByVal actualizarStock As Integer, ByVal ordenListaPrecio As String, _
                                    ByVal numFamilia As String, ByVal numLinea As String, ByVal numRubro As String, _
                                    ByVal codUsuario As Long, ByVal codEmpresa As Long, ByVal pesable As Long, ByVal CodigoBalanza As String, Optional ByVal direccionImagen As String = "") As Boolean

        ' A value of -1, which is what True becomes when converted to Integer in VB, is stored as
        ' 1.
        If productoActivo = -1 Then
            productoActivo = 1
        End If

        ' The account strings are compared numerically, so "0" counts as zero and becomes the
        ' "NULL" marker, which valorSql later turns into DBNull.Value for the matching parameter.
        If cuentaMercaderia = 0 Then
            cuentaMercaderia = "NULL"
        End If
        If cuentaVenta = 0 Then
            cuentaVenta = "NULL"
        End If
        If cuentaCosto = 0 Then
            cuentaCosto = "NULL"
        End If
        If codigoOriginal = "" Then
            codigoOriginal = ""
        End If

        ' Color number and color company are kept as a pair: if either is empty both become
        ' "NULL", so a row never gets only half of the color key.
        If numColor = "" Then
            numColor = "NULL"
            co_codEmpresa = "NULL"
        End If
        If co_codEmpresa = "" Then
            co_codEmpresa = "NULL"
            numColor = "NULL"
        End If

        ' Same pairing for size number and size company: an empty value on either side nulls both.
        If numtalle = "" Then
            numtalle = "NULL"
            ta_codempresa = "NULL"
        End If
        If ta_codempresa = "" Then
            ta_codempresa = "NULL"
            numtalle = "NULL"
        End If

        ' An empty price-list order is sent as "0" instead of an empty string.
        If ordenListaPrecio = "" Then
            ordenListaPrecio = "0"
        End If

        ' An empty scale code is stored as "0".
        If CodigoBalanza = "" Then
            CodigoBalanza = "0"
        End If


        ' The transaction is begun on sqlc only after ser.Abrir has been given the connection,
        ' since BeginTransaction needs an open connection; the name "InsertarProducto" is reused
        ' by the Rollback below.
        Me.ser.Abrir(Me.sqlc)
        Me.myTrans = Me.sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "InsertarProducto")
        ' The command must be bound to both the connection and the transaction; a command on a
        ' connection with a pending local transaction fails if its Transaction property is not
        ' set.
        cmd.Connection = Me.sqlc
        cmd.Transaction = myTrans

        ' Stays 0 if the reader returns no row, in which case the image UPDATE below matches no
        ' product.
        Dim codigoAuto As Long

        Try
            Me.sql = ""
            ' The new code is MAX(CODPRODUCTO)+1 computed under UPDLOCK and HOLDLOCK inside the
            ' transaction, so concurrent inserts wait instead of reading the same maximum; e.g.
            ' with 41 as the current maximum the product gets 42, and an empty table yields 1.
            Me.sql = "DECLARE @CODIGO AS NUMERIC(18) SET @CODIGO = (SELECT ISNULL(MAX(CODPRODUCTO), 0) + 1 FROM PRODUCTOS WITH (UPDLOCK, HOLDLOCK)) " & _
                                "INSERT INTO PRODUCTOS(CODPRODUCTO, CODRUBRO, CODFAMILIA, CODLINEA, NUMCOLOR, COL_CODEMPRESA, NUMTALLE, TAL_CODEMPRESA, " & _
                                                   "CODIVA, CODMEDIDA, CODMONEDA, CODESTADOPRODUCTO, CUENTAMERCADERIA, CUENTAVENTA, CUENTACOSTO, " & _
                                                   "CODDESCUENTO, CODUSUARIO, CODEMPRESA, DESPRODUCTO, CODIGOBARRA, COSTOANTERIOR, STOCKMINIMO, " & _
                                                   "STOCKMAXIMO, FECHAINGRESO, CODIGOORIGINAL, PRODUCTOACTIVO, ULTIMOCOSTO, PORCENCOMI, FECGRA, " & _
                                                   "CODPROVEEDOR, ORDPRE, PESOMINIMO, PESOMAXIMO, CANTIDADMAYORISTA, ACTUALIZARSTOCK, COSTOPP, PESABLE, CODIGOBALANZA, ESTADO) " & _
                                       "VALUES (@CODIGO, " & codRubro & ", " & codFamilia & ", " & _
                                             codLinea & ",  "
            ' When color is the "NULL" marker, the literal NULL is written into the SQL text;
            ' otherwise the value goes in as @NUMCOLOR.
            If numColor = "NULL" Then
                Me.sql = sql & numColor & ", "
            Else
                Me.sql = Me.sql & "@NUMCOLOR, "
                cmd.Parameters.Add(New SqlParameter("@NUMCOLOR", numColor))
            End If
            ' COL_CODEMPRESA is always a parameter; valorSql maps the "NULL" marker to
            ' DBNull.Value so the pair stays null together.
            Me.sql = Me.sql & "@COL_CODEMPRESA, "
            cmd.Parameters.Add(New SqlParameter("@COL_CODEMPRESA", valorSql(co_codEmpresa)))
            If numtalle = "NULL" Then
                Me.sql = Me.sql & numtalle & ", "
            Else
                Me.sql = Me.sql & "@NUMTALLE, "
                cmd.Parameters.Add(New SqlParameter("@NUMTALLE", numtalle))
            End If
            ' @ULTIMOCOSTO is used twice in the VALUES list, so a new product's COSTOPP starts
            ' equal to its last cost, and ESTADO always starts at 0.
            Me.sql = Me.sql & "@TAL_CODEMPRESA, " & codIva & ", " & _
                                                              codMedida & ", " & _
                                                              codMoneda & ", @CODESTADOPRODUCTO, @CUENTAMERCADERIA, " & _
                                                              "@CUENTAVENTA, @CUENTACOSTO, " & codDescuento & ", " & _
                                                              codUsuario & ", " & codEmpresa & ", @DESPRODUCTO, " & _
                                                              "@CODIGOBARRA, @COSTOANTERIOR, @STOCKMINIMO, @STOCKMAXIMO, " & _
                                                              "@FECHAINGRESO, @CODIGOORIGINAL, " & productoActivo & ", @ULTIMOCOSTO, " & _
                                                              "@PORCENCOMI, GETDATE(), " & codProveedor & ", @ORDPRE, @PESOMINIMO, " & _
                                                              "@PESOMAXIMO, @CANTIDADMAYORISTA, " & actualizarStock & ", @ULTIMOCOSTO, " & pesable & ", @CODIGOBALANZA , 0 )"
            cmd.Parameters.Add(New SqlParameter("@TAL_CODEMPRESA", valorSql(ta_codempresa)))
            cmd.Parameters.Add(New SqlParameter("@CODESTADOPRODUCTO", valorSql(codEstadoProducto)))
            cmd.Parameters.Add(New SqlParameter("@CUENTAMERCADERIA", valorSql(cuentaMercaderia)))
            cmd.Parameters.Add(New SqlParameter("@CUENTAVENTA", valorSql(cuentaVenta)))
            cmd.Parameters.Add(New SqlParameter("@CUENTACOSTO", valorSql(cuentaCosto)))
            cmd.Parameters.Add(New SqlParameter("@COSTOANTERIOR", valorSql(costoAnterior)))
            cmd.Parameters.Add(New SqlParameter("@STOCKMINIMO", valorSql(stockMinimo)))
            cmd.Parameters.Add(New SqlParameter("@STOCKMAXIMO", valorSql(stockMaximo)))
            cmd.Parameters.Add(New SqlParameter("@ULTIMOCOSTO", valorSql(ultimoCosto)))
            cmd.Parameters.Add(New SqlParameter("@PORCENCOMI", valorSql(porcenComi)))
            cmd.Parameters.Add(New SqlParameter("@ORDPRE", valorSql(ordenListaPrecio)))
            cmd.Parameters.Add(New SqlParameter("@PESOMINIMO", valorSql(pesoMinimo)))
            cmd.Parameters.Add(New SqlParameter("@PESOMAXIMO", valorSql(pesoMaximo)))
            cmd.Parameters.Add(New SqlParameter("@CANTIDADMAYORISTA", valorSql(cantidadMayorista)))
            ' Appending "" turns a Nothing argument into an empty string, so these parameters
            ' never carry a null reference.
            cmd.Parameters.Add(New SqlParameter("@DESPRODUCTO", desProducto & ""))
            cmd.Parameters.Add(New SqlParameter("@CODIGOBARRA", codigoBarra & ""))
            cmd.Parameters.Add(New SqlParameter("@FECHAINGRESO", fechaIngreso & ""))
            cmd.Parameters.Add(New SqlParameter("@CODIGOORIGINAL", codigoOriginal & ""))
            cmd.Parameters.Add(New SqlParameter("@CODIGOBALANZA", CodigoBalanza & ""))


            ' The trailing SELECT runs in the same batch as the INSERT and returns the generated
            ' code, which is why the command is executed as a reader.
            sql = sql & "SELECT @CODIGO AS CODIGO "

            cmd.CommandText = sql

            ' The reader is closed before the image update because a connection cannot run another
            ' command while a reader is open on it, unless multiple active result sets are
            ' enabled.
            dr = cmd.ExecuteReader
            If dr.HasRows Then
                dr.Read()
                codigoAuto = dr.Item("CODIGO")
                dr.Close()
            End If

            'Colocamos la imagen en la base de datos
            If direccionImagen <> "" Then

                ' The whole file is read into memory; ReDim with Length - 1 as upper bound gives
                ' exactly Length bytes, e.g. a 2048-byte file gives datos(0 To 2047).
                file = New FileStream(direccionImagen, FileMode.Open)
                ReDim datos(file.Length - 1)
                file.Read(datos, 0, file.Length)
                sql = ""

                ' The insert parameters are still in cmd.Parameters at this point, because they
                ' are cleared only in Finally; the UPDATE only uses @IMAGEN.
                sql = "UPDATE PRODUCTOS SET IMAGEN = @IMAGEN WHERE CODPRODUCTO = " & codigoAuto & " "

                cmd.CommandText = sql
                ' SqlDbType.Image sends the byte array as binary data.
                cmd.Parameters.Add("@IMAGEN", SqlDbType.Image)
                cmd.Parameters("@IMAGEN").Value = datos
                cmd.ExecuteNonQuery()


                file.Close()
            Else
                ' Without an image path the IMAGEN column is set to NULL explicitly.
                sql = ""
                sql = "UPDATE PRODUCTOS SET IMAGEN = NULL WHERE CODPRODUCTO = " & codigoAuto & " "
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()
            End If
            'Fin del insert de la imagen

            Me.auditoria.InsertarTabla("Producto", "Codigo de Barra = " & codigoBarra & " Codigo Original = " & codigoOriginal & " ", _
                                  "Codigo Familia = " & numFamilia & " Codigo Linea =  " & _
                                  numLinea & " Codigo Rubro =  " & numRubro & _
                                  "  Descripcion =  " & desProducto & " ", _
                                  1, 0, 0, codUsuario, codEmpresa, cmd)

            ' The audit row has already been written through cmd, inside this transaction, so
            ' committing here saves product, image and audit together.
            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                ' If the rollback itself fails and the transaction still has a connection, the
                ' method returns False without showing the original error; otherwise the error is
                ' shown in a MsgBox.
                myTrans.Rollback("InsertarProducto")
            Catch exRoll As Exception
                If Not myTrans.Connection Is Nothing Then
                    Return False
                End If
            End Try
            MsgBox(ex.ToString)
            Return False
        Finally
            ' Clearing the parameters lets the next call on the shared command start without
            ' leftover names; a duplicate parameter name would make that call fail.
            cmd.Parameters.Clear()
            Me.ser.Cerrar(Me.sqlc)
        End Try
    End Function

    ''' <summary>
    ''' Updates every column of product codigo and its image in one transaction, then audits through
    ''' the same command, returning True only after the commit.
    ''' </summary>
    Public Function Modificar(ByVal codigo As Long, ByVal codigoOriginal As String, ByVal codProveedor As Long, ByVal codFamilia As Long, _
                                    ByVal codLinea As Long, ByVal codRubro As Long, ByVal numColor As String, ByVal co_codEmpresa As String, _
                                    ByVal numtalle As String, ByVal ta_codempresa As String, ByVal codIva As Integer, _
                                    ByVal codMedida As Integer, ByVal codEstadoProducto As String, ByVal codMoneda As Integer, ByVal codDescuento As Integer, _
                                    ByVal cuentaMercaderia As String, ByVal cuentaVenta As String, ByVal cuentaCosto As String, _
                                    ByVal desProducto As String, ByVal fechaIngreso As String, ByVal productoActivo As Integer, ByVal ultimoCosto As String, _
                                    ByVal costoAnterior As String, ByVal costoPromedio As String, ByVal porcenComi As String, ByVal stockMinimo As String, ByVal stockMaximo As String, _
                                    ByVal pesoMinimo As String, ByVal pesoMaximo As String, ByVal cantidadMayorista As String, ByVal actualizarStock As Integer, ByVal codigoBarra As String, _
                                    ByVal numFamilia As String, ByVal numLinea As String, ByVal numRubro As String, ByVal ordenListaPrecio As String, _
                                    ByVal codUsuario As Long, ByVal codEmpresa As Long, ByVal pesable As Long, ByVal CodigoBalanza As String, Optional ByVal direccionImagen As String = "") As Boolean


        ' These normalizations match Insertar: -1 becomes 1, zero accounts become the "NULL"
        ' marker, and color and size are nulled as pairs.
        If productoActivo = -1 Then
            productoActivo = 1
        End If

        If cuentaMercaderia = 0 Then
            cuentaMercaderia = "NULL"
        End If
        If cuentaVenta = 0 Then
            cuentaVenta = "NULL"
        End If
        If cuentaCosto = 0 Then
            cuentaCosto = "NULL"
        End If
        If codigoOriginal = "" Then
            codigoOriginal = ""
        End If

        If numColor = "" Then
            numColor = "NULL"
            co_codEmpresa = "NULL"
        End If
        If co_codEmpresa = "" Then
            co_codEmpresa = "NULL"
            numColor = "NULL"
        End If

        If numtalle = "" Then
            numtalle = "NULL"
            ta_codempresa = "NULL"
        End If
        If ta_codempresa = "" Then
            ta_codempresa = "NULL"
            numtalle = "NULL"
        End If

        ' Unlike Insertar, CodigoBalanza is not replaced by "0" here, so an empty scale code is
        ' saved as an empty string.
        If ordenListaPrecio = "" Then
            ordenListaPrecio = "0"
        End If

        ' The transaction name "ModificarProducto" must match the one passed to Rollback below.
        Me.ser.Abrir(Me.sqlc)
        Me.myTrans = Me.sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "ModificarProducto")
        cmd.Connection = Me.sqlc
        cmd.Transaction = myTrans

        Try
            Me.sql = ""
            ' The statement is built in pieces because color and size may be written as literal
            ' NULL or as parameters, as in Insertar.
            Me.sql = "UPDATE PRODUCTOS SET CODIGOBARRA = @CODIGOBARRA, CODRUBRO = " & codRubro & ", CODFAMILIA = " & _
                            codFamilia & ", CODLINEA = " & codLinea & ", "
            cmd.Parameters.Add(New SqlParameter("@CODIGOBARRA", codigoBarra & ""))
            If numColor = "NULL" Then
                Me.sql = sql & "NUMCOLOR = " & numColor & ", "
            Else
                Me.sql = Me.sql & "NUMCOLOR = @NUMCOLOR, "
                cmd.Parameters.Add(New SqlParameter("@NUMCOLOR", numColor))
            End If
            Me.sql = sql & "COL_CODEMPRESA = @COL_CODEMPRESA, "
            cmd.Parameters.Add(New SqlParameter("@COL_CODEMPRESA", valorSql(co_codEmpresa)))
            If numtalle = "NULL" Then
                Me.sql = Me.sql & "NUMTALLE = " & numtalle & ", "
            Else
                Me.sql = Me.sql & "NUMTALLE = @NUMTALLE, "
                cmd.Parameters.Add(New SqlParameter("@NUMTALLE", numtalle))
            End If
            ' COSTOPP comes from the separate costoPromedio argument, FECGRA is refreshed with the
            ' server time, and ESTADO is reset to 0 on every modification.
            Me.sql = sql & "TAL_CODEMPRESA = @TAL_CODEMPRESA, CODIVA = " & codIva & ", " & _
                            "CODMEDIDA = " & codMedida & ", CODMONEDA = " & codMoneda & ", " & _
                            "CODESTADOPRODUCTO = @CODESTADOPRODUCTO, CUENTAMERCADERIA = @CUENTAMERCADERIA, " & _
                            "CUENTAVENTA = @CUENTAVENTA, CUENTACOSTO = @CUENTACOSTO, " & _
                            "CODDESCUENTO = " & codDescuento & ", CODUSUARIO = " & codUsuario & ", " & _
                            "CODEMPRESA = " & codEmpresa & ", DESPRODUCTO = @DESPRODUCTO, " & _
                            "COSTOANTERIOR = @COSTOANTERIOR, " & _
                            "ULTIMOCOSTO  = @ULTIMOCOSTO, COSTOPP  = @COSTOPP, " & _
                            "STOCKMINIMO = @STOCKMINIMO, STOCKMAXIMO = @STOCKMAXIMO, " & _
                            "FECHAINGRESO = @FECHAINGRESO, " & _
                            "CODIGOORIGINAL = @CODIGOORIGINAL, " & _
                            "CODPROVEEDOR = " & codProveedor & ",  PRODUCTOACTIVO = " & productoActivo & ", " & _
                            "ORDPRE = @ORDPRE, PORCENCOMI = @PORCENCOMI, " & _
                            "PESOMINIMO = @PESOMINIMO, PESOMAXIMO = @PESOMAXIMO, " & _
                            "CANTIDADMAYORISTA =  @CANTIDADMAYORISTA, " & _
                            "ACTUALIZARSTOCK =  " & actualizarStock & ", " & _
                            "PESABLE =  " & pesable & ", CODIGOBALANZA =  @CODIGOBALANZA, " & _
                            "FECGRA = GETDATE(), ESTADO = 0 " & _
                            "WHERE CODPRODUCTO = " & codigo & ""
            cmd.Parameters.Add(New SqlParameter("@TAL_CODEMPRESA", valorSql(ta_codempresa)))
            cmd.Parameters.Add(New SqlParameter("@CODESTADOPRODUCTO", valorSql(codEstadoProducto)))
            cmd.Parameters.Add(New SqlParameter("@CUENTAMERCADERIA", valorSql(cuentaMercaderia)))
            cmd.Parameters.Add(New SqlParameter("@CUENTAVENTA", valorSql(cuentaVenta)))
            cmd.Parameters.Add(New SqlParameter("@CUENTACOSTO", valorSql(cuentaCosto)))
            cmd.Parameters.Add(New SqlParameter("@COSTOANTERIOR", valorSql(costoAnterior)))
            cmd.Parameters.Add(New SqlParameter("@ULTIMOCOSTO", valorSql(ultimoCosto)))
            cmd.Parameters.Add(New SqlParameter("@COSTOPP", valorSql(costoPromedio)))
            cmd.Parameters.Add(New SqlParameter("@STOCKMINIMO", valorSql(stockMinimo)))
            cmd.Parameters.Add(New SqlParameter("@STOCKMAXIMO", valorSql(stockMaximo)))
            cmd.Parameters.Add(New SqlParameter("@ORDPRE", valorSql(ordenListaPrecio)))
            cmd.Parameters.Add(New SqlParameter("@PORCENCOMI", valorSql(porcenComi)))
            cmd.Parameters.Add(New SqlParameter("@PESOMINIMO", valorSql(pesoMinimo)))
            cmd.Parameters.Add(New SqlParameter("@PESOMAXIMO", valorSql(pesoMaximo)))
            cmd.Parameters.Add(New SqlParameter("@CANTIDADMAYORISTA", valorSql(cantidadMayorista)))
            cmd.Parameters.Add(New SqlParameter("@DESPRODUCTO", desProducto & ""))
            cmd.Parameters.Add(New SqlParameter("@FECHAINGRESO", fechaIngreso & ""))
            cmd.Parameters.Add(New SqlParameter("@CODIGOORIGINAL", codigoOriginal & ""))
            cmd.Parameters.Add(New SqlParameter("@CODIGOBALANZA", CodigoBalanza & ""))

            cmd.CommandText = Me.sql
            ' ExecuteNonQuery is used because no generated value has to come back; the product
            ' code is already known.
            cmd.ExecuteNonQuery()

            'Colocamos la imagen en la base de datos
            If direccionImagen <> "" Then

                ' The image is read and stored exactly as in Insertar, keyed by the given codigo.
                file = New FileStream(direccionImagen, FileMode.Open)
                ReDim datos(file.Length - 1)
                file.Read(datos, 0, file.Length)
                sql = ""

                sql = "UPDATE PRODUCTOS SET IMAGEN = @IMAGEN WHERE CODPRODUCTO = " & codigo & ""

                cmd.CommandText = sql
                cmd.Parameters.Add("@IMAGEN", SqlDbType.Image)
                cmd.Parameters("@IMAGEN").Value = datos
                cmd.ExecuteNonQuery()


                file.Close()
            Else
                sql = ""
                sql = "UPDATE PRODUCTOS SET IMAGEN = NULL WHERE CODPRODUCTO = " & codigo & ""
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()
            End If
            'Fin del insert de la imagen

            Me.auditoria.InsertarTabla("Producto", "Codigo de Barra = " & codigoBarra & " Codigo Original = " & codigoOriginal & " ", _
                                  "Codigo Familia = " & numFamilia & " Codigo Linea =  " & _
                                  numLinea & "  Codigo Rubro =  " & numRubro & _
                                  "  Descripcion =  " & desProducto & " ", _
                                  0, 1, 0, codUsuario, codEmpresa, cmd)

            ' Product update, image update and audit row are committed together; any exception
            ' before this point reaches the rollback.
            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback("ModificarProducto")
            Catch exRoll As Exception
                ' A rollback failure while the transaction still has a connection returns False
                ' without the MsgBox.
                If Not myTrans.Connection Is Nothing Then
                    Return False
                End If
            End Try
            MsgBox(ex.ToString)
            Return False
        Finally
            ' The parameter collection is emptied for the next call that reuses the shared
            ' command.
            cmd.Parameters.Clear()
            Me.ser.Cerrar(Me.sqlc)
        End Try
    End Function

    ''' <summary>
    ''' Deletes product codigo and writes an audit row with the delete flag, both in one
    ''' transaction; the description arguments are used only for the audit text.
    ''' </summary>
    Public Function Eliminar(ByVal codigo As Long, ByVal codigoBarra As String, ByVal codigoOriginal As String, _
                             ByVal desProducto As String, ByVal numFamilia As String, _
                             ByVal numLinea As String, ByVal numRubro As String, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean

        ' The transaction name "EliminarProducto" is reused by the rollback below.
        Me.ser.Abrir(Me.sqlc)
        Me.myTrans = Me.sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "EliminarProducto")
        cmd.Connection = Me.sqlc
        cmd.Transaction = myTrans

        Try
            Me.sql = ""
            ' The code is placed directly in the text, so no parameters are added and no parameter
            ' clearing is needed in Finally.
            Me.sql = "DELETE FROM PRODUCTOS WHERE CODPRODUCTO = " & codigo & " "

            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            Me.auditoria.InsertarTabla("Producto", "Codigo de Barra = " & codigoBarra & " Codigo Original = " & codigoOriginal & " ", _
                               "Codigo Familia = " & numFamilia & " Codigo Linea =  " & _
                               numLinea & " Codigo Rubro =  " & numRubro & _
                               "  Descripcion =  " & desProducto & " ", _
                               0, 0, 1, codUsuario, codEmpresa, cmd)

            ' The audit row is written through cmd before the commit, so both are saved or neither
            ' is.
            myTrans.Commit()
            Return True
        Catch ex As Exception
            ' Unlike Insertar and Modificar, failures here are not shown to the user; the caller
            ' only receives False.
            Try
                myTrans.Rollback("EliminarProducto")
            Catch exRoll As Exception
                If Not myTrans.Connection Is Nothing Then
                    Return False
                End If
            End Try

            Return False
        Finally
            Me.ser.Cerrar(Me.sqlc)
        End Try
    End Function

    ''' <summary>
    ''' Returns the product codes of company codigo, filtered by family (1), line (2) or rubro (3)
    ''' using codigo_Filtro; filtro 0 ignores codigo_Filtro.
    ''' </summary>
    Public Function DsRecorrerCodigo(ByVal codigo As Long, ByVal filtro As Byte, ByVal codigo_Filtro As Long) As DataTable
        ' Rows are cleared but the columns from a previous fill remain, so repeated calls keep the
        ' same schema.
        Me.dtCodigo.Rows.Clear()
        Me.ser.Abrir(Me.sqlc)
        Me.da = New SqlDataAdapter
        Me.sql = ""

        ' Any filtro other than 0 to 3 leaves the command text empty, so the fill fails and the
        ' exception is rethrown to the caller.
        Select Case filtro
            Case 0
                Me.sql = "SELECT CODPRODUCTO FROM PRODUCTOS WHERE CODEMPRESA = " & codigo & ""
            Case 1
                Me.sql = "SELECT CODPRODUCTO FROM PRODUCTOS WHERE CODEMPRESA = " & codigo & " AND " & _
                        "CODFAMILIA = " & codigo_Filtro
            Case 2
                Me.sql = "SELECT CODPRODUCTO FROM PRODUCTOS WHERE CODEMPRESA = " & codigo & " AND " & _
                        "CODLINEA = " & codigo_Filtro
            Case 3
                Me.sql = "SELECT CODPRODUCTO FROM PRODUCTOS WHERE CODEMPRESA = " & codigo & " AND " & _
                        "CODRUBRO = " & codigo_Filtro
        End Select

        Try
            Me.cmd.Connection = Me.sqlc
            Me.cmd.CommandText = sql
            Me.da = New SqlDataAdapter(cmd)
            da.Fill(Me.dtCodigo)
        Catch ex As Exception
            ' The exception is passed to the caller, while Finally still hands the connection back
            ' to ser.Cerrar.
            Throw

        Finally
            Me.ser.Cerrar(Me.sqlc)
        End Try
        Return Me.dtCodigo
    End Function

    ''' <summary>
    ''' Loads one product row with its related codes and descriptions into dtDescripcion.
    ''' </summary>
    Public Function DsRecorrerDescripcion(ByVal codigo As Long) As DataTable
        Me.dtDescripcion.Rows.Clear()
        Me.ser.Abrir(Me.sqlc)
        Me.sql = ""

        ' The INNER JOINs mean a product whose rubro, family, line, IVA, unit, currency, discount
        ' or state is missing returns no row; talle, color, supplier and the three accounts use
        ' LEFT JOINs and fall back to '' or 0 through ISNULL.
        Me.sql = " SELECT P.CODPRODUCTO AS CODPRODUCTO, " & _
                  " RTRIM(P.CODIGOBARRA) AS CODIGOBARRA, RTRIM(P.CODIGOORIGINAL) AS CODIGOORIGINAL, " & _
                  " RTRIM(P.DESPRODUCTO) AS DESPRODUCTO, " & _
                  " CONVERT(VARCHAR(10), P.FECHAINGRESO, 103) AS FECHAINGRESO, P.PRODUCTOACTIVO AS PRODUCTOACTIVO, " & _
                  " ISNULL(P.COSTOANTERIOR, 0) AS COSTOANTERIOR, " & _
                  " ISNULL(P.ULTIMOCOSTO, 0) AS ULTIMOCOSTO, " & _
                  " ISNULL(P.COSTOPP, 0) AS COSTOPROMEDIO, " & _
                  " ISNULL(P.PORCENCOMI, 0) AS PORCENCOMI, " & _
                  " ISNULL(P.ORDPRE, 0) AS ORDENPRECIO, " & _
                  " ISNULL(P.STOCKMAXIMO, 0) AS STOCKMAXIMO,ISNULL(P.STOCKMINIMO, 0) AS STOCKMINIMO, " & _
                  " ISNULL(P.PESOMAXIMO, 0) AS PESOMAXIMO,ISNULL(P.PESOMINIMO, 0) AS PESOMINIMO, " & _
                  " ISNULL(P.CANTIDADMAYORISTA, 0) AS CANTIDADMAYORISTA, " & _
                  " ISNULL(PRO.CODPROVEEDOR,0) AS CODPROVEEDOR, " & _
                  " ISNULL(RTRIM(PRO.NUMPROVEEDOR),'')  AS NUMPROVEEDOR, " & _
                  " ISNULL(RTRIM(PRO.APELLIDO)+' '+ RTRIM(PRO.NOMBRE),'') AS DESPROVEEDOR, " & _
                  " ISNULL(P.CUENTAMERCADERIA, 0) AS CUENTAMERCADERIA, " & _
                  " ISNULL(RTRIM(CM.NUMPLANCUENTA),'') AS NUMPLANCUENTAMERCADERIA, " & _
                  " ISNULL(RTRIM(CM.DESPLANCUENTA),'') AS DESPLANCUENTAMERCADERIA, " & _
                  " ISNULL(P.CUENTAVENTA, 0) AS CUENTAVENTA, " & _
                  " ISNULL(RTRIM(CV.NUMPLANCUENTA),'') AS NUMPLANCUENTAVENTA, " & _
                  " ISNULL(RTRIM(CV.DESPLANCUENTA),'') AS DESPLANCUENTAVENTA, " & _
                  " ISNULL(P.CUENTACOSTO, 0) AS CUENTACOSTO, " & _
                  " ISNULL(RTRIM(CC.NUMPLANCUENTA),'') AS NUMPLANCUENTACOSTO, " & _
                  " ISNULL(RTRIM(CC.DESPLANCUENTA),'') AS DESPLANCUENTACOSTO, " & _
                  " R.CODRUBRO AS CODRUBRO, " & _
                  " RTRIM(R.NUMRUBRO) AS NUMRUBRO, " & _
                  " RTRIM(R.DESRUBRO) AS DESRUBRO, " & _
                  " F.CODFAMILIA AS CODFAMILIA, " & _
                  " RTRIM(F.NUMFAMILIA) AS NUMFAMILIA, " & _
                  " RTRIM(F.DESFAMILIA) AS DESFAMILIA, " & _
                  " L.CODLINEA AS CODLINEA, " & _
                  " RTRIM(L.NUMLINEA) AS NUMLINEA, " & _
                  " RTRIM(L.DESLINEA) AS DESLINEA, " & _
                  " ISNULL(RTRIM(CO.NUMCOLOR), '') AS NUMCOLOR, " & _
                  " ISNULL(RTRIM(CO.DESCOLOR), '') AS DESCOLOR, " & _
                  " ISNULL(CO.CODEMPRESA, 0) AS CO_CODEMPRESA, " & _
                  " ISNULL(RTRIM(TA.NUMTALLE), '') AS NUMTALLE, " & _
                  " ISNULL(RTRIM(TA.DESTALLE), '') AS DESTALLE, " & _
                  " ISNULL(TA.CODEMPRESA, 0) AS TA_CODEMPRESA, " & _
                  " I.CODIVA AS CODIVA, " & _
                  " RTRIM(I.NUMIVA) AS NUMIVA, " & _
                  " RTRIM(I.DESIVA) AS DESIVA, " & _
                  " ME.CODMEDIDA AS CODMEDIDA, " & _
                  " RTRIM(ME.NUMMEDIDA) AS NUMMEDIDA, " & _
                  " RTRIM(ME.DESMEDIDA) AS DESMEDIDA, " & _
                  " MO.CODMONEDA AS CODMONEDA, " & _
                  " RTRIM(MO.NUMMONEDA) AS NUMMONEDA, " & _
                  " RTRIM(MO.DESMONEDA) AS DESMONEDA, " & _
                  " E.CODESTADOPRODUCTO AS CODESTADOPRODUCTO, " & _
                  " RTRIM(E.NUMESTADOPRODUCTO) AS NUMESTADOPRODUCTO, " & _
                  " RTRIM(E.DESESTADOPRODUCTO) AS DESESTADOPRODUCTO, " & _
                  " D.CODDESCUENTO AS CODDESCUENTO, " & _
                  " RTRIM(D.NUMDESCUENTO) AS NUMDESCUENTO, " & _
                  " D.PORCENTAJEDESCUENTO AS PORCENTAJEDESCUENTO, " & _
                      " P.ACTUALIZARSTOCK, " & _
                      " P.PESABLE, P.CODIGOBALANZA, " & _
                  " ISNULL(IMAGEN, '') AS IMAGEN " & _
                  " FROM PRODUCTOS P INNER JOIN RUBRO R ON P.CODRUBRO = R.CODRUBRO " & _
                  " INNER JOIN FAMILIA F ON P.CODFAMILIA = F.CODFAMILIA " & _
                  " INNER JOIN LINEA L ON P.CODLINEA = L.CODLINEA " & _
                  " INNER JOIN IVA I ON P.CODIVA = I.CODIVA " & _
                  " INNER JOIN UNIDADMEDIDA ME ON P.CODMEDIDA = ME.CODMEDIDA " & _
                  " INNER JOIN MONEDA MO ON P.CODMONEDA = MO.CODMONEDA " & _
                  " INNER JOIN DESCUENTOPRODUCTO D ON P.CODDESCUENTO = D.CODDESCUENTO " & _
                  " INNER JOIN ESTADOPRODUCTO E ON P.CODESTADOPRODUCTO = E.CODESTADOPRODUCTO " & _
                  " LEFT OUTER JOIN TALLE TA ON P.NUMTALLE = TA.NUMTALLE AND TA.CODEMPRESA = P.CODEMPRESA " & _
                  " LEFT OUTER JOIN COLOR CO ON P.NUMCOLOR = CO.NUMCOLOR AND CO.CODEMPRESA = P.CODEMPRESA " & _
                  " LEFT OUTER JOIN PROVEEDOR PRO ON P.CODPROVEEDOR = PRO.CODPROVEEDOR " & _
                  " LEFT OUTER JOIN PLANCUENTAS CM ON P.CUENTAMERCADERIA = CM.CODPLANCUENTA " & _
                  " LEFT OUTER JOIN PLANCUENTAS CV ON P.CUENTAVENTA = CV.CODPLANCUENTA " & _
                  " LEFT OUTER JOIN PLANCUENTAS CC ON P.CUENTACOSTO = CC.CODPLANCUENTA " & _
                  " WHERE P.CODPRODUCTO = " & codigo & ""

        ' On error the message box is shown and the table is returned empty instead of throwing.
        Try
            Me.cmd.Connection = Me.sqlc
            Me.cmd.CommandText = Me.sql
            Me.da = New SqlDataAdapter(cmd)
            Me.da.Fill(Me.dtDescripcion)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            Me.ser.Cerrar(Me.sqlc)
        End Try
        Return Me.dtDescripcion
    End Function

    ''' <summary>
    ''' Turns the "NULL" marker used throughout this class into DBNull.Value; any other string,
    ''' including an empty one, is sent unchanged.
    ''' </summary>
    Private Function valorSql(ByVal valor As String) As Object
        If valor = "NULL" Then
            Return DBNull.Value
        End If
        Return valor
    End Function

    ''' <summary>
    ''' Formats a price for the scale file as digits only: "12,50" becomes "12.50", is 5 long so it
    ''' skips Truncar, and loses the point to give "1250"; the output depends on the culture used by
    ''' ToString.
    ''' </summary>
    Private Function decimalToSql(ByVal valor As Decimal) As String
        Dim numero As String
        numero = valor.ToString
        ' The first Replace removes "." and the second changes "," to ".", so under a culture that
        ' writes "12.50" the point is dropped at once and the result is also "1250".
        numero = numero.Replace(".", "").Replace(",", ".")
        If numero.Trim.Length > 5 Then
            numero = CADENAS.Truncar(numero, 5)
        End If
        numero = numero.Replace(".", "")
        Return numero
    End Function

    ''' <summary>
    ''' Removes apostrophes and dots and fits the description to 26 characters for the scale record;
    ''' shorter texts are trimmed and padded with spaces.
    ''' </summary>
    Private Function recorte(ByVal descripcion As String) As String
        descripcion = descripcion.ToString
        descripcion = descripcion.Replace("'", "")
        descripcion = descripcion.Replace(".", "")
        If descripcion.Trim.Length > 26 Then
            descripcion = CADENAS.Truncar(descripcion, 26)
        Else
            Dim longitudcadena As Integer = descripcion.Trim.Length
            Dim cadena As String
            Dim cadenalongitud As Integer
            ' The padding count is 26 minus the trimmed length, e.g. a trimmed 10-character
            ' description gives 16.
            Dim interbalores As Integer = 26 - longitudcadena
            cadena = "                          "
            cadena = CADENAS.Truncar(cadena, interbalores)
            descripcion = descripcion.Trim & cadena
            cadenalongitud = descripcion.Length
        End If
        Return descripcion
    End Function

    ''' <summary>
    ''' Returns the characters at positions 1 and 2 when the trimmed text is longer than 2, skipping
    ''' the first one, e.g. "015" gives "15"; texts of 2 or fewer characters are returned unchanged.
    ''' </summary>
    Private Function recorte2(ByVal descripcion As String) As String
        descripcion = descripcion.ToString
        If descripcion.Trim.Length > 2 Then
            descripcion = descripcion.Substring(1, 2)
        End If
        Return descripcion
    End Function

    ''' <summary>
    ''' Fits a code to 5 characters, left-padding shorter values with zeros built from the "00000"
    ''' string and CADENAS.Truncar.
    ''' </summary>
    Private Function recorte3(ByVal descripcion As String) As String
        descripcion = descripcion.ToString
        If descripcion.Trim.Length > 5 Then
            descripcion = CADENAS.Truncar(descripcion, 5)
        Else
            Dim longitudCadena As Integer = descripcion.Length
            Dim cadena As String
            ' The shortfall uses the untrimmed length, e.g. "42" gives 3 zeros to prepend.
            Dim interbalores As Integer = 5 - longitudCadena
            cadena = "00000"
            cadena = CADENAS.Truncar(cadena, interbalores)
            descripcion = cadena & descripcion
        End If
        Return descripcion

    End Function

    Private Function recorte4(ByVal descripcion As String) As String
        descripcion = descripcion.ToString
        If descripcion.Trim.Length > 5 Then
            descripcion = CADENAS.Truncar(descripcion, 5)
        Else
            Dim longitudCadena As Integer = descripcion.Length
            Dim cadena As String
            Dim interbalores As Integer = 5 - longitudCadena
            cadena = "     "
            cadena = CADENAS.Truncar(cadena, interbalores)
            descripcion = cadena & descripcion & cadena
        End If
        Return descripcion

    End Function

    ''' <summary>
    ''' Like recorte3 but for 6 characters; here both the shortfall and the result use the trimmed
    ''' text, e.g. "1234" gives 2 zeros in front.
    ''' </summary>
    Private Function recorte5(ByVal descripcion As String) As String
        descripcion = descripcion.ToString
        If descripcion.Trim.Length > 6 Then
            descripcion = CADENAS.Truncar(descripcion, 6)
        Else
            Dim longitudcadena As Integer = descripcion.Trim.Length
            Dim cadena As String
            Dim interbalores As Integer = 6 - longitudcadena
            cadena = "000000"
            cadena = CADENAS.Truncar(cadena, interbalores)
            descripcion = cadena & descripcion.Trim
        End If

        Return descripcion
    End Function

    ''' <summary>
    ''' Writes a scale file grouped by line: a SEC and FAM header per group, then one PLU line per
    ''' pesable product of that line and family, and reports the result through mensaje.
    ''' </summary>
    Public Function ExportarCodigotxt(ByVal direccion As String, ByVal codEmpresa As Long, ByVal condiciones As String, ByRef mensaje As String) As Boolean
        Try

            Dim richTextBox As New RichTextBox
            richTextBox.Text = ""

            Dim op As Integer
            Dim cabezal As Integer
            Me.dtDescripcion.Clear()
            Me.dtdetalle.Clear()
            ' Grouping is by NUMLINEA with MAX on the other columns, so each group yields one line
            ' code and one family code; condiciones is appended right after the company filter and
            ' must start with its own " AND".
            Me.sql = " SELECT MAX(L.CODLINEA)AS LINEA , " & _
            " MAX(RTRIM(L.NUMLINEA)) AS NUMLINEA , " & _
            " MAX(RTRIM(UPPER(L.DESLINEA))) AS DESLINEA ,   " & _
            "  MAX(F.CODFAMILIA)AS FAMILIA , " & _
            " MAX(RTRIM(F.NUMFAMILIA)) AS NUMFAMILIA , " & _
            " MAX(RTRIM(F.DESFAMILIA)) AS DESFAMILIA   " & _
            " FROM PRODUCTOS P   " & _
            "  INNER JOIN FAMILIA F ON F.CODFAMILIA = P.CODFAMILIA   " & _
            "   INNER JOIN LINEA L ON L.CODLINEA = P.CODLINEA   " & _
            "  WHERE P.CODEMPRESA = " & codEmpresa & condiciones & _
            " AND (SELECT COUNT (CODPRODUCTO)  FROM PRODUCTOS WHERE CODLINEA = L.CODLINEA AND PESABLE = 1) > 0  GROUP BY  L.NUMLINEA "

            Me.ser.Abrir(Me.sqlc)
            Try
                Me.cmd.Connection = Me.sqlc
                Me.cmd.CommandText = sql
                Me.da = New SqlDataAdapter(cmd)
                da.Fill(Me.dtDescripcion)
            Catch ex As Exception
                MsgBox(ex.ToString)
            End Try
            ' An empty result is not an error: mensaje explains it and the method returns True
            ' without writing a file.
            If Me.dtDescripcion.Rows.Count = 0 Then
                mensaje = "No existen registros para la exportación"
                Return True
            End If
            'Agregamos el cabezal del archivo para la balanza
            richTextBox.AppendText("#Archivo generado..." & vbNewLine)
            richTextBox.AppendText("#Exportación de Pedidos" & vbNewLine)
            richTextBox.AppendText("#Total de registros exportados = " & Me.dtDescripcion.Rows.Count & vbNewLine)
            richTextBox.AppendText("#Fecha y hora de exportación = " & Now.ToString & vbNewLine)
            richTextBox.AppendText(vbNewLine)

            ' Each header row drives its own detail query, so the connection stays open for the
            ' whole loop until Finally.
            For cabezal = 0 To Me.dtDescripcion.Rows.Count - 1
                With Me.dtDescripcion
                    richTextBox.AppendText("SEC ," & recorte2(.Rows(cabezal).Item("NUMLINEA")) & ", " & .Rows(cabezal).Item("DESLINEA") & "  " & vbNewLine)
                    richTextBox.AppendText("FAM ," & recorte2(.Rows(cabezal).Item("NUMFAMILIA")) & ", " & .Rows(cabezal).Item("DESFAMILIA") & "  " & vbNewLine)
                End With

                ' The price is the sale price times the IVA coefficient rounded to whole units,
                ' and PESABLE is mapped to 'PE' for 1 or 'NP' for 0.
                Me.sql = " SELECT RTRIM(L.NUMLINEA) AS NUMLINEA , L.DESLINEA ,RTRIM(F.NUMFAMILIA) AS NUMFAMILIA,F.DESFAMILIA , " & _
                     " ISNULL(P.CODIGOORIGINAL,0) AS CODIGOBARRA, ISNULL(P.CODIGOBALANZA,0) AS CODIGOBALANSA, RTRIM(P.DESPRODUCTO) AS DESPRODUCTO , ROUND(PR.PRECIOVENTA*I.COHEFICIENTE,0)  AS PRECIO, " & _
                     " CASE  WHEN ISNULL(P.PESABLE,0) = 0 THEN 'NP' " & _
                         " WHEN ISNULL(P.PESABLE,0) = 1 THEN 'PE'  END AS PESABLE , " & _
                         " '' AS BLANCO1, '' AS BLANCO2 " & _
                      " FROM PRODUCTOS P " & _
                      " INNER JOIN FAMILIA F ON F.CODFAMILIA = P.CODFAMILIA " & _
                     " INNER JOIN LINEA L ON L.CODLINEA = P.CODLINEA " & _
                     " INNER JOIN PRECIO PR ON PR.CODPRODUCTO = P.CODPRODUCTO " & _
                     " INNER JOIN IVA I ON I.CODIVA = P.CODIVA " & _
                      " WHERE P.CODEMPRESA = " & codEmpresa & " AND P.CODLINEA = " & _
                      Me.dtDescripcion.Rows(cabezal).Item("LINEA") & " AND P.CODFAMILIA = " & Me.dtDescripcion.Rows(cabezal).Item("FAMILIA") & " AND P.PESABLE = 1 " & _
                     " ORDER BY P.DESPRODUCTO "

                ' The detail table is cleared before each fill so rows from the previous group do
                ' not repeat.
                Me.dtdetalle.Clear()
                Try
                    Me.cmd.Connection = Me.sqlc
                    Me.cmd.CommandText = sql
                    Me.da = New SqlDataAdapter(cmd)
                    da.Fill(Me.dtdetalle)
                Catch ex As Exception
                    MsgBox(ex.ToString)
                End Try
                For op = 0 To Me.dtdetalle.Rows.Count - 1
                    With Me.dtdetalle
                        Dim N As String = "N"
                        Dim coma As String = ","
                        Dim cad5espacios As String = "                       "
                        Dim ceros As String = "00000"
                        Dim cuatroceros As String = "000"
                        ' Each PLU line is comma-separated: scale code padded to 5, the constant
                        ' 3, the description padded to 26, three blank fields, the code padded to
                        ' 6, the pesable flag, the price from decimalToSql padded to 5, zero
                        ' fields, "N", and the line and family numbers cut by recorte2.
                        richTextBox.AppendText(" PLU ," & recorte3(.Rows(op).Item("CODIGOBALANSA")) & "," & 3 & ", " & recorte(.Rows(op).Item("DESPRODUCTO")) & " ," & cad5espacios & " ," & cad5espacios & ", " & cad5espacios & "," & recorte5(.Rows(op).Item("CODIGOBARRA")) & "," & .Rows(op).Item("PESABLE") & " , " & recorte3(decimalToSql(.Rows(op).Item("PRECIO"))) & ", " & ceros & "," & ceros & ", " & ceros & "," & N & " , " & cuatroceros & ", " & recorte2(.Rows(op).Item("NUMLINEA")) & "," & recorte2(.Rows(op).Item("NUMFAMILIA")) & coma & " " & vbNewLine)
                    End With
                Next
                richTextBox.AppendText(vbNewLine)
            Next

            If Not direccion.EndsWith("\") Then
                direccion = direccion & "\"
            End If
            Dim nombre As String = "BALANZA"
            ' Slashes and colons of the current date-time are replaced by hyphens because those
            ' characters are not allowed in Windows file names, so each run writes a new file.
            Dim documento As String = direccion & nombre & "-" & Now.ToString.Replace("/", "-").Replace(":", "-") & ".txt"
            ' Code page 1252 keeps accented Spanish characters as single bytes in the file.
            IO.File.WriteAllText(documento, richTextBox.Text, System.Text.Encoding.GetEncoding(1252))

            ' The count reported is the number of line groups, not the number of products written.
            mensaje = "Proceso terminado" & vbNewLine & Me.dtDescripcion.Rows.Count & " registros exportados"

            Return True

        Catch ex As Exception
            MsgBox(ex.ToString)
            mensaje = "Proceso no puede continuar"
            Return False
        Finally
            ' The connection is handed to ser.Cerrar whether the export succeeded or not.
            Me.ser.Cerrar(Me.sqlc)
        End Try
    End Function

    ''' <summary>
    ''' Writes BALANZA.txt with one fixed-width record per pesable product that has a scale code
    ''' above 0, using the price for client type 2 including IVA.
    ''' </summary>
    Public Function Exportartxt(ByVal direccion As String, ByVal codEmpresa As Long, ByVal condiciones As String) As Boolean
        Try

            Dim richTextBox As New RichTextBox
            richTextBox.Text = ""

            Dim op As Integer
            Dim codigoOriginal As String
            Dim desProducto As String
            Dim precio As Long
            Dim codigoBalanza As String
            Dim linea As String

            Me.dtDescripcion.Clear()
            Me.sql = ""
            ' condiciones is inserted after the company filter, so it must begin with " AND"; rows
            ' are ordered by scale code.
            Me.sql = " SELECT P.CODIGOORIGINAL, P.DESPRODUCTO, PR.PRECIOVENTA AS NETO, " & _
                     " PR.PRECIOVENTA * I.COHEFICIENTE AS BRUTO, P.CODIGOBALANZA " & _
                     " FROM PRODUCTOS P " & _
                     " INNER JOIN PRECIO PR ON PR.CODPRODUCTO = P.CODPRODUCTO " & _
                     " INNER JOIN IVA I ON I.CODIVA = P.CODIVA " & _
                     " WHERE P.CODEMPRESA = " & codEmpresa & condiciones & " AND PR.CODTIPOCLIENTE = 2 AND P.PESABLE = 1 AND P.CODIGOBALANZA > 0 " & _
                     " ORDER BY CODIGOBALANZA "

            Me.ser.Abrir(Me.sqlc)
            Try
                Me.cmd.Connection = Me.sqlc
                Me.cmd.CommandText = sql
                Me.da = New SqlDataAdapter(cmd)
                da.Fill(Me.dtDescripcion)
            Catch ex As Exception
                MsgBox(ex.ToString)
            End Try
            ' Unlike ExportarCodigotxt, an empty result returns False and no file is written.
            If Me.dtDescripcion.Rows.Count = 0 Then
                Return False
            End If
            For op = 0 To Me.dtDescripcion.Rows.Count - 1
                With Me.dtDescripcion

                    codigoOriginal = ""
                    desProducto = ""
                    precio = 0
                    codigoBalanza = ""
                    linea = ""

                    ' Assigning Item values to String variables throws on DBNull, which the outer
                    ' Catch reports and turns into False.
                    codigoOriginal = .Rows(op).Item("CODIGOORIGINAL")
                    desProducto = .Rows(op).Item("DESPRODUCTO")
                    ' Assigning the decimal BRUTO to a Long rounds to the nearest whole number,
                    ' with halves going to the even number, e.g. 152.5 becomes 152.
                    precio = .Rows(op).Item("BRUTO")
                    codigoBalanza = .Rows(op).Item("CODIGOBALANZA")

                    ' Each record is 5-digit scale code, 26-character description, "P", 5-digit
                    ' price and 6-digit code, 43 characters when all fields fit.
                    linea = recorte3(codigoBalanza.Trim) & recorte(desProducto) & "P" & recorte3(CInt(precio)) & recorte5(codigoOriginal.Trim)
                    richTextBox.AppendText(linea & vbNewLine)

                End With
            Next

            If Not direccion.EndsWith("\") Then
                direccion = direccion & "\"
            End If
            Dim nombre As String = "BALANZA"
            Dim documento As String = direccion & nombre & ".txt"
            ' WriteAllText replaces any existing BALANZA.txt in the folder.
            IO.File.WriteAllText(documento, richTextBox.Text, System.Text.Encoding.GetEncoding(1252))

            Return True

        Catch ex As Exception
            MsgBox(ex.ToString)
            Return False
        Finally
            Me.ser.Cerrar(Me.sqlc)
        End Try
    End Function

    ''' <summary>
    ''' Writes productos.txt from the rows of the given table, whose NUMPRODUCTO, DESPRODUCTO and
    ''' ESTADO columns match those returned by DsRecorrerDatos; the dt parameter hides the field of
    ''' the same name.
    ''' </summary>
    Public Function ExportartxtBascula(ByVal direccion As String, ByVal codEmpresa As Long, ByVal dt As DataTable) As Boolean
        Try

            Dim richTextBox As New RichTextBox
            richTextBox.Text = ""

            Dim fila As Integer
            Dim estado As String
            Dim numProducto As String
            Dim desProducto As String
            Dim linea As String

            For fila = 0 To dt.Rows.Count - 1
                With dt
                    numProducto = ""
                    desProducto = ""
                    estado = ""
                    linea = ""

                    numProducto = .Rows(fila).Item("NUMPRODUCTO")
                    desProducto = .Rows(fila).Item("DESPRODUCTO")
                    estado = .Rows(fila).Item("ESTADO")

                    ' Each line is the product number padded to 10, the description padded to 50,
                    ' then the state value as stored.
                    linea = recortes(numProducto.Trim) & recortes2(desProducto) & estado

                    richTextBox.AppendText(linea & vbNewLine)

                End With
            Next

            If Not direccion.EndsWith("\") Then
                direccion = direccion & "\"
            End If
            Dim nombre As String = "productos"
            Dim documento As String = direccion & nombre & ".txt"
            IO.File.WriteAllText(documento, richTextBox.Text, System.Text.Encoding.GetEncoding(1252))

            Return True

        Catch ex As Exception
            ' Failures are not shown; the caller only receives False.
            Return False
        Finally
            ' No connection is opened in this method, yet ser.Cerrar is still called with sqlc.
            Me.ser.Cerrar(Me.sqlc)
        End Try
    End Function

    ''' <summary>
    ''' Same rule as recorte with a width of 10: apostrophes and dots removed, then space-padded or
    ''' cut to 10.
    ''' </summary>
    Private Function recortes(ByVal descripcion As String) As String
        descripcion = descripcion.ToString
        descripcion = descripcion.Replace("'", "")
        descripcion = descripcion.Replace(".", "")
        If descripcion.Trim.Length > 10 Then
            descripcion = CADENAS.Truncar(descripcion, 10)
        Else
            Dim longitudcadena As Integer = descripcion.Trim.Length
            Dim cadena As String
            Dim cadenalongitud As Integer
            Dim interbalores As Integer = 10 - longitudcadena
            cadena = "          "
            cadena = CADENAS.Truncar(cadena, interbalores)
            descripcion = descripcion.Trim & cadena
            cadenalongitud = descripcion.Length
        End If
        Return descripcion
    End Function

    ''' <summary>
    ''' Same rule with a width of 50, e.g. a trimmed 20-character description gives 30 spaces of
    ''' padding.
    ''' </summary>
    Private Function recortes2(ByVal descripcion As String) As String
        descripcion = descripcion.ToString
        descripcion = descripcion.Replace("'", "")
        descripcion = descripcion.Replace(".", "")
        If descripcion.Trim.Length > 50 Then
            descripcion = CADENAS.Truncar(descripcion, 50)
        Else
            Dim longitudcadena As Integer = descripcion.Trim.Length
            Dim cadena As String
            Dim cadenalongitud As Integer
            Dim interbalores As Integer = 50 - longitudcadena
            cadena = "                                                  "
            cadena = CADENAS.Truncar(cadena, interbalores)
            descripcion = descripcion.Trim & cadena
            cadenalongitud = descripcion.Length
        End If
        Return descripcion
    End Function

    ''' <summary>
    ''' Sets ESTADO of one product of one company; no transaction is begun here, and the command
    ''' runs with whatever myTrans currently references.
    ''' </summary>
    Public Function ActualizarEstado(ByVal codigo As Long, ByVal codEmpresa As Long, ByVal estado As String) As Boolean

        Me.ser.Abrir(Me.sqlc)
        cmd.Connection = Me.sqlc
        cmd.Transaction = myTrans

        Try
            Me.sql = ""
            Me.sql = "UPDATE PRODUCTOS SET ESTADO = @ESTADO WHERE CODPRODUCTO = " & codigo & " AND CODEMPRESA = " & codEmpresa
            ' A state of "NULL" is stored as DBNull.Value through valorSql.
            cmd.Parameters.Add(New SqlParameter("@ESTADO", valorSql(estado)))

            cmd.CommandText = Me.sql

            cmd.ExecuteNonQuery()

            Return True
        Catch ex As Exception
            MsgBox(ex.ToString)
            Return False

        Finally
            ' Parameters are cleared so later calls on the shared command do not find @ESTADO
            ' already present.
            cmd.Parameters.Clear()
            Me.ser.Cerrar(Me.sqlc)
        End Try
    End Function

    ''' <summary>
    ''' Returns barcode, description and state for products of the company whose family code is 8 or
    ''' lower, with nulls replaced by '' or 0 so ExportartxtBascula can read them as strings.
    ''' </summary>
    Public Function DsRecorrerDatos(ByVal codigo_empresa As Long) As DataTable
        Me.dt.Rows.Clear()
        Me.ser.Abrir(Me.sqlc)
        Me.sql = ""

        Me.sql = " SELECT ISNULL(P.CODIGOBARRA,'') AS NUMPRODUCTO, ISNULL(P.DESPRODUCTO, '') AS DESPRODUCTO, ISNULL(P.ESTADO,0) AS ESTADO " & _
        " FROM PRODUCTOS P WHERE P.CODFAMILIA <= 8 AND P.CODEMPRESA = " & codigo_empresa & "  "

        Try
            Me.cmd.Connection = Me.sqlc
            Me.cmd.CommandText = Me.sql
            Me.da = New SqlDataAdapter(cmd)
            Me.da.Fill(Me.dt)
        Catch ex As Exception
            ' Errors go to the caller, and Finally still calls ser.Cerrar.
            Throw

        Finally
            Me.ser.Cerrar(Me.sqlc)
        End Try
        Return Me.dt
    End Function
#End Region
End Class
