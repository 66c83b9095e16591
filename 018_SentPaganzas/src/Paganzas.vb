Imports Funcion
Imports SentAuditoria.Auditoria
Imports System
Imports System.Data
Imports System.Data.DataRow
Imports System.Collections.specialized
Imports BD.ABD
Imports System.Data.SqlClient.SqlException
Imports System.Data.SqlTypes
Imports System.Data.SqlClient
''' <summary>
''' Data access for supplier payments kept in PAGANZAS, where one payment code owns one row per
''' currency and payment type. The write methods each open a connection and a transaction, and
''' spread amounts over purchase installments in FACTURAPAGAR. They record the links in
''' FACTURAPAGOAFECTADA and APLICACIONRECIBOPAGO, then either commit and return a success value or
''' roll back and return 0 or False. The read methods build SQL text and either fill DataSets or
''' DataTables or return open readers. The sql, cnn, dr, da, ds and cmd fields are shared, so a call
''' overwrites what earlier calls left in them.
''' </summary>
Public Class Paganzas

#Region "Variables Privadas"
    ''' <summary>
    ''' Turns codes into descriptions for the audit entries: branch, voucher type, supplier name and
    ''' currency. Each call passes a column expression, a table, a key column, a code and the
    ''' company.
    ''' </summary>
    Private sentfuncion As New Funcion.Funcion
    Private sentfuncion2 As New Cadenas
    ''' <summary>
    ''' Writes audit entries. All four calls in this class pass the command bound to the open
    ''' transaction as the last argument, together with descriptions, amounts and a row count.
    ''' </summary>
    Private auditoria As New SentAuditoria.Auditoria
    ''' <summary>
    ''' Scratch buffer for the text of the statement about to run. Every method rebuilds it before
    ''' use, so its content only matters between assignment and execution.
    ''' </summary>
    Private sql As String
    ''' <summary>
    ''' Field command used by the reader and DataTable methods. Insertar, Modificar, Eliminar,
    ''' EliminarAplicacionRecibo, Insertar_Recibo and Modificar_Recibo declare a local cmd of the
    ''' same name, which shadows this field inside them.
    ''' </summary>
    Private cmd As SqlClient.SqlCommand
    Private ds As DataSet
    ''' <summary>
    ''' Shared reader. The transactional methods use it for short single-row reads, each closed in a
    ''' Finally before the command runs anything else. The reader-returning methods also store here
    ''' the reader they hand out, so a later call replaces the field but not a reader the caller
    ''' already holds.
    ''' </summary>
    Private dr As SqlDataReader
    Private da As SqlDataAdapter
    ''' <summary>
    ''' Shared connection field. Every method reassigns it from ser.Abrir, so the New SqlConnection
    ''' placed in it first is replaced immediately.
    ''' </summary>
    Private cnn As SqlClient.SqlConnection
    ''' <summary>
    ''' Transaction used by Eliminar and EliminarAplicacionRecibo. Insertar, Modificar,
    ''' Insertar_Recibo and Modificar_Recibo declare their own local myTrans instead.
    ''' </summary>
    Private myTrans As SqlTransaction
    ''' <summary>
    ''' Connection provider. The connection Abrir hands back is used as already open, since
    ''' BeginTransaction and ExecuteReader are called on it directly. Cerrar receives it when a
    ''' method finishes. Several methods declare a local ser that shadows this one.
    ''' </summary>
    Private ser As New BD.ABD()
    Private strFecha As String
    Private formato As New System.Globalization.CultureInfo("es-PY", True)
    Private fecha As Date
    Private b As Date

#End Region

    ''' <summary>
    ''' Result tables reused across calls. Each filling method clears the rows first and returns the
    ''' same instance, so a table returned earlier is emptied and refilled by the next call. Columns
    ''' created by the first Fill are kept.
    ''' </summary>
    Private dtFacAfectadas As New DataTable("DESCRIPCION")
    Private dtCuotas As New DataTable("CUOTAS")
    Private dtDatosFacturas As New DataTable("DATOS")
    ''' <summary>
    ''' Creates a new payment and applies it to purchase installments in one transaction. It
    ''' reserves the next CODPAGANZAS and then handles each detFormaPago row: it inserts or tops up
    ''' the PAGANZAS row for that currency and type, then spreads the row's amount over DetFactura
    ''' starting where the previous row stopped. Finally it inserts the DetCheque cheques. Returns
    ''' the new code after commit, or 0 after rollback. DetFactura's Importe column is lowered in
    ''' place as amounts are applied.
    ''' </summary>
    Function Insertar(ByVal CodUsuario As Long, ByVal CodSucursal As Long, ByVal CodEmpresa As Long, ByVal CodComprobante As Long, ByVal NumComprobante As String, ByVal TipoPago As String, ByVal FECHAPAGO As String, ByVal TotalDescuento As String, ByVal CodMoneda As Long, ByVal Cotizacion1MR As String, ByVal Cotizacion2MR As String, ByVal CodProveedor As Long, ByVal detFormaPago As DataTable, ByVal DetFactura As DataTable, ByVal DetCheque As DataTable, ByVal canDecimalRecibo As Integer, ByVal Vuelto As String) As Long
        cnn = New SqlConnection
        cnn = ser.Abrir
        Dim cmd As SqlClient.SqlCommand
        cmd = cnn.CreateCommand()
        Dim myTrans As SqlTransaction
        ' Everything before the Try runs outside the error handler. An exception while opening,
        ' starting the transaction or reading the next code goes straight to the caller, without a
        ' 0 return. The name GeneraPago is what the Catch passes to Rollback.
        myTrans = cnn.BeginTransaction(System.Data.IsolationLevel.ReadUncommitted, "GeneraPago")
        cmd.Connection = cnn
        cmd.Transaction = myTrans

        ' Reserves the next payment code. UPDLOCK with HOLDLOCK keeps the lock on the scanned
        ' range until commit or rollback. A second caller running the same statement therefore
        ' waits until this transaction ends and then sees the committed maximum. ISNULL maps an
        ' empty table to 0, which gives code 1.
        cmd.CommandText = "SELECT ISNULL(MAX(CODPAGANZAS),0) FROM PAGANZAS WITH (UPDLOCK, HOLDLOCK)"
        Dim CodPaganzas As Long = CLng(cmd.ExecuteScalar()) + 1
        ' ISNULL already turns an empty table into code 1, so this branch only changes the result
        ' when the stored maximum is -1.
        If CodPaganzas = 0 Then
            CodPaganzas = 1
        End If
        Dim decimales As Integer
        Dim importe As Decimal
        Try
            Dim cantColum As Integer = 0
            Dim respuesta As Integer = 0
            Dim conforcobro As Integer = 0
            Dim k As Integer = 0
            Dim band As Integer = 0
            Dim Importe_monedaPrincipalFC As String
            Dim resp As Integer
            ' With no payment rows nothing is written, and the cheque block nested inside this If
            ' is skipped too. The transaction still commits and returns the reserved code.
            If detFormaPago.Rows.Count > 0 Then
                For i = 0 To detFormaPago.Rows.Count - 1
                    ' Amounts come in as text with '.' as thousands separator and ',' as decimal
                    ' separator, and are rewritten below into a literal SQL Server accepts.
                    Importe_monedaPrincipalFC = detFormaPago.Rows(i).Item("importe")
                    ' Checks whether this payment code already has a row for the same currency,
                    ' payment type and company. When nothing matches, Read returns False, reading
                    ' the column throws, the empty Catch swallows it and resp stays 0, which
                    ' selects the INSERT. A match yields a non-zero code and resp 1, which selects
                    ' the UPDATE.
                    sql = "select isnull(CODPAGANZAS,0) as existe from PAGANZAS where CODPAGANZAS = " & CodPaganzas & " and MON_CODMONEDA = " & detFormaPago.Rows(i).Item("CodMoneda") & " and CODTIPOPAGO = " & detFormaPago.Rows(i).Item("CodTipoPago") & " AND CODEMPRESA = " & CodEmpresa & ""
                    cmd.CommandText = sql
                    dr = cmd.ExecuteReader
                    resp = 0
                    Try
                        dr.Read()
                        If dr.Item("existe") = 0 Then
                            resp = 0
                        Else
                            resp = 1
                        End If
                    Catch ex As Exception
                    Finally
                        ' The reader must be closed before the same command runs its next
                        ' statement. Closing it in Finally also covers the case where reading
                        ' threw.
                        dr.Close()
                    End Try
                    ' Example: 1.234,50 first becomes 1234,50 and then 1234.50, which is
                    ' concatenated into the SQL text as a numeric literal.
                    Importe_monedaPrincipalFC = Importe_monedaPrincipalFC.Replace(".", "")
                    Importe_monedaPrincipalFC = Importe_monedaPrincipalFC.Replace(",", ".")

                    Dim cotiz1 As String
                    Dim cotiz2 As String
                    ' The payment row's exchange rates get the same separator rewrite and are
                    ' embedded as numeric literals rather than parameters.
                    cotiz1 = detFormaPago.Rows(i).Item("cotizacion1")
                    cotiz2 = detFormaPago.Rows(i).Item("cotizacion2")
                    cotiz1 = cotiz1.Replace(".", "")
                    cotiz1 = cotiz1.Replace(",", ".")
                    cotiz2 = cotiz2.Replace(".", "")
                    cotiz2 = cotiz2.Replace(",", ".")
                    If resp = 0 Then
                        sql = ""
                        ' The first row for a currency and type creates the PAGANZAS row with
                        ' IMPORTE and SALDO both equal to the amount; Modificar later lowers SALDO
                        ' as the payment is applied. Header values shared by all rows go in as
                        ' parameters: voucher number, discount, type, date, receipt rates and
                        ' change. Codes and amounts are concatenated into the text.
                        sql = "INSERT INTO PAGANZAS(CODPAGANZAS, CODUSUARIO, CODEMPRESA, CODTIPOPAGO, CODPROVEEDOR, MON_CODMONEDA, CODSUCURSAL, CODMONEDA, CODCOMPROBANTE, NUMCOMPROBANTE, " & _
                        " TOTALDESCUENTO, TIPPAGO, IMPORTE, SALDO, FECHAPAGO, COTIZACION1, COTIZACION2, COTIZACION1MR, COTIZACION2MR, " & _
                        " FECGRA, VUELTOMR)" & _
                        "VALUES(" & CodPaganzas & ", " & CodUsuario & ", " & CodEmpresa & ", " & detFormaPago.Rows(i).Item("CodTipoPago") & ", " & CodProveedor & ", " & detFormaPago.Rows(i).Item("CODMONEDA") & ", " & _
                        " " & CodSucursal & ", " & CodMoneda & ", " & CodComprobante & ", @NUMCOMPROBANTE, @TOTALDESCUENTO, @TIPPAGO, " & Importe_monedaPrincipalFC & ", " & Importe_monedaPrincipalFC & ", @FECHAPAGO, " & _
                        "  " & cotiz1 & ", " & cotiz2 & ", @COTIZACION1MR , @COTIZACION2MR , " & _
                        " GETDATE(), @VUELTOMR)"
                        cmd.CommandText = sql
                        cmd.Parameters.Clear()
                        ' If(x, "") replaces Nothing with an empty string. SqlClient treats a
                        ' parameter whose value is Nothing as not supplied, and the statement
                        ' would fail.
                        cmd.Parameters.AddWithValue("@NUMCOMPROBANTE", If(NumComprobante, ""))
                        cmd.Parameters.AddWithValue("@TOTALDESCUENTO", If(TotalDescuento, ""))
                        cmd.Parameters.AddWithValue("@TIPPAGO", If(TipoPago, ""))
                        cmd.Parameters.AddWithValue("@FECHAPAGO", If(FECHAPAGO, ""))
                        cmd.Parameters.AddWithValue("@COTIZACION1MR", If(Cotizacion1MR, ""))
                        cmd.Parameters.AddWithValue("@COTIZACION2MR", If(Cotizacion2MR, ""))
                        cmd.Parameters.AddWithValue("@VUELTOMR", If(Vuelto, ""))
                        cmd.ExecuteNonQuery()
                        ' Clearing afterwards keeps these named parameters from being sent with
                        ' the later statements that reuse this command.
                        cmd.Parameters.Clear()
                    Else
                        sql = ""
                        ' A repeated currency and type for the same code adds to the existing row
                        ' instead of inserting a second one. For example, rows of 100 and 50 leave
                        ' IMPORTE and SALDO at 150.
                        sql = "UPDATE PAGANZAS SET IMPORTE = IMPORTE + " & Importe_monedaPrincipalFC & ", SALDO = SALDO + " & Importe_monedaPrincipalFC & _
                       " WHERE CODPAGANZAS = " & CodPaganzas & " and MON_CODMONEDA = " & detFormaPago.Rows(i).Item("CodMoneda") & " and CODTIPOPAGO = " & detFormaPago.Rows(i).Item("CodTipoPago") & " AND CODEMPRESA = " & CodEmpresa & ""
                        cmd.CommandText = sql
                        cmd.ExecuteNonQuery()

                    End If

                    ' Allocation of this payment row over the installments.
                    ' Importe_monedaPrincipalNotaCredito is the budget still available in the main
                    ' currency, importe the budget in the payment currency, and k the DetFactura
                    ' row where allocation resumes. The Dim statements below have no initializer,
                    ' so inside the loop they keep their values from the previous payment row.
                    If DetFactura.Rows.Count > 0 Then
                        Dim Importe_monedaPrincipalNotaCredito As Decimal
                        Dim codmonedaFC As Integer
                        Dim imponamedacobroFC As Decimal
                        Dim cotxdiaFormCobro As Decimal
                        Dim l As Integer
                        Dim codmonedaNotaMov As Long
                        Dim cotxdia1FormCobro As Decimal
                        Dim importeNota As Decimal
                        Dim condec As Integer
                        Dim importealiquidar As Decimal
                        Dim importemonedaprincipalventa As Decimal
                        Dim codAfec As Long
                        Dim cot As Decimal
                        ' siguiente is set to 1 by the first allocation that does not use up a
                        ' budget and is never reset in this method. From then on, the clamp
                        ' against the installment's Importe applies to every later row.
                        Dim siguiente As Integer
                        ' Per payment row: the main-currency budget, its rounding precision, the
                        ' payment-currency budget and the row's currency, which decides which
                        ' conversion branch each installment takes.
                        Importe_monedaPrincipalNotaCredito = detFormaPago.Rows(i).Item("importeMonedaPrincipal")
                        decimales = detFormaPago.Rows(i).Item("DecimalMonedaPrincipal")
                        importe = detFormaPago.Rows(i).Item("importe")
                        codmonedaFC = detFormaPago.Rows(i).Item("Codmoneda")
                        ' respuesta is 1 when the previous payment row ran out of budget. Its loop
                        ' stopped at the first row it could not pay, so stepping k back one
                        ' position restarts at the last row it did pay, which may still have an
                        ' open Importe. A row already fully paid is skipped by the Importe check.
                        If respuesta <> 0 Then
                            If k > 0 Then
                                k = k - 1
                            End If
                        End If
                        ' Installments are consumed in DetFactura's table order, so that order
                        ' decides which ones get paid first. k records the current row for the
                        ' next payment row.
                        For l = k To DetFactura.Rows.Count - 1
                            k = l
                            ' The budget is checked before each row, so the loop stops only on
                            ' reaching a row with nothing left to spend. When it runs to the end
                            ' instead, respuesta stays 0 and k holds the last index, which the
                            ' next payment row starts from.
                            If Importe_monedaPrincipalNotaCredito > 0 Then
                                respuesta = 0
                                ' COTIZACIONDEBITO converts the installment currency to the main
                                ' currency, Importe is what remains to pay in the installment's
                                ' currency, and CantidadDecimales is its rounding precision.
                                ' CUOTA, CotizacionDia and SALDOMONEDAPRINCIPAL are read per row
                                ' as well.
                                codmonedaNotaMov = DetFactura.Rows(l).Item("CODMONEDA")
                                cotxdia1FormCobro = DetFactura.Rows(l).Item("COTIZACIONDEBITO")
                                importeNota = DetFactura.Rows(l).Item("Importe")
                                importemonedaprincipalventa = DetFactura.Rows(l).Item("SALDOMONEDAPRINCIPAL")
                                codAfec = DetFactura.Rows(l).Item("CUOTA")
                                cotxdiaFormCobro = DetFactura.Rows(l).Item("CotizacionDia")
                                condec = DetFactura.Rows(l).Item("CantidadDecimales")

                                ' Installments with nothing left, including ones fully paid
                                ' earlier in this call, write nothing.
                                If importeNota > 0 Then

                                    ' Same currency: the installment amount is first capped by the
                                    ' payment-currency budget, then converted with the installment
                                    ' rate only to charge the main-currency budget. The recorded
                                    ' amount is the payment-currency value cot. Example with
                                    ' Importe 100, importe 60, rate 7000 and two decimals: 60 is
                                    ' applied, importe drops to 0, 420000 is charged to the main
                                    ' budget, and 60 is recorded.
                                    If codmonedaFC = codmonedaNotaMov Then
                                        importealiquidar = importeNota
                                        If importealiquidar > importe Then
                                            importealiquidar = importe
                                            importe = 0
                                        ElseIf importealiquidar <= importe Then
                                            importe = importe - importealiquidar
                                            siguiente = 1
                                        End If
                                        cot = importealiquidar
                                        ' Math.Round with a digit count uses banker's rounding, so
                                        ' a midpoint such as 0.125 at two decimals becomes 0.12.
                                        importealiquidar = Math.Round(cot * cotxdia1FormCobro, condec)
                                        ' If the converted amount exceeds the main budget, the
                                        ' budget is emptied. In this branch the recorded amount
                                        ' stays cot regardless, so the cap only affects the
                                        ' running budget.
                                        If importealiquidar > Importe_monedaPrincipalNotaCredito Then
                                            importealiquidar = Importe_monedaPrincipalNotaCredito
                                            Importe_monedaPrincipalNotaCredito = 0
                                        ElseIf importealiquidar <= Importe_monedaPrincipalNotaCredito Then
                                            Importe_monedaPrincipalNotaCredito = Importe_monedaPrincipalNotaCredito - importealiquidar
                                            siguiente = 1
                                        End If
                                        imponamedacobroFC = cot
                                        importealiquidar = cot
                                    Else

                                        importealiquidar = importeNota

                                        importealiquidar = Math.Round(importealiquidar * cotxdia1FormCobro, condec)

                                        If importealiquidar > Importe_monedaPrincipalNotaCredito Then
                                            importealiquidar = Importe_monedaPrincipalNotaCredito
                                            Importe_monedaPrincipalNotaCredito = 0
                                        ElseIf importealiquidar <= Importe_monedaPrincipalNotaCredito Then
                                            Importe_monedaPrincipalNotaCredito = Importe_monedaPrincipalNotaCredito - importealiquidar
                                            siguiente = 1
                                        End If

                                        imponamedacobroFC = Math.Round(importealiquidar / cotxdia1FormCobro, condec)

                                        importealiquidar = Math.Round(importealiquidar / cotxdia1FormCobro, condec)

                                    End If
                                    ' Once siguiente is set, a back-converted amount that ends up
                                    ' above the installment's open Importe is replaced by Importe
                                    ' itself, for both the recorded amount and the balance
                                    ' deduction.
                                    If siguiente = 1 Then
                                        If importeNota < imponamedacobroFC Then
                                            imponamedacobroFC = importeNota
                                            importealiquidar = importeNota
                                        End If
                                    End If

                                    ' Assigning a Decimal to a String uses the current culture's
                                    ' separators. The same '.' strip and ',' to '.' swap then
                                    ' runs, so under a comma-decimal culture 71,43 is sent as
                                    ' 71.43.
                                    Dim importeAFCconComa As String
                                    Dim imponamedacobroFCconComa As String
                                    importeAFCconComa = importealiquidar
                                    imponamedacobroFCconComa = imponamedacobroFC
                                    importeAFCconComa = importeAFCconComa.Replace(".", "")
                                    importeAFCconComa = importeAFCconComa.Replace(",", ".")
                                    imponamedacobroFCconComa = imponamedacobroFCconComa.Replace(".", "")
                                    imponamedacobroFCconComa = imponamedacobroFCconComa.Replace(",", ".")


                                    Dim afectada As Long
                                    sql = ""
                                    ' Next link code, reserved like the payment code with a lock
                                    ' held until the transaction ends. One SELECT runs per
                                    ' installment written, so codes within one call rise by one
                                    ' each time.
                                    sql = "SELECT MAX(CODPAGOAFECTADA)AS MAXAFECTADA FROM FACTURAPAGOAFECTADA WITH (UPDLOCK, HOLDLOCK) "
                                    cmd.CommandText = sql
                                    dr = cmd.ExecuteReader
                                    Try
                                        dr.Read()
                                        ' If reading or converting the maximum throws, the empty
                                        ' Catch leaves afectada at its earlier value, and the
                                        ' Finally turns a 0 into 1.
                                        afectada = CLng(dr.Item("MAXAFECTADA") + 1)
                                    Catch ex As Exception
                                    Finally
                                        dr.Close()


                                        If afectada = 0 Then
                                            afectada = 1
                                        End If
                                    End Try
                                    sql = ""

                                    ' One link row per installment touched by each payment row. It
                                    ' stores the installment and purchase, the payment code, the
                                    ' payment row's type and currency, and importealiquidar as the
                                    ' amount.
                                    sql = "INSERT INTO FACTURAPAGOAFECTADA(CODPAGOAFECTADA, CODUSUARIO, CODEMPRESA, NUMEROCUOTA, CODCOMPRA, CODPAGANZAS, " & _
                                            "CODTIPOPAGO, CODMONEDA, IMPORTE, FECGRA) VALUES(" & afectada & ", " & CodUsuario & ", " & CodEmpresa & ", " & _
                                            DetFactura.Rows(l).Item("Cuota") & ", " & DetFactura.Rows(l).Item("CodCompra") & " , " & _
                                            CodPaganzas & ",  " & detFormaPago.Rows(i).Item("CodTipoPago") & ", " & detFormaPago.Rows(i).Item("CodMoneda") & ", " & importeAFCconComa & ", Getdate())"
                                    cmd.CommandText = sql
                                    cmd.ExecuteNonQuery()

                                    sql = ""
                                    ' Lowers the installment balance by the same figure. Eliminar
                                    ' later adds DetFactura's Importe back to SALDOCUOTA with a
                                    ' matching UPDATE.
                                    sql = "UPDATE FACTURAPAGAR SET SALDOCUOTA = SALDOCUOTA- " & imponamedacobroFCconComa & _
                                            " WHERE CODCOMPRA = " & DetFactura.Rows(l).Item("CodCompra") & " AND NUMEROCUOTA = " & DetFactura.Rows(l).Item("Cuota") & ""
                                    cmd.CommandText = sql
                                    cmd.ExecuteNonQuery()
                                    ' A DataTable is a reference type, so ByVal still passes the
                                    ' caller's table and this change is visible to the caller. A
                                    ' payment row that resumes here sees only the unpaid part.
                                    DetFactura.Rows(l).Item("Importe") = DetFactura.Rows(l).Item("Importe") - imponamedacobroFC
                                End If
                            Else
                                ' Budget exhausted: respuesta tells the next payment row to step k
                                ' back and resume on the last row paid.
                                respuesta = 1
                                Exit For
                            End If
                        Next

                    End If
                Next
                ' Cheques are inserted once, after all payment rows, each linked to the new
                ' payment code. CODMONEDA receives the receipt currency CodMoneda, while
                ' PAG_CODMONEDA receives the cheque row's own currency.
                If DetCheque.Rows.Count > 0 Then
                    Dim numerocheque As Long
                    Dim importeConComa As String
                    Dim CotxdiaCHconComa As String
                    Dim cotxdiaPAconComa As String

                    numerocheque = 1
                    For i = 0 To DetCheque.Rows.Count - 1
                        ' The cheque amount gets the thousands and decimal rewrite and is then
                        ' passed as a parameter holding text.
                        importeConComa = DetCheque.Rows(i).Item("importe")
                        importeConComa = importeConComa.Replace(".", "")
                        importeConComa = importeConComa.Replace(",", ".")
                        CotxdiaCHconComa = DetCheque.Rows(i).Item("cotizacion1")
                        cotxdiaPAconComa = DetCheque.Rows(i).Item("cotizacion2")
                        sql = ""
                        sql = "INSERT INTO CHEQUEEMITIDO(CODEMPRESA, NUMEROCHEQUE, CODUSUARIO, CODMONEDA,  CODSUCURSAL, CODPAGANZAS, PAG_CODMONEDA, CODTIPOPAGO, CODBANCO,  FECHAVCTO, IMPORTE, BENEFICIARIO, COTIZACION1, COTIZACION2,  FECGRA) " & _
                               " VALUES (" & CodEmpresa & ", @NUMEROCHEQUE," & CodUsuario & " , " & _
                               " " & CodMoneda & ", " & CodSucursal & ", " & CodPaganzas & ", " & _
                               " " & DetCheque.Rows(i).Item("codmoneda") & " ,   " & DetCheque.Rows(i).Item("codTipoFP") & ", " & _
                               " " & DetCheque.Rows(i).Item("codbanco") & ", @FECHAVCTO, @IMPORTE, @BENEFICIARIO, @COTIZACION1, @COTIZACION2, " & _
                               " GETDATE() )"
                        cmd.CommandText = sql
                        cmd.Parameters.Clear()
                        ' Number, due date and beneficiary come straight from the row. ToString
                        ' turns a DBNull number or beneficiary into an empty string.
                        cmd.Parameters.AddWithValue("@NUMEROCHEQUE", DetCheque.Rows(i).Item("numerocheque").ToString())
                        cmd.Parameters.AddWithValue("@FECHAVCTO", DetCheque.Rows(i).Item("Vencimiento"))
                        cmd.Parameters.AddWithValue("@IMPORTE", importeConComa)
                        ' The two rates only pass through Cadenas.Reemplazar with ',' and '.';
                        ' unlike the amount, no '.' is removed from them first.
                        cmd.Parameters.AddWithValue("@COTIZACION1", Cadenas.Reemplazar(CotxdiaCHconComa, ",", "."))
                        cmd.Parameters.AddWithValue("@COTIZACION2", Cadenas.Reemplazar(cotxdiaPAconComa, ",", "."))
                        cmd.Parameters.AddWithValue("@BENEFICIARIO", DetCheque.Rows(i).Item("Beneficiario").ToString())
                        cmd.ExecuteNonQuery()
                        cmd.Parameters.Clear()
                    Next
                End If
            End If

            ' Commit runs only after every statement has succeeded, and the code returned is the
            ' one reserved before the Try.
            myTrans.Commit()
            Return CodPaganzas
        Catch ex As Exception
            MsgBox(ex.Message)
            Try

                myTrans.Rollback("GeneraPago")
            Catch ex2 As SqlException

                If Not myTrans.Connection Is Nothing Then

                    MsgBox("Error" & ControlChars.CrLf & ex2.Message)
                    Return 0
                End If
            End Try
            MsgBox("Error" & ControlChars.CrLf & ex.Message)
            Return 0
        Finally
            cnn.Close()
            ser.Cerrar(cnn)
        End Try
    End Function

    ''' <summary>
    ''' Reverses a payment in one transaction. It restores each DetFactura row's Importe to its
    ''' installment balance, then deletes the payment's cheques, installment links, payment-order
    ''' links and PAGANZAS rows, and writes an audit entry. Returns True after commit and False
    ''' after rollback. The key arrives as text and is trimmed before use.
    ''' </summary>
    Public Function Eliminar(ByVal valor_de_la_clave_primaria As String, ByVal DetFactura As DataTable, ByVal codSucursal As Long, ByVal codEmpresa As Long, ByVal codProveedor As Long, ByVal codComprobante As Long, ByVal Num As String, ByVal Moneda As Long, ByVal Cotizacion1 As String, ByVal Cotizacion2 As String, ByVal codUsuario As Long, ByVal fechaMovimiento As String, ByVal Importe As String) As Boolean
        cnn = New SqlConnection
        ' A local ser shadows the field, so this method opens and closes its connection through
        ' its own provider instance.
        Dim ser As New BD.ABD

        cnn = ser.Abrir
        Dim cmd As SqlClient.SqlCommand
        cmd = cnn.CreateCommand()
        ' Stored in the shared myTrans field, not a local. The Catch rolls back by the name
        ' PAGANZASEliminar.
        myTrans = cnn.BeginTransaction(System.Data.IsolationLevel.ReadUncommitted, "PAGANZASEliminar")
        cmd.Connection = cnn
        cmd.Transaction = myTrans
        Try

            Dim afectadaImporte As Decimal
            Dim CotDebito As Decimal
            Dim importemonedacuotaDebito As Decimal
            Dim importeconcomas As String
            If DetFactura.Rows.Count > 0 Then
                For i = 0 To DetFactura.Rows.Count - 1
                    ' Each row's Importe is added back as is, in the installment's units, with no
                    ' rate applied. For example, Importe 60.5 becomes the text 60,5 under a
                    ' comma-decimal culture and is sent as SALDOCUOTA + 60.5.
                    afectadaImporte = DetFactura.Rows(i).Item("Importe")
                    CotDebito = DetFactura.Rows(i).Item("CotizacionDebito")
                    importemonedacuotaDebito = DetFactura.Rows(i).Item("Importe")
                    importeconcomas = afectadaImporte
                    importeconcomas = importeconcomas.Replace(".", "")
                    importeconcomas = importeconcomas.Replace(",", ".")
                    sql = "UPDATE FACTURAPAGAR SET SALDOCUOTA = SALDOCUOTA+ " & importeconcomas & _
                        " WHERE CODCOMPRA = " & DetFactura.Rows(i).Item("CodCompra") & " AND NUMEROCUOTA = " & DetFactura.Rows(i).Item("Cuota") & ""
                    cmd.CommandText = sql
                    cmd.ExecuteNonQuery()
                Next
            End If
            sql = ""
            cmd.Parameters.Clear()
            ' The single parameter is added once and serves all four DELETE statements, since the
            ' collection is not cleared between them. Dependent rows are removed before the
            ' PAGANZAS rows they share CODPAGANZAS with.
            cmd.Parameters.AddWithValue("@CODPAGANZAS", valor_de_la_clave_primaria.Trim())
            sql = "DELETE FROM CHEQUEEMITIDO WHERE CODPAGANZAS = @CODPAGANZAS"
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            sql = ""
            sql = "DELETE FROM FACTURAPAGOAFECTADA WHERE CODPAGANZAS = @CODPAGANZAS"
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            sql = ""
            sql = "DELETE FROM ORDENPAGOAFECTADAS WHERE CODPAGANZAS = @CODPAGANZAS"
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            sql = ""
            sql = "DELETE FROM PAGANZAS WHERE CODPAGANZAS = @CODPAGANZAS"
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            cmd.Parameters.Clear()
            ' Audit runs before Commit and receives the transactional command. It gets
            ' descriptions for branch, voucher type, supplier and currency looked up by code, the
            ' caller's Importe text as the amount, and DetFactura's row count.
            auditoria.InsertarMovimiento("Pagos a Proveedores", sentfuncion.Descripcion_Tabla("DESSUCURSAL", "SUCURSAL", "CODSUCURSAL", codSucursal, codEmpresa), sentfuncion.Descripcion_Tabla("DESCOMPROBANTE", "TIPOCOMPROBANTE", "CODCOMPROBANTE", codComprobante, codEmpresa) & " Cliente = " & sentfuncion.Descripcion_Tabla("RTRIM(NOMBRE)+' '+RTRIM(APELLIDO)", "PROVEEDOR", "CODPROVEEDOR", codProveedor, codEmpresa), Num, sentfuncion.Descripcion_Tabla("DESMONEDA", "MONEDA", "CODMONEDA", Moneda, codEmpresa), Cotizacion1, Cotizacion2, fechaMovimiento, fechaMovimiento, "", Importe, DetFactura.Rows.Count, 0, 0, 1, codUsuario, codEmpresa, cmd)
            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try

                myTrans.Rollback("PAGANZASEliminar")
            Catch ex2 As SqlException

                If Not myTrans.Connection Is Nothing Then

                    MsgBox("Error" & ControlChars.CrLf & ex2.Message)
                    Return False
                End If
            End Try
            Return False
        Finally
            cnn.Close()
            ser.Cerrar(cnn)
        End Try
    End Function

    ''' <summary>
    ''' Applies an existing payment, whose CODPAGANZAS is CodCobranza, to installments. Each
    ''' detFormaCobro row spends its SaldoFC over DetFactura. For each installment it lowers the
    ''' payment's SALDO, inserts a FACTURAPAGOAFECTADA link, lowers SALDOCUOTA and records an
    ''' APLICACIONRECIBOPAGO row. All application rows of one call share one CodAplicacion. Returns
    ''' True after commit and False after rollback.
    ''' </summary>
    Function Modificar(ByVal CodCobranza As Long, ByVal CodUsuario As Long, ByVal CodSucursal As Long, ByVal CodEmpresa As Long, ByVal CodComprobante As Long, ByVal NumComprobante As String, ByVal TipoCobro As String, ByVal FechaCobro As String, ByVal TotalDescuento As Decimal, ByVal CodMonedaCobro As Long, ByVal Cotizacion1MR As String, ByVal Cotizacion2MR As String, ByVal CodCliente As Long, ByVal detFormaCobro As DataTable, ByVal DetFactura As DataTable, ByVal DetCheque As DataTable, ByVal DetTarjeta As DataTable, ByVal DetNCredito As DataTable, ByVal DetDefinido As DataTable, ByVal canDecimalRecibo As Integer, ByVal Vuelto As Decimal) As Boolean
        cnn = New SqlConnection
        cnn = ser.Abrir
        Dim cmd As SqlClient.SqlCommand
        cmd = cnn.CreateCommand()
        Dim myTrans As SqlTransaction
        ' Transaction named GeneraCobro; the Catch rolls back by this name. As in Insertar, the
        ' statements before the Try run outside the handler.
        myTrans = cnn.BeginTransaction(System.Data.IsolationLevel.ReadUncommitted, "GeneraCobro")
        cmd.Connection = cnn
        cmd.Transaction = myTrans
        ' One application code per call, reserved under a lock held until the transaction ends.
        ' Every APLICACIONRECIBOPAGO row inserted here carries it, and EliminarAplicacionRecibo
        ' later finds and undoes the whole group by this code.
        cmd.CommandText = "SELECT ISNULL(MAX(CODAPLICACION),0) FROM APLICACIONRECIBOPAGO WITH (UPDLOCK, HOLDLOCK)"
        Dim CodAplicacion As Long = CLng(cmd.ExecuteScalar()) + 1
        If CodAplicacion = 0 Then
            CodAplicacion = 1
        End If
        Dim decimales As Integer
        Dim decimalesMonedaPrincipal As Integer
        Dim cotxdiaFC As String
        Dim cotxdiaMonPrin As String

        Dim cotxdiaReciboDia As String
        Dim cotxdiaRecibo As String


        Try
            Dim band As Integer = 0
            Dim cantidad As Integer = 0

            Dim respuesta As Integer = 0
            Dim conforcobro As Integer = 0
            Dim k As Integer = 0
            If detFormaCobro.Rows.Count > 0 Then
                For i = 0 To detFormaCobro.Rows.Count - 1
                    Dim Importe_monedaPrincipalFC As String
                    Importe_monedaPrincipalFC = detFormaCobro.Rows(i).Item("importe")
                    Importe_monedaPrincipalFC = Importe_monedaPrincipalFC.Replace(".", "")
                    Importe_monedaPrincipalFC = Importe_monedaPrincipalFC.Replace(",", ".")
                    Dim cotiz1 As Decimal
                    Dim cotiz2 As Decimal
                    ' cotiz1 is the payment row's rate to the main currency. Dividing a
                    ' main-currency amount by it gives the payment-currency figure by which
                    ' PAGANZAS.SALDO is lowered.
                    cotiz1 = detFormaCobro.Rows(i).Item("cotizacion1")
                    cotiz2 = detFormaCobro.Rows(i).Item("cotizacion2")
                    ' The day's rates for the payment currency, the main currency and the receipt
                    ' are rewritten into SQL literals once per payment row. They are stored on
                    ' every application row that the payment row produces.
                    cotxdiaFC = detFormaCobro.Rows(i).Item("cotizacion1hoy")
                    cotxdiaMonPrin = detFormaCobro.Rows(i).Item("cotizacion2hoy")
                    cotxdiaReciboDia = detFormaCobro.Rows(i).Item("cotizacion1recibohoy")
                    cotxdiaRecibo = detFormaCobro.Rows(i).Item("cotizacion2recibohoy")
                    decimales = detFormaCobro.Rows(i).Item("CantidadDecimales")
                    cotxdiaFC = cotxdiaFC.Replace(".", "")
                    cotxdiaFC = cotxdiaFC.Replace(",", ".")
                    cotxdiaMonPrin = cotxdiaMonPrin.Replace(".", "")
                    cotxdiaMonPrin = cotxdiaMonPrin.Replace(",", ".")
                    cotxdiaReciboDia = cotxdiaReciboDia.Replace(".", "")
                    cotxdiaReciboDia = cotxdiaReciboDia.Replace(",", ".")
                    cotxdiaRecibo = cotxdiaRecibo.Replace(".", "")
                    cotxdiaRecibo = cotxdiaRecibo.Replace(",", ".")
                    sql = ""
                    Dim Importe_monedaPrincipaNtaCredito As Decimal
                    If DetFactura.Rows.Count > 0 Then
                        Dim imponamedacobroFC As Decimal
                        Dim imponamedacobroFCaux As Decimal
                        Dim numerocuotaFC As Long
                        Dim cotxdiaFormCobro As Decimal
                        Dim l As Integer
                        Dim codmonedaNotaMov As Long
                        Dim cotxdia1FormCobro As Decimal
                        Dim importeNota As Decimal
                        Dim condec As Integer
                        Dim importealiquidar As Decimal
                        Dim importemonedaprincipalventa As Decimal
                        Dim siguiente As Integer
                        ' SaldoFC is this payment row's budget in the main currency, spent
                        ' installment by installment below.
                        Importe_monedaPrincipaNtaCredito = detFormaCobro.Rows(i).Item("SaldoFC")
                        decimalesMonedaPrincipal = detFormaCobro.Rows(i).Item("DecimalMonedaPrincipal")
                        ' Same resume rule as Insertar: after a row ran out of budget, the next
                        ' payment row restarts one installment back.
                        If respuesta <> 0 Then
                            If k > 0 Then
                                k = k - 1
                            End If
                        End If
                        If k = DetFactura.Rows.Count Then
                            Exit For
                        End If

                        For l = k To DetFactura.Rows.Count - 1
                            k = l
                            If Importe_monedaPrincipaNtaCredito > 0 Then
                                respuesta = 0
                                codmonedaNotaMov = DetFactura.Rows(l).Item("CODMONEDA")
                                cotxdia1FormCobro = DetFactura.Rows(l).Item("COTIZACIONDEBITO")
                                importeNota = DetFactura.Rows(l).Item("Importe")
                                importemonedaprincipalventa = DetFactura.Rows(l).Item("SALDOMONEDAPRINCIPAL")
                                numerocuotaFC = DetFactura.Rows(l).Item("CUOTA")
                                cotxdiaFormCobro = DetFactura.Rows(l).Item("CotizacionDia")
                                condec = DetFactura.Rows(l).Item("CantidadDecimales")

                                If importeNota > 0 Then

                                    importealiquidar = importeNota
                                    ' Every installment is valued in the main currency, whatever
                                    ' its own currency, and capped by the budget. Two back
                                    ' conversions follow: imponamedacobroFCaux into the payment
                                    ' currency with cotiz1 and decimales, and imponamedacobroFC
                                    ' into the installment's currency with its own rate and
                                    ' precision. Example with Importe 100, installment rate 7000,
                                    ' budget 1000000 and cotiz1 7000: 700000 is charged, the
                                    ' budget drops to 300000, and both conversions give 100.
                                    importealiquidar = Math.Round(importealiquidar * cotxdia1FormCobro, condec)
                                    If importealiquidar > Importe_monedaPrincipaNtaCredito Then
                                        importealiquidar = Importe_monedaPrincipaNtaCredito
                                        Importe_monedaPrincipaNtaCredito = 0
                                    ElseIf importealiquidar <= Importe_monedaPrincipaNtaCredito Then
                                        Importe_monedaPrincipaNtaCredito = Importe_monedaPrincipaNtaCredito - importealiquidar
                                        siguiente = 1
                                    End If
                                    imponamedacobroFCaux = Math.Round(importealiquidar / cotiz1, decimales)
                                    imponamedacobroFC = Math.Round(importealiquidar / cotxdia1FormCobro, condec)
                                    importealiquidar = Math.Round(importealiquidar / cotxdia1FormCobro, condec)
                                    ' Once siguiente is set, a back-converted amount above the
                                    ' installment's Importe is replaced by Importe itself.
                                    If siguiente = 1 Then
                                        If importeNota < imponamedacobroFC Then
                                            imponamedacobroFC = importeNota
                                            importealiquidar = importeNota
                                        End If
                                    End If

                                    ' Three text forms, each with the separator rewrite. The
                                    ' installment-currency figures go to the link amount and the
                                    ' SALDOCUOTA deduction; the payment-currency figure goes to
                                    ' SALDO and IMPMONPAGO.
                                    Dim impFCpFconComa As String
                                    Dim imponamedacobroFCaVcomoa As String
                                    Dim imponamedacobroFCauxConComa As String
                                    impFCpFconComa = importealiquidar
                                    imponamedacobroFCaVcomoa = imponamedacobroFC
                                    imponamedacobroFCauxConComa = imponamedacobroFCaux
                                    impFCpFconComa = impFCpFconComa.Replace(".", "")
                                    impFCpFconComa = impFCpFconComa.Replace(",", ".")
                                    imponamedacobroFCaVcomoa = imponamedacobroFCaVcomoa.Replace(".", "")
                                    imponamedacobroFCaVcomoa = imponamedacobroFCaVcomoa.Replace(",", ".")
                                    imponamedacobroFCauxConComa = imponamedacobroFCauxConComa.Replace(".", "")
                                    imponamedacobroFCauxConComa = imponamedacobroFCauxConComa.Replace(",", ".")

                                    sql = ""
                                    ' Lowers the unapplied balance of the PAGANZAS row that
                                    ' matches this payment row's currency and type.
                                    sql = "UPDATE PAGANZAS SET SALDO = SALDO - " & imponamedacobroFCauxConComa & _
                                    " WHERE CODPAGANZAS = " & CodCobranza & " and MON_CODMONEDA = " & detFormaCobro.Rows(i).Item("CodMoneda") & " and CODTIPOPAGO = " & detFormaCobro.Rows(i).Item("CodTipoCobro") & " AND CODEMPRESA = " & CodEmpresa & ""
                                    cmd.CommandText = sql
                                    cmd.ExecuteNonQuery()

                                    sql = ""
                                    Dim afectada As Long
                                    sql = "SELECT MAX(CODPAGOAFECTADA)AS MAXAFECTADA FROM FACTURAPAGOAFECTADA WITH (UPDLOCK, HOLDLOCK)"
                                    cmd.CommandText = sql
                                    dr = cmd.ExecuteReader
                                    Try
                                        dr.Read()
                                        afectada = CLng(dr.Item("MAXAFECTADA") + 1)
                                    Catch ex As Exception
                                    Finally
                                        dr.Close()

                                        If afectada = 0 Then
                                            afectada = 1
                                        End If
                                    End Try
                                    sql = ""
                                    ' Here the purchase code comes from DetFactura's Codventa
                                    ' column, while Insertar reads CodCompra.
                                    sql = "INSERT INTO FACTURAPAGOAFECTADA(CODPAGOAFECTADA, CODPAGANZAS, CODCOMPRA, NUMEROCUOTA, CODMONEDA, " & _
                                    "CODTIPOPAGO, IMPORTE, CODUSUARIO, CODEMPRESA, FECGRA) VALUES(" & afectada & ", " & CodCobranza & ", " & _
                                    DetFactura.Rows(l).Item("Codventa") & ", " & DetFactura.Rows(l).Item("Cuota") & ", " & detFormaCobro.Rows(i).Item("CodMoneda") & ", " & _
                                    detFormaCobro.Rows(i).Item("CodTipoCobro") & ", " & impFCpFconComa & ", " & CodUsuario & ", " & CodEmpresa & ", Getdate())"
                                    cmd.CommandText = sql
                                    cmd.ExecuteNonQuery()

                                    sql = ""
                                    sql = "UPDATE FACTURAPAGAR SET SALDOCUOTA = SALDOCUOTA- " & imponamedacobroFCaVcomoa & _
                                            " WHERE CODCOMPRA = " & DetFactura.Rows(l).Item("Codventa") & " AND NUMEROCUOTA = " & DetFactura.Rows(l).Item("Cuota") & ""
                                    cmd.CommandText = sql
                                    cmd.ExecuteNonQuery()

                                    sql = ""
                                    ' Application record. It ties CodAplicacion to the link just
                                    ' inserted and stores the day's rates and the TIPOAFECTADO
                                    ' value from CodPagare. IMPMONPAGO holds the payment-currency
                                    ' amount taken from SALDO. FechaCobro is the only parameter
                                    ' and defaults to an empty string.
                                    sql = "INSERT INTO APLICACIONRECIBOPAGO(CODAPLICACION, CODPAGOAFECTADA, CODPAGANZAS, CODMONEDA, " & _
                                     "CODTIPOPAGO, FECHAAPLICACION, TIPOAFECTADO, COTIZACION1, COTIZACION2, CODUSUARIO, CODEMPRESA, COTIZACION1REC, COTIZACION2REC, CODCOMPRA, NUMEROCUOTA, IMPMONPAGO) VALUES(" & CodAplicacion & ", " & afectada & "," & CodCobranza & ", " & detFormaCobro.Rows(i).Item("CodMoneda") & ", " & detFormaCobro.Rows(i).Item("CodTipoCobro") & ", @FECHAAPLICACION, " & DetFactura.Rows(l).Item("CodPagare") & ", " & cotxdiaFC & ", " & cotxdiaMonPrin & ", " & CodUsuario & ", " & CodEmpresa & ", " & _
                                        " " & cotxdiaReciboDia & ", " & cotxdiaRecibo & ", " & DetFactura.Rows(l).Item("Codventa") & ", " & DetFactura.Rows(l).Item("Cuota") & ", " & imponamedacobroFCauxConComa & ")"
                                    cmd.CommandText = sql
                                    cmd.Parameters.Clear()
                                    cmd.Parameters.AddWithValue("@FECHAAPLICACION", If(FechaCobro, ""))
                                    cmd.ExecuteNonQuery()
                                    cmd.Parameters.Clear()

                                End If
                            Else
                                respuesta = 1
                                Exit For
                            End If
                        Next

                    End If
                Next
            End If

            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try

                myTrans.Rollback("GeneraCobro")
            Catch ex2 As SqlException

                If Not myTrans.Connection Is Nothing Then

                    MsgBox("Error" & ControlChars.CrLf & ex2.Message)
                    Return False
                End If
            End Try
            MsgBox("Error" & ControlChars.CrLf & ex.Message)
            Return False
        Finally
            cnn.Close()
            ser.Cerrar(cnn)
        End Try
    End Function

    ''' <summary>
    ''' Undoes one application whose code is read from CodAplicada in DetFactura's first row. The
    ''' APLICACIONRECIBOPAGO rows are copied into a local table before being deleted, because their
    ''' link codes and amounts are still needed. They are used to delete the matching
    ''' FACTURAPAGOAFECTADA rows and add IMPMONPAGO back to PAGANZAS.SALDORECIBO. Installment
    ''' balances are restored from DetFactura rows whose Codaplica column equals that code. Returns
    ''' True after commit, False after rollback.
    ''' </summary>
    Public Function EliminarAplicacionRecibo(ByVal valor_de_la_clave_primaria As String, ByVal DetFactura As DataTable, ByVal CodEmpresa As Long, ByVal CodUsuario As Long, ByVal CodSucursal As Long, ByVal CodComprobante As Long, ByVal NumComprobante As String, ByVal TipoCobro As String, ByVal FechaCobro As String, ByVal TotalDescuento As Decimal, ByVal CodMonedaCobro As Long, ByVal Cotizacion1MR As String, ByVal Cotizacion2MR As String, ByVal CodCliente As Long, ByVal detFormaCobro As DataTable, ByVal DetCheque As DataTable, ByVal DetTarjeta As DataTable, ByVal DetNCredito As DataTable, ByVal DetDefinido As DataTable, ByVal canDecimalRecibo As Integer, ByVal vuelto As String) As Boolean
        cnn = New SqlConnection
        Dim ser As New BD.ABD

        cnn = ser.Abrir
        Dim cmd As SqlClient.SqlCommand
        cmd = cnn.CreateCommand()
        ' Stored in the shared myTrans field and rolled back by the name PaganzasEliminar.
        myTrans = cnn.BeginTransaction(System.Data.IsolationLevel.ReadUncommitted, "PaganzasEliminar")
        cmd.Connection = cnn
        cmd.Transaction = myTrans
        Dim pagoafes As Long
        Dim dt As DataColumn
        Dim dc As DataColumn
        Dim dcp As DataColumn
        Dim dcc As DataColumn
        Dim dci As DataColumn
        Dim dcv As DataColumn
        Dim dcu As DataColumn
        Dim dctipo As DataColumn
        Dim dcimp As DataColumn
        Dim dta As DataTable

        Try
            ' An empty DetFactura makes Rows(0) throw, which rolls back and returns False.
            pagoafes = CLng(DetFactura.Rows(0).Item("CodAplicada"))
            sql = ""
            ' The reader is drained into dta and closed before any other statement runs on this
            ' command.
            sql = "select * from APLICACIONRECIBOPAGO where CODAPLICACION = " & pagoafes & ""
            cmd.CommandText = sql
            dr = cmd.ExecuteReader
            ' Local copy of the application rows; only these nine columns are kept.
            dta = New DataTable("DetAplicada")
            dc = New DataColumn("CodAplicacion", GetType(System.Int64))
            dcp = New DataColumn("CodAfectada", GetType(System.Int64))
            dcc = New DataColumn("Codcobranza", GetType(System.Int64))
            dcv = New DataColumn("CodMoneda", GetType(System.Int64))
            dci = New DataColumn("CodForcobro", GetType(System.Int64))
            dctipo = New DataColumn("TipoAfectado", GetType(System.Int64))
            dcu = New DataColumn("Codventa", GetType(System.Int64))
            dt = New DataColumn("Numcuota", GetType(System.Int64))
            dcimp = New DataColumn("ImporteMonedaCobro", GetType(System.Decimal))
            dta.Columns.Add(dc)
            dta.Columns.Add(dcp)
            dta.Columns.Add(dcc)
            dta.Columns.Add(dcv)
            dta.Columns.Add(dci)
            dta.Columns.Add(dctipo)
            dta.Columns.Add(dcu)
            dta.Columns.Add(dt)
            dta.Columns.Add(dcimp)
            Dim cc As Integer
            ' Each new row is added first and then filled through its index. Column lookup by name
            ' ignores case here, so CodAPLICACION and CodforCobro reach the CodAplicacion and
            ' CodForcobro columns.
            While dr.Read = True
                cc = dta.Rows.Count + 1
                Dim filadta As DataRow
                filadta = dta.NewRow
                dta.Rows.Add(filadta)
                dta.Rows(cc - 1).Item("CodAPLICACION") = dr.Item("CODAPLICACION")
                dta.Rows(cc - 1).Item("CodAfectada") = dr.Item("Codpagoafectada")
                dta.Rows(cc - 1).Item("Codcobranza") = dr.Item("Codpaganzas")
                dta.Rows(cc - 1).Item("CodMoneda") = dr.Item("CodMoneda")
                dta.Rows(cc - 1).Item("CodforCobro") = dr.Item("Codtipopago")
                dta.Rows(cc - 1).Item("TipoAfectado") = dr.Item("TipoAfectado")
                dta.Rows(cc - 1).Item("Codventa") = dr.Item("Codcompra")
                dta.Rows(cc - 1).Item("Numcuota") = dr.Item("Numerocuota")
                dta.Rows(cc - 1).Item("ImporteMonedaCobro") = dr.Item("ImpMonPago")
            End While
            dr.Close()

            If DetFactura.Rows.Count > 0 Then
                For i = 0 To DetFactura.Rows.Count - 1
                    Dim codaplica As Integer
                    Dim importe As Decimal
                    Dim importeconcomas As String
                    ' Only rows whose Codaplica equals the application code restore their balance.
                    ' The amount added back is the row's Importe in the installment's units, with
                    ' the separator rewrite.
                    codaplica = DetFactura.Rows(i).Item("Codaplica")
                    importe = DetFactura.Rows(i).Item("Importe")
                    importeconcomas = importe
                    importeconcomas = importeconcomas.Replace(".", "")
                    importeconcomas = importeconcomas.Replace(",", ".")
                    If codaplica = pagoafes Then
                        sql = "UPDATE FACTURAPAGAR SET SALDOCUOTA = SALDOCUOTA+ " & importeconcomas & _
                            " WHERE CODCOMPRA = " & DetFactura.Rows(i).Item("Codventa") & " AND NUMEROCUOTA = " & DetFactura.Rows(i).Item("Cuota") & ""
                        cmd.CommandText = sql
                        cmd.ExecuteNonQuery()
                    End If
                Next

            End If
            sql = ""
            ' The application rows are deleted before their links, and the copy in dta drives the
            ' follow-up work.
            sql = "DELETE FROM APLICACIONRECIBOPAGO WHERE CODAPLICACION = " & pagoafes & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            If dta.Rows.Count > 0 Then
                For i = 0 To dta.Rows.Count - 1
                    Dim codafec As Long
                    Dim importe As String
                    Dim tipoafectado As Long
                    ' For each saved application row, its link row is deleted by CODPAGOAFECTADA
                    ' and its IMPMONPAGO is prepared for the receipt balance.
                    codafec = dta.Rows(i).Item("Codafectada")
                    tipoafectado = dta.Rows(i).Item("TipoAfectado")
                    importe = dta.Rows(i).Item("ImporteMonedaCobro")
                    importe = importe.Replace(".", "")
                    importe = importe.Replace(",", ".")

                    sql = ""
                    sql = "DELETE FROM FACTURAPAGOAFECTADA WHERE CODPAGOAFECTADA = " & codafec & ""
                    cmd.CommandText = sql
                    cmd.ExecuteNonQuery()
                    sql = ""
                    ' The filter has only payment code and company, so every currency and type row
                    ' of that payment gets the addition. This is the same filter Modificar_Recibo
                    ' uses when it lowers SALDORECIBO.
                    sql = "UPDATE PAGANZAS SET SALDORECIBO = SALDORECIBO + " & importe & " WHERE CODPAGANZAS = " & dta.Rows(i).Item("CodCobranza") & " and  CODEMPRESA = " & CodEmpresa & ""
                    cmd.CommandText = sql
                    cmd.ExecuteNonQuery()
                Next

            End If

            ' Audit entry labelled as an application, naming the supplier from CodCliente and
            ' recording no amount, before Commit and on the transactional command.
            auditoria.InsertarMovimiento("Aplicación de Pago Avance", sentfuncion.Descripcion_Tabla("DESSUCURSAL", "SUCURSAL", "CODSUCURSAL", CodSucursal, CodEmpresa), sentfuncion.Descripcion_Tabla("DESCOMPROBANTE", "TIPOCOMPROBANTE", "CODCOMPROBANTE", CodComprobante, CodEmpresa) & " Proveedor = " & sentfuncion.Descripcion_Tabla("RTRIM(NOMBRE)+' '+RTRIM(APELLIDO)", "PROVEEDOR", "CODPROVEEDOR", CodCliente, CodEmpresa), NumComprobante, sentfuncion.Descripcion_Tabla("DESMONEDA", "MONEDA", "CODMONEDA", CodMonedaCobro, CodEmpresa), Cotizacion1MR, Cotizacion2MR, FechaCobro, FechaCobro, "", "", DetFactura.Rows.Count, 0, 0, 1, CodUsuario, CodEmpresa, cmd)
            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try

                myTrans.Rollback("PaganzasEliminar")
            Catch ex2 As SqlException

                If Not myTrans.Connection Is Nothing Then

                    MsgBox("Error" & ControlChars.CrLf & ex2.Message)
                    Return False
                End If
            End Try
            MsgBox("Error" & ControlChars.CrLf & ex.Message)
            Return False
        Finally
            cnn.Close()
            ser.Cerrar(cnn)
        End Try
    End Function
    ''' <summary>
    ''' Lists the distinct payment codes of a company whose TIPPAGO lies between the two bounds,
    ''' inclusive, for stepping through records. Nothing bounds are sent as empty strings.
    ''' </summary>
    Public Function DsRecorrerCodigo(ByVal empcodigo As Long, ByVal TIPOPAGO1 As String, ByVal TIPOPAGO2 As String) As DataSet
        cnn = New SqlConnection
        Dim ser As New BD.ABD
        cnn = ser.Abrir
        da = New SqlDataAdapter
        sql = ""
        sql = "SELECT CODPAGANZAS FROM PAGANZAS WHERE CODEMPRESA = " & empcodigo & " AND TIPPAGO BETWEEN @TIPOPAGO1 AND @TIPOPAGO2 GROUP BY CODPAGANZAS"
        da = New SqlDataAdapter(sql, cnn)
        da.SelectCommand.Parameters.AddWithValue("@TIPOPAGO1", If(TIPOPAGO1, ""))
        da.SelectCommand.Parameters.AddWithValue("@TIPOPAGO2", If(TIPOPAGO2, ""))
        ds = New DataSet
        da.Fill(ds)
        ' Fill leaves an already open connection open, so it is closed here explicitly.
        cnn.Close()
        Return ds
    End Function

    ''' <summary>
    ''' Returns one header row for a payment code by grouping its per-currency and per-type rows.
    ''' Totals use SUM over the rows, and fields shared by all rows take MAX.
    ''' </summary>
    Public Function DsRecorrerDescripcion(ByVal Codigo_de_Busqueda As Long, ByVal EmpCodigo As Long) As DataSet
        cnn = New SqlConnection
        Dim ser As New BD.ABD
        cnn = ser.Abrir
        sql = " "
        sql = "DECLARE @EMPRE NUMERIC(9) " & _
                "SET @EMPRE = " & EmpCodigo & "   " & _
                " SELECT max(CO.CODPAGANZAS) as CODPAGANZAS, MAX(CO.NUMCOMPROBANTE) AS NUMCOMPROBANTE, SUM(CO.IMPORTE*CO.COTIZACION1) AS IMPORTEMONEDAPRINCIPAL, " & _
                " MAX(CO.TOTALDESCUENTO) AS TOTALDESCUENTO,  " & _
                " MAX(CONVERT(VARCHAR(10),CO.FECHAPAGO,103)) AS FECHAPAGO, MAX(CO.CODSUCURSAL) AS CODSUCURSAL,  " & _
                " MAX(CO.CODMONEDA) AS CODMONEDA, MAX(CO.CODPROVEEDOR) AS CODPROVEEDOR,  " & _
                " ISNULL(MAX(CO.IMPORTERECIBO),0) AS IMPORTEMONEDARECIBO,ISNULL(MAX(CO.IMPORTERECIBO),0) AS IMPORTERECIBONETO, " & _
                " ISNULL(MAX(CO.SALDORECIBO),0) AS SALDOMONEDARECIBO, "
        ' Main-currency totals multiply by each row's COTIZACION1, and receipt-currency totals
        ' then divide by COTIZACION1MR. Example: rows of 100 at 7000 and 700000 at 1 with
        ' COTIZACION1MR 7000 give IMPORTEMONEDAPRINCIPAL 1400000 and IMPORTEMONEDARECIBO1 200.
        ' With VUELTOMR 5, IMPORTERECIBONETO1 is 195.
        sql = sql & "" & _
                " MAX(CO.CODCOMPROBANTE) AS CODCOMPROBANTE, MAX(CO.CODTIPOPAGO) AS CODTIPOPAGO,   " & _
                " MAX(CO.CODUSUARIO)AS CODUSUARIO, MAX(CO.CODEMPRESA) AS CODEMPRESA, SUM(CO.SALDO) AS SALDO,  " & _
                " MAX(CO.TIPPAGO) AS TIPPAGO, MAX(CO.COTIZACION1) AS COTIZACION1, MAX(CO.COTIZACION2) AS COTIZACION2, MAX(CO.COTIZACION1MR) AS COTIZACION1MR, MAX(CO.COTIZACION2MR) AS COTIZACION2MR,  " & _
                " MAX(CO.CODMONEDA) AS MONEDARECIBO, SUM(CO.SALDO*CO.COTIZACION1) AS SALDOMONEDAPRINCIPAL,  " & _
                " ISNULL(SUM(CO.SALDO*CO.COTIZACION1/CO.COTIZACION1MR),0) AS SALDORECIBOMR1,  " & _
                " ISNULL(SUM(CO.SALDO*CO.COTIZACION1/CO.COTIZACION1MR),0) AS SALDORECIBOMR,  " & _
                " ISNULL(SUM(CO.IMPORTE*CO.COTIZACION1/CO.COTIZACION1MR),0) AS IMPORTEMONEDARECIBO1,  " & _
                " ISNULL(MAX(CO.VUELTOMR),0) AS VUELTOMONEDARECIBO,  " & _
                " (ISNULL(SUM(CO.IMPORTE*CO.COTIZACION1/CO.COTIZACION1MR),0)- ISNULL(MAX(CO.VUELTOMR),0)) AS IMPORTERECIBONETO1,  " & _
                " (ISNULL(SUM(CO.SALDO*CO.COTIZACION1/CO.COTIZACION1MR),0)-ISNULL(MAX(CO.VUELTOMR),0)) AS SALDOMONEDARECIBO1,  "
        ' Descriptions come from correlated subqueries on the grouped codes, restricted to the
        ' company. A missing match becomes an empty string through ISNULL.
        sql = sql & "" & _
                " isnull(rtrim(cast((SELECT RTRIM(M.NUMMONEDA) AS NUMMONEDA FROM MONEDA M WHERE MAX(CO.CODMONEDA) = M.CODMONEDA AND M.CODEMPRESA = @EMPRE) AS VARCHAR(40))),'') AS NUMMONEDARECIBO,  " & _
                " isnull(rtrim(cast((SELECT RTRIM(M.DESMONEDA) AS DESMONEDA FROM MONEDA M WHERE MAX(CO.CODMONEDA) = M.CODMONEDA AND M.CODEMPRESA = @EMPRE) AS VARCHAR(40))),'') AS DESMONEDARECIBO,  " & _
                " isnull(rtrim(cast((SELECT RTRIM(C.NUMPROVEEDOR) AS NUMPROVEEDOR FROM PROVEEDOR C WHERE MAX(CO.CODPROVEEDOR) = C.CODPROVEEDOR AND C.CODEMPRESA = @EMPRE) AS VARCHAR(40))),'') AS NUMPROVEEDOR,  " & _
                " isnull(rtrim(cast((SELECT RTRIM(RTRIM(C.APELLIDO)+', '+ RTRIM(C.NOMBRE)) AS NOMBREPROVEEDOR FROM PROVEEDOR C WHERE MAX(CO.CODPROVEEDOR) = C.CODPROVEEDOR AND C.CODEMPRESA = @EMPRE) AS VARCHAR(40))),'') AS NOMBREPROVEEDOR, " & _
                " isnull(rtrim(cast((SELECT RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL FROM SUCURSAL S WHERE MAX(CO.CODSUCURSAL) = S.CODSUCURSAL AND S.CODEMPRESA = @EMPRE) AS VARCHAR(40))),'') AS NUMSUCURSAL,  " & _
                " isnull(rtrim(cast((SELECT RTRIM(S.DESSUCURSAL) AS DESSUCURSAL FROM SUCURSAL S WHERE MAX(CO.CODSUCURSAL) = S.CODSUCURSAL AND S.CODEMPRESA = @EMPRE) AS VARCHAR(40))),'') AS DESSUCURSAL,  " & _
                " isnull(rtrim(cast((SELECT RTRIM(T.NUMTIPOCOMPRO) AS NUMTIPOCOMPRO FROM TIPOCOMPROBANTE T WHERE MAX(CO.CODCOMPROBANTE) = T.CODCOMPROBANTE AND T.CODEMPRESA = @EMPRE) AS VARCHAR(40))),'') AS NUMTIPOCOMPRO,  " & _
                " isnull(rtrim(cast((SELECT RTRIM(T.DESCOMPROBANTE) AS DESCOMPROBANTE FROM TIPOCOMPROBANTE T WHERE MAX(CO.CODCOMPROBANTE) = T.CODCOMPROBANTE AND T.CODEMPRESA = @EMPRE) AS VARCHAR(40))),'') AS DESCOMPROBANTE  " & _
                " FROM PAGANZAS CO  " & _
                " WHERE CO.CODPAGANZAS = " & Codigo_de_Busqueda & " AND CO.CODEMPRESA = @EMPRE  " & _
                " GROUP BY CO.CODPAGANZAS "
        da = New SqlDataAdapter
        da = New SqlDataAdapter(sql, cnn)
        ds = New DataSet
        da.Fill(ds)
        ' Fill does not close a connection that was already open, so it is closed before being
        ' passed to Cerrar.
        cnn.Close()
        ser.Cerrar(cnn)
        Return ds

    End Function
    ''' <summary>
    ''' Returns an open reader with one row per currency and payment type of a payment: amounts,
    ''' balances, main- and receipt-currency figures and descriptions. ISNULL defaults missing codes
    ''' and amounts to 0.
    ''' </summary>
    Public Function Paganzas_FormaPago(ByVal CODPAGANZAS As Long, ByVal CodEmpresa As Long) As SqlDataReader
        cnn = New SqlConnection
        cnn = ser.Abrir
        sql = " "
        sql = " DECLARE @EMPRE NUMERIC(9) " & _
             " SET @EMPRE =  " & CodEmpresa & "    " & _
            "  SELECT CO.CODPAGANZAS,  RTRIM(CO.NUMCOMPROBANTE) AS NUMCOMPROBANTE, (CO.IMPORTE*CO.COTIZACION1) AS IMPORTEMONEDAPRINCIPAL,  " & _
            " ISNULL(CO.TOTALDESCUENTO,0) AS TOTALDESCUENTO, CONVERT(VARCHAR(10),CO.FECHAPAGO,103) AS FECHAPAGO, CO.CODSUCURSAL,  " & _
            " ISNULL(CO.MON_CODMONEDA,0) AS CODMONEDA, ISNULL(CO.CODPROVEEDOR,0) AS CODPROVEEDOR,  " & _
            " ISNULL(IMPORTE,0) AS IMPORTE,  " & _
            " ISNULL(CO.CODCOMPROBANTE,0) AS CODCOMPROBANTE, ISNULL(CO.CODTIPOPAGO,0) AS CODTIPOPAGO,   " & _
            " ISNULL(CO.CODUSUARIO,0)AS CODUSUARIO, ISNULL(CO.CODEMPRESA,0) AS CODEMPRESA, ISNULL(CO.SALDO,0) AS SALDO,  " & _
            " ISNULL(CO.TIPPAGO,0) AS TIPPAGO, ISNULL(CO.COTIZACION1,0) AS COTIZACION1, ISNULL(CO.COTIZACION2,0) AS COTIZACION2, ISNULL(CO.COTIZACION1MR,0) AS COTIZACION1MR, ISNULL(CO.COTIZACION2MR,0) AS COTIZACION2MR,  " & _
            " ISNULL(CO.CODMONEDA,0) AS MONEDARECIBO, ISNULL(CO.SALDO*CO.COTIZACION1,0) AS SALDOMONEDAPRINCIPAL,  " & _
            " ISNULL(CO.SALDO*CO.COTIZACION1/CO.COTIZACION1MR,0) AS SALDOMONEDARECIBO,  " & _
            " ISNULL(CO.IMPORTE*CO.COTIZACION1/CO.COTIZACION1MR,0) AS IMPORTEMONEDARECIBO,  " & _
            " isnull(rtrim(cast((SELECT RTRIM(M.NUMMONEDA) AS NUMMONEDA FROM MONEDA M WHERE CO.MON_CODMONEDA = M.CODMONEDA AND M.CODEMPRESA = @EMPRE) AS VARCHAR(40))),'') AS NUMMONEDA,  " & _
            " isnull(rtrim(cast((SELECT RTRIM(M.DESMONEDA) AS DESMONEDA FROM MONEDA M WHERE CO.MON_CODMONEDA = M.CODMONEDA AND M.CODEMPRESA = @EMPRE) AS VARCHAR(40))),'') AS DESMONEDA,  " & _
            " isnull(rtrim(cast((SELECT RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL FROM SUCURSAL S WHERE CO.CODSUCURSAL = S.CODSUCURSAL AND S.CODEMPRESA = @EMPRE) AS VARCHAR(40))),'') AS NUMSUCURSAL,  " & _
            " isnull(rtrim(cast((SELECT RTRIM(S.DESSUCURSAL) AS DESSUCURSAL FROM SUCURSAL S WHERE CO.CODSUCURSAL = S.CODSUCURSAL AND S.CODEMPRESA = @EMPRE) AS VARCHAR(40))),'') AS DESSUCURSAL,  " & _
            " isnull(rtrim(cast((SELECT RTRIM(T.NUMTIPOCOMPRO) AS NUMTIPOCOMPRO FROM TIPOCOMPROBANTE T WHERE CO.CODCOMPROBANTE = T.CODCOMPROBANTE AND T.CODEMPRESA = @EMPRE) AS VARCHAR(40))),'') AS NUMTIPOCOMPRO,  " & _
            " isnull(rtrim(cast((SELECT RTRIM(T.DESCOMPROBANTE) AS DESCOMPROBANTE FROM TIPOCOMPROBANTE T WHERE CO.CODCOMPROBANTE = T.CODCOMPROBANTE AND T.CODEMPRESA = @EMPRE) AS VARCHAR(40))),'') AS DESCOMPROBANTE,  " & _
            " isnull(rtrim(cast((SELECT RTRIM(M.NUMMONEDA) AS NUMMONEDAREC FROM MONEDA M WHERE CO.CODMONEDA = M.CODMONEDA AND M.CODEMPRESA = @EMPRE) AS VARCHAR(40))),'') AS NUMMONEDAREC,  " & _
            " isnull(rtrim(cast((SELECT RTRIM(M.DESMONEDA) AS DESMONEDAREC FROM MONEDA M WHERE CO.CODMONEDA = M.CODMONEDA AND M.CODEMPRESA = @EMPRE) AS VARCHAR(40))),'') AS DESMONEDAREC,   " & _
            " isnull(rtrim(cast((SELECT RTRIM(TF.NUMTIPOPAGO) AS NUMFORCOBRO FROM TIPOPAGO TF WHERE CO.CODTIPOPAGO = TF.CODTIPOPAGO AND TF.CODEMPRESA = @EMPRE) AS VARCHAR(40))),'') AS NUMTIPOPAGO,  " & _
            " isnull(rtrim(cast((SELECT RTRIM(TF.DESTIPOPAGO) AS DESFORCOBRO FROM TIPOPAGO TF WHERE CO.CODTIPOPAGO = TF.CODTIPOPAGO AND TF.CODEMPRESA = @EMPRE) AS VARCHAR(40))),'') AS DESTIPOPAGO   " & _
            " FROM PAGANZAS CO  " & _
            " WHERE CO.CODPAGANZAS =  " & CODPAGANZAS & "  AND CO.CODEMPRESA = @EMPRE  "
        cmd = New SqlClient.SqlCommand(sql, cnn)
        ' CommandBehavior.CloseConnection ties the connection to the reader, so the caller must
        ' close the reader to release it.
        dr = cmd.ExecuteReader(CommandBehavior.CloseConnection)
        Return dr

    End Function

    ''' <summary>
    ''' Reader over a payment's installment links, grouped by payment, purchase and installment.
    ''' Several links for one installment, such as one per payment row, collapse into one row with
    ''' their IMPORTE summed as IMPORTEDEBITO.
    ''' </summary>
    Public Function Paganzas_FacturaAfectada(ByVal CODPAGANZAS As Long, ByVal CodEmpresa As Long) As SqlDataReader
        cnn = New SqlConnection
        cnn = ser.Abrir
        sql = " "
        ' Purchase, voucher, currency and receipt data come from correlated subqueries on the
        ' grouped codes. The CAST makes numeric values such as COTIZACION1DEBITO and
        ' CODMONEDADEBITO come back as text.
        sql = " DECLARE @EMPRE NUMERIC(9), @CODPAGANZAS  NUMERIC(18)  " & _
            " SET @EMPRE =  " & CodEmpresa & "  " & _
            " SET @CODPAGANZAS =  " & CODPAGANZAS & "    " & _
            "  SELECT ISNULL(MAX(FA.CODPAGOAFECTADA),0) AS CODAFECTADA, ISNULL(MAX(FA.CODPAGANZAS),0) AS CODPAGANZAS,  " & _
            " ISNULL(MAX(FA.CODMONEDA),0) AS CODMONEDA, ISNULL(MAX(FA.CODTIPOPAGO),0) AS CODTIPOPAGO,   " & _
            " ISNULL(MAX(FA.NUMEROCUOTA),0) AS NUMEROCUOTA, ISNULL(MAX(FA.CODCOMPRA),0) AS CODCOMPRA,   " & _
            " ISNULL(SUM(FA.IMPORTE),0) AS IMPORTEDEBITO,  " & _
            " isnull(rtrim(cast((SELECT RTRIM(T.NUMTIPOCOMPRO) AS NUMTIPOCOMPRO FROM TIPOCOMPROBANTE T, COMPRAS C WHERE C.CODCOMPROBANTE = T.CODCOMPROBANTE AND C.CODEMPRESA = @EMPRE AND MAX(FA.CODCOMPRA)= C.CODCOMPRA) AS VARCHAR(40))),'') AS NUMTIPOCOMPRO,  " & _
            "  isnull(rtrim(cast((SELECT RTRIM(T.DESCOMPROBANTE) AS DESCOMPROBANTE FROM TIPOCOMPROBANTE T, COMPRAS C WHERE C.CODCOMPROBANTE = T.CODCOMPROBANTE AND C.CODEMPRESA = @EMPRE AND MAX(FA.CODCOMPRA)= C.CODCOMPRA) AS VARCHAR(40))),'') AS DESCOMPROBANTE,  " & _
            " isnull(rtrim(cast((SELECT C.NUMCOMPRA  FROM COMPRAS C WHERE C.CODEMPRESA = @EMPRE AND MAX(FA.CODCOMPRA)= C.CODCOMPRA) AS VARCHAR(40))),'') AS NUMCOMPRA,  " & _
            "  isnull(rtrim(cast((SELECT C.COTIZACION1  FROM COMPRAS C WHERE C.CODEMPRESA = @EMPRE AND MAX(FA.CODCOMPRA)= C.CODCOMPRA) AS VARCHAR(40))),'') AS COTIZACION1DEBITO,  " & _
            " isnull(rtrim(cast((SELECT C.COTIZACION2  FROM COMPRAS C WHERE C.CODEMPRESA = @EMPRE AND MAX(FA.CODCOMPRA)= C.CODCOMPRA) AS VARCHAR(40))),'') AS COTIZACION2DEBITO, " & _
            " isnull(rtrim(cast((SELECT C.CODMONEDA  FROM COMPRAS C WHERE C.CODEMPRESA = @EMPRE AND MAX(FA.CODCOMPRA)= C.CODCOMPRA) AS VARCHAR(40))),'') AS CODMONEDADEBITO,  " & _
            " isnull(rtrim(cast((SELECT RTRIM(M.NUMMONEDA) AS NUMMONEDA FROM MONEDA M, COMPRAS C WHERE C.CODMONEDA = M.CODMONEDA AND C.CODEMPRESA = @EMPRE AND MAX(FA.CODCOMPRA)= C.CODCOMPRA) AS VARCHAR(40))),'') AS NUMMONEDADEB,  " & _
            "  isnull(rtrim(cast((SELECT RTRIM(M.DESMONEDA) AS DESMONEDA FROM MONEDA M, COMPRAS C WHERE C.CODMONEDA = M.CODMONEDA AND C.CODEMPRESA = @EMPRE AND MAX(FA.CODCOMPRA)= C.CODCOMPRA) AS VARCHAR(40))),'') AS DESMONEDADEB,  " & _
            "  isnull(rtrim(cast((SELECT MAX(CO.CODMONEDA) AS MONEDARECIBO FROM PAGANZAS CO WHERE CO.CODEMPRESA = @EMPRE AND MAX(FA.CODPAGANZAS)= CO.CODPAGANZAS GROUP BY CODPAGANZAS) AS VARCHAR(40))),'') AS CODMONEDARECIBO,  " & _
            " isnull(rtrim(cast((SELECT MAX(CO.COTIZACION1MR) AS COTIZACIONRECIBO FROM PAGANZAS CO WHERE CO.CODEMPRESA = @EMPRE AND MAX(FA.CODPAGANZAS)= CO.CODPAGANZAS GROUP BY CODPAGANZAS) AS VARCHAR(40))),'') AS COTIZACIONRECIBO   " & _
            " FROM FACTURAPAGOAFECTADA FA   " & _
            " WHERE FA.CODPAGANZAS  = @CODPAGANZAS    " & _
            " GROUP BY CODPAGANZAS, CODCOMPRA, NUMEROCUOTA "
        cmd = New SqlClient.SqlCommand(sql, cnn)
        ' Closing the returned reader also closes the connection.
        dr = cmd.ExecuteReader(CommandBehavior.CloseConnection)
        Return dr
    End Function

    '***metodos con 2 parametros, para pasar el codigo de la cobranza y la empresa
    Public Function DsRecorrerCodigoReten(ByVal CODPAGANZAS As Long, ByVal empcodigo As Long) As DataSet
        ' Retentions recorded for a payment: COBRORETENCION rows joined to COBRORETEN on
        ' CODCOMPRARETEN, filtered by payment and company, with the currency and payment type of
        ' the COBRORETEN side.
        cnn = New SqlConnection
        Dim ser As New BD.ABD
        cnn = ser.Abrir
        da = New SqlDataAdapter
        sql = ""
        sql = "SELECT CRT.CODCOMPRARETEN, CRT.FECHA, CRT.CONCEPTO, CRT.VALORRENTA, CRT.VALORRENTA2, CRT.VALORIVA, CRT.MONTO, CRT.BASE, CRT.IMPORTE, CRT.RESPONSABLE, CRT.RUCCI, CRT.NUMCOMPRARETEN, CR.CODMONEDA, CR.CODTIPOPAGO FROM COBRORETENCION CRT, COBRORETEN CR WHERE CRT.CODCOMPRARETEN = CR.CODCOMPRARETEN AND CR.CODPAGANZAS = " & CODPAGANZAS & " AND CRT.CODEMPRESA = " & empcodigo & " "
        da = New SqlDataAdapter(sql, cnn)
        ds = New DataSet
        da.Fill(ds)

        cnn.Close()
        ser.Cerrar(cnn)
        Return ds
    End Function

    Public Function DsRecorrerRetencion(ByVal codcomprareten As Long, ByVal empcodigo As Long) As DataSet
        ' Retention type lines of one retention with type code and description. A line whose type
        ' has no match in TIPORETENCION is left out by the join.
        cnn = New SqlConnection
        Dim ser As New BD.ABD
        cnn = ser.Abrir
        da = New SqlDataAdapter
        da = New SqlDataAdapter("SELECT CTR.CODCOMPRARETEN, CTR.CODTIPORETEN, RTRIM(TR.NUMTIPORETEN) AS NUMTIPORETEN, RTRIM(TR.DESTIPORETEN) AS DESTIPORETEN, CTR.IMPORTE, CTR.PORCENTAJE FROM COBROTIPORETEN CTR, TIPORETENCION TR WHERE CTR.CODEMPRESA = " & empcodigo & " AND CTR.CODCOMPRARETEN = " & codcomprareten & " AND CTR.CODTIPORETEN = TR.CODTIPORETEN ", cnn)
        ds = New DataSet
        da.Fill(ds)
        cnn.Close()
        ser.Cerrar(cnn)
        Return ds
    End Function
    Public Function DsCargarCheque(ByVal CODPAGANZAS As Long, ByVal codmoneda As Long, ByVal CODTIPOPAGO As Long, ByVal empcodigo As Long) As DataSet
        ' Cheques of a payment with bank and currency names. The comma joins act as inner joins,
        ' so a cheque whose bank or currency has no match is not returned. Rows are filtered by
        ' company and payment code.
        cnn = New SqlConnection
        Dim ser As New BD.ABD
        cnn = ser.Abrir
        da = New SqlDataAdapter
        da = New SqlDataAdapter("SELECT CH.NUMEROCHEQUE AS NUMCHEQUE, CH.CODBANCO, RTRIM(BA.NUMBANCO) AS NUMBANCO, RTRIM(BA.DESBANCO) AS DESBANCO, CH.CODMONEDA, RTRIM(MO.NUMMONEDA) AS NUMMONEDA, RTRIM(MO.DESMONEDA) AS DESMONEDA, CH.FECHAVCTO, CH.IMPORTE, CH.COTIZACION1, CH.COTIZACION2, CH.BENEFICIARIO, CH.CODTIPOPAGO FROM CHEQUEEMITIDO CH, BANCO BA, MONEDA MO WHERE CH.CODEMPRESA = " & empcodigo & " AND CH.CODPAGANZAS = " & CODPAGANZAS & " AND CH.CODBANCO = BA.CODBANCO AND CH.CODMONEDA = MO.CODMONEDA ", cnn)
        ds = New DataSet
        da.Fill(ds)
        cnn.Close()
        ser.Cerrar(cnn)
        Return ds
    End Function
    Function Ventas_Debitos(ByVal CODCOMPRA As Long, ByVal CodigoEmpresa As Integer, Optional ByVal Cuota As String = "") As DataSet
        ' Open installments (SALDOCUOTA > 0) of one purchase, with purchase, currency and supplier
        ' data. CANTIDADCUOTA is the highest installment number of the purchase, not the number of
        ' open ones.
        cnn = New SqlConnection
        cnn = ser.Abrir
        da = New SqlDataAdapter
        sql = ""
        ' Cuota is pasted into the WHERE clause as is. It must be empty, which is the default, or
        ' a full condition starting with AND, such as ' AND FC.NUMEROCUOTA = 2'.
        sql = " Declare @empre numeric(5), @CODCOMPRA numeric(18) " & _
            " Set @empre    =   " & CodigoEmpresa & "  set @CODCOMPRA =  " & CODCOMPRA & "" & _
         "  select  C.CODCOMPRA, C.CODPROVEEDOR, C.codmoneda, C.cotizacion1, C.cotizacion2,C.CODCOMPROBANTE, RTRIM(C.NUMCOMPRA) AS NUMCOMPRA,  " & _
         " isnull(rtrim(cast((SELECT RTRIM(M.NUMMONEDA) AS NUMMONEDA FROM MONEDA M WHERE C.CODMONEDA = M.CODMONEDA AND M.CODEMPRESA = @EMPRE) AS VARCHAR(40))),'') AS NUMMONEDA,   " & _
         " isnull(rtrim(cast((SELECT RTRIM(M.DESMONEDA) AS DESMONEDA FROM MONEDA M WHERE C.CODMONEDA = M.CODMONEDA AND M.CODEMPRESA = @EMPRE) AS VARCHAR(40))),'') AS DESMONEDA,   " & _
                           " isnull(rtrim(cast((SELECT RTRIM(P.NUMPROVEEDOR) AS NUMPROVEEDOR FROM PROVEEDOR P WHERE P.CODPROVEEDOR = C.CODPROVEEDOR AND C.CODEMPRESA = @EMPRE) AS VARCHAR(40))),'') AS NUMPROVEEDOR,   " & _
                           " isnull(rtrim(cast((SELECT RTRIM(RTRIM(P.APELLIDO)+', '+ RTRIM(P.NOMBRE)) AS NOMBREPROVEEDOR FROM PROVEEDOR P WHERE P.CODPROVEEDOR = C.CODPROVEEDOR AND C.CODEMPRESA = @EMPRE) AS VARCHAR(40))),'') AS NOMBREPROVEEDOR,   " & _
                           " FC.CODCOMPRA AS CODDEBITO,  " & _
                           " FC.SALDOCUOTA AS SALDO,  " & _
                           " FC.IMPORTECUOTA AS IMPORTE,  " & _
         " FC.NUMEROCUOTA AS CUOTACONSALDO,   " & _
                           " isnull((SELECT MAX(FC.NUMEROCUOTA) AS CANTIDADCUOTA FROM FACTURAPAGAR FC WHERE C.CODCOMPRA = FC.CODCOMPRA AND FC.CODEMPRESA = @EMPRE),0) AS CANTIDADCUOTA   " & _
                           "  FROM COMPRAS C, FACTURAPAGAR FC  " & _
                           " WHERE C.CODCOMPRA = @CODCOMPRA AND C.CODEMPRESA = @EMPRE AND FC.CODCOMPRA = C.CODCOMPRA " & Cuota & " " & _
                           " AND FC.SALDOCUOTA > 0 "
        da = New SqlDataAdapter(sql, cnn)
        ds = New DataSet
        da.Fill(ds)
        cnn.Close()
        ser.Cerrar(cnn)
        Return ds
    End Function

    Function Ventas_Debitos_Cuotas(ByVal CODCOMPRA As String, ByVal CodigoEmpresa As Integer) As DataSet
        ' Installments with purchase data. Rows are not limited to open balances.
        cnn = New SqlConnection
        cnn = ser.Abrir
        sql = ""
        ' CODCOMPRA is not a code but a condition placed inside parentheses in the WHERE clause,
        ' for example 'FC.CODCOMPRA = 10 OR FC.CODCOMPRA = 12'. When the purchase row is missing,
        ' the ISNULL defaults give rates of 1, currency 0 and SALDOMONEDAPRINCIPAL 1.
        sql = " Declare @empre numeric(5) " & _
            " Set @empre    =  " & CodigoEmpresa & "  " & _
            "  select FC.CODCOMPRA, FC.NUMEROCUOTA, FC.IMPORTECUOTA, FC.SALDOCUOTA, CONVERT(VARCHAR(10),FC.FECHAVCTO,103) AS FECHAVCTO,  " & _
         " ISNULL((SELECT (V.NUMCOMPRA) AS NUMCOMPRA FROM COMPRAS V WHERE V.CODCOMPRA = FC.CODCOMPRA AND V.CODEMPRESA = @EMPRE),0)AS NUMCOMPRA, " & _
         " ISNULL((SELECT (V.FECHACOMPRA) AS FECHACOMPRA FROM COMPRAS V WHERE V.CODCOMPRA = FC.CODCOMPRA AND V.CODEMPRESA = @EMPRE),'')AS FECHAMOV, " & _
         " ISNULL((SELECT (V.COTIZACION1) AS COTIZACION1 FROM COMPRAS V WHERE V.CODCOMPRA = FC.CODCOMPRA AND V.CODEMPRESA = @EMPRE),1)AS COTIZACION1, " & _
         " ISNULL((SELECT (V.COTIZACION2) AS COTIZACION1 FROM COMPRAS V WHERE V.CODCOMPRA = FC.CODCOMPRA AND V.CODEMPRESA = @EMPRE),1)AS COTIZACION2, " & _
         " ISNULL((SELECT (V.CODMONEDA) AS CODMONEDA FROM COMPRAS V WHERE V.CODCOMPRA = FC.CODCOMPRA AND V.CODEMPRESA = @EMPRE),0)AS CODMONEDA, " & _
         " ISNULL((SELECT (V.COTIZACION1*FC.SALDOCUOTA) AS SALDOCUOTAMONEDAPRIN FROM COMPRAS V WHERE V.CODCOMPRA = FC.CODCOMPRA AND V.CODEMPRESA = @EMPRE),1) AS  SALDOMONEDAPRINCIPAL  " & _
          " from FACTURAPAGAR FC  " & _
                           "  WHERE FC.CODEMPRESA = @EMPRE  AND ( " & CODCOMPRA & ") ORDER BY FC.CODCOMPRA "
        da = New SqlDataAdapter(sql, cnn)
        ds = New DataSet
        da.Fill(ds)
        cnn.Close()
        ser.Cerrar(cnn)
        Return ds
    End Function

    Public Function Debitos_Proveedor(ByVal CodProveedor As Long, ByVal CodEmpresa As Long, ByVal MonedaRecibo As Long) As SqlClient.SqlDataReader
        ' Reader over every installment with a non-zero balance of a supplier's purchases in the
        ' given receipt currency. Dates are returned as dd/mm/yyyy text.
        cnn = New SqlConnection
        cnn = ser.Abrir
        sql = " "
        ' FECHA converts FECHAVCTO with style 103 to give ORDER BY a date, so installments come
        ' out oldest due date first. SALDOMONEDAPRINCIPAL is the balance times the purchase's
        ' COTIZACION1.
        sql = "DECLARE @EMPRE NUMERIC(9), @CODPROVEEDOR  NUMERIC(18) " & _
             " SET @EMPRE =  " & CodEmpresa & " " & _
             " SET @CODPROVEEDOR =  " & CodProveedor & "  " & _
             " select 'D' as DEBITO, FA.CODCOMPRA, FA.IMPORTECUOTA, FA.SALDOCUOTA, C.CODMONEDA, " & _
            " C.COTIZACION1, C.COTIZACION2, C.CODPROVEEDOR, CONVERT(VARCHAR(10),C.FECHACOMPRA,103) AS FECHACOMPRA, CONVERT(VARCHAR(10),FA.FECHAVCTO,103) AS FECHAVCTO, CONVERT(DATETIME, FA.FECHAVCTO, 103) AS FECHA, FA.NUMEROCUOTA, C.NUMCOMPRA, C.CODCOMPROBANTE," & _
            "CONVERT(VARCHAR(10),C.FECHACOMPRA,103) AS FECHAEMISION, " & _
            "CONVERT(VARCHAR(10),FA.FECHAVCTO,103) AS FECHAVENCIMIENTO, " & _
            "ISNULL(FA.SALDOCUOTA*C.COTIZACION1,0) AS SALDOMONEDAPRINCIPAL, " & _
            "isnull(rtrim(cast((SELECT RTRIM(M.NUMMONEDA) AS NUMMONEDA FROM MONEDA M WHERE C.CODMONEDA = M.CODMONEDA AND M.CODEMPRESA = @EMPRE) AS VARCHAR(40))),'') AS NUMMONEDA, " & _
            "isnull(rtrim(cast((SELECT RTRIM(M.DESMONEDA) AS DESMONEDA FROM MONEDA M WHERE C.CODMONEDA = M.CODMONEDA AND M.CODEMPRESA = @EMPRE) AS VARCHAR(40))),'') AS DESMONEDA, " & _
            "isnull(rtrim(cast((SELECT RTRIM(T.NUMTIPOCOMPRO) AS NUMTIPOCOMPRO FROM TIPOCOMPROBANTE T WHERE C.CODCOMPROBANTE = T.CODCOMPROBANTE AND T.CODEMPRESA = @EMPRE) AS VARCHAR(40))),'') AS NUMTIPOCOMPRO, " & _
            "isnull(rtrim(cast((SELECT RTRIM(T.DESCOMPROBANTE) AS DESCOMPROBANTE FROM TIPOCOMPROBANTE T WHERE C.CODCOMPROBANTE = T.CODCOMPROBANTE AND T.CODEMPRESA = @EMPRE) AS VARCHAR(40))),'') AS DESCOMPROBANTE " & _
            " FROM FACTURAPAGAR FA, COMPRAS C " & _
            " WHERE FA.CODCOMPRA = C.CODCOMPRA " & _
            " AND FA.SALDOCUOTA <> 0 " & _
            " AND C.CODMONEDA = " & MonedaRecibo & " " & _
            " AND C.CODPROVEEDOR = @CODPROVEEDOR AND C.CODEMPRESA = @EMPRE  ORDER BY FECHA "
        cmd = New SqlClient.SqlCommand(sql, cnn)
        ' Closing the returned reader also closes the connection.
        dr = cmd.ExecuteReader(CommandBehavior.CloseConnection)
        Return dr
    End Function


    Public Function ReciboAplicado_Facturas(ByVal CodPaganza As Long, ByVal CodEmpresa As Long) As SqlClient.SqlDataReader
        ' Reader over a payment's links that have an application row, grouped by application,
        ' purchase and installment, with IMPORTE summed into IMPORTEDEBITO.
        cnn = New SqlConnection
        cnn = ser.Abrir
        sql = " "
        ' CODAPLICADA is the application code of each group. CODAPLICACION is a separate subquery
        ' giving the highest application code of the whole payment. Purchase and currency values
        ' come back as text because of the CAST.
        sql = "DECLARE @EMPRE NUMERIC(9), @CODCOBRANZA  NUMERIC(18)" & _
             " SET @EMPRE = " & CodEmpresa & "" & _
             " SET @CODCOBRANZA = " & CodPaganza & " " & _
             " SELECT ISNULL(MAX(FA.CODPAGOAFECTADA),0) AS CODAFECTADA, ISNULL(MAX(FA.CODPAGANZAS),0) AS CODCOBRANZA," & _
             "ISNULL(MAX(FA.CODMONEDA),0) AS CODMONEDA, ISNULL(MAX(FA.CODTIPOPAGO),0) AS CODFORCOBRO, ISNULL(MAX(FA.NUMEROCUOTA),0) AS CODNUMEROCUOTA, ISNULL(MAX(FA.CODCOMPRA),0) AS CODVENTA, " & _
             "ISNULL(SUM(FA.IMPORTE),0) AS IMPORTEDEBITO, ISNULL(MAX(AP.CODAPLICACION),0) AS CODAPLICADA," & _
             "isnull(rtrim(cast((SELECT RTRIM(T.NUMTIPOCOMPRO) AS NUMTIPOCOMPRO FROM TIPOCOMPROBANTE T, COMPRAS V WHERE V.CODCOMPROBANTE = T.CODCOMPROBANTE AND T.CODEMPRESA = @EMPRE AND MAX(FA.CODCOMPRA)= V.CODCOMPRA) AS VARCHAR(40))),'') AS NUMTIPOCOMPRO, " & _
             "isnull(rtrim(cast((SELECT RTRIM(T.DESCOMPROBANTE) AS DESCOMPROBANTE FROM TIPOCOMPROBANTE T, COMPRAS V WHERE V.CODCOMPROBANTE = T.CODCOMPROBANTE AND T.CODEMPRESA = @EMPRE AND MAX(FA.CODCOMPRA)= V.CODCOMPRA) AS VARCHAR(40))),'') AS DESCOMPROBANTE," & _
             "isnull(rtrim(cast((SELECT V.NUMCOMPRA  FROM COMPRAS V WHERE V.CODEMPRESA = @EMPRE AND MAX(FA.CODCOMPRA)= V.CODCOMPRA) AS VARCHAR(40))),'') AS NUMVENTA, " & _
             "isnull(rtrim(cast((SELECT V.COTIZACION1  FROM COMPRAS V WHERE V.CODEMPRESA = @EMPRE AND MAX(FA.CODCOMPRA)= V.CODCOMPRA) AS VARCHAR(40))),'') AS COTIZACION1DEBITO, " & _
             "isnull(rtrim(cast((SELECT V.COTIZACION2  FROM COMPRAS V WHERE V.CODEMPRESA = @EMPRE AND MAX(FA.CODCOMPRA)= V.CODCOMPRA) AS VARCHAR(40))),'') AS COTIZACION2DEBITO, " & _
             "isnull(rtrim(cast((SELECT V.CODMONEDA  FROM COMPRAS V WHERE V.CODEMPRESA = @EMPRE AND MAX(FA.CODCOMPRA)= V.CODCOMPRA) AS VARCHAR(40))),'') AS CODMONEDA," & _
             "isnull(rtrim(cast((SELECT V.CODMONEDA  FROM COMPRAS V WHERE V.CODEMPRESA = @EMPRE AND MAX(FA.CODCOMPRA)= V.CODCOMPRA) AS VARCHAR(40))),'') AS CODMONEDADEBITO," & _
             "isnull(rtrim(cast((SELECT RTRIM(M.NUMMONEDA) AS NUMMONEDA FROM MONEDA M, COMPRAS V WHERE V.CODMONEDA = M.CODMONEDA AND M.CODEMPRESA = @EMPRE AND MAX(FA.CODCOMPRA)= V.CODCOMPRA) AS VARCHAR(40))),'') AS NUMMONEDADEB, " & _
             "isnull(rtrim(cast((SELECT RTRIM(M.DESMONEDA) AS DESMONEDA FROM MONEDA M, COMPRAS V WHERE V.CODMONEDA = M.CODMONEDA AND M.CODEMPRESA = @EMPRE AND MAX(FA.CODCOMPRA)= V.CODCOMPRA) AS VARCHAR(40))),'') AS DESMONEDADEB, " & _
             "isnull(rtrim(cast((SELECT MAX(CO.CODMONEDA) AS MONEDARECIBO FROM PAGANZAS CO WHERE CO.CODEMPRESA = @EMPRE AND MAX(FA.CODPAGANZAS)= CO.CODPAGANZAS GROUP BY CODPAGANZAS) AS VARCHAR(40))),'') AS CODMONEDARECIBO," & _
             "isnull(rtrim(cast((SELECT MAX(CO.COTIZACION1MR) AS COTIZACIONRECIBO FROM PAGANZAS CO WHERE CO.CODEMPRESA = @EMPRE AND MAX(FA.CODPAGANZAS)= CO.CODPAGANZAS GROUP BY CODPAGANZAS) AS VARCHAR(40))),'') AS COTIZACIONRECIBO, " & _
             "isnull(rtrim(cast((SELECT MAX(AP.CODAPLICACION) AS CODAPLICACION FROM APLICACIONRECIBOPAGO AP WHERE AP.CODEMPRESA = @EMPRE AND MAX(FA.CODPAGANZAS)= AP.CODPAGANZAS GROUP BY CODPAGANZAS) AS NUMERIC(9))),0) AS CODAPLICACION" & _
             " FROM FACTURAPAGOAFECTADA FA, APLICACIONRECIBOPAGO AP " & _
             " WHERE FA.CODPAGOAFECTADA = AP.CODPAGOAFECTADA " & _
             " AND FA.CODPAGANZAS  = @CODCOBRANZA" & _
             " AND FA.CODEMPRESA = @EMPRE" & _
             " GROUP BY AP.CODAPLICACION, FA.CODCOMPRA, FA.NUMEROCUOTA "
        cmd = New SqlClient.SqlCommand(sql, cnn)
        dr = cmd.ExecuteReader(CommandBehavior.CloseConnection)
        Return dr
    End Function

    ''' <summary>
    ''' Creates a payment recorded as a receipt and applies it, all in one transaction. Like
    ''' Insertar, it reserves a code, inserts or tops up one PAGANZAS row per currency and type, and
    ''' inserts cheques. It also stores IMPORTERECIBO, SALDORECIBO and FECHAPROCESO, settles each
    ''' DetFactura row from its own impRecibo instead of the payment rows' budgets, and writes an
    ''' audit entry. Returns the code after commit, or 0 after rollback.
    ''' </summary>
    Function Insertar_Recibo(ByVal CodUsuario As Long, ByVal CodSucursal As Long, ByVal CodEmpresa As Long, ByVal CodComprobante As Long, ByVal NumComprobante As String, ByVal TipoPago As String, ByVal FECHAPAGO As String, ByVal TotalDescuento As String, ByVal CodMoneda As Long, ByVal Cotizacion1MR As String, ByVal Cotizacion2MR As String, ByVal CodProveedor As Long, ByVal detFormaPago As DataTable, ByVal DetFactura As DataTable, ByVal DetCheque As DataTable, ByVal canDecimalRecibo As Integer, ByVal Vuelto As String, ByVal ImporteRecibo As String) As Long
        cnn = New SqlConnection
        cnn = ser.Abrir
        Dim cmd As SqlClient.SqlCommand
        cmd = cnn.CreateCommand()
        Dim myTrans As SqlTransaction
        ' Same transaction name and code reservation as Insertar. The lock on PAGANZAS is held
        ' until Commit or Rollback.
        myTrans = cnn.BeginTransaction(System.Data.IsolationLevel.ReadUncommitted, "GeneraPago")
        cmd.Connection = cnn
        cmd.Transaction = myTrans

        cmd.CommandText = "SELECT ISNULL(MAX(CODPAGANZAS),0) FROM PAGANZAS WITH (UPDLOCK, HOLDLOCK)"
        Dim CodPaganzas As Long = CLng(cmd.ExecuteScalar()) + 1
        If CodPaganzas = 0 Then
            CodPaganzas = 1
        End If
        Dim decimales As Integer
        Try
            Dim respuesta As Integer = 0
            Dim k As Integer = 0
            Dim codforcobro As Long
            Dim Sumaimportes As Decimal
            Dim resp As Integer
            Dim i1 As Integer
            Dim pagoafecIMPRECIBO As String
            Dim i As Integer
            Dim j As Integer
            Dim importeMonPag As String
            Dim codMoneda1 As Integer

            ' The text-to-Decimal conversion follows the current culture. A non-numeric
            ' ImporteRecibo throws inside the Try and rolls everything back.
            Sumaimportes = ImporteRecibo
            k = 0
            respuesta = 0
            i = 0
            j = 0
            ' TipoPago is parsed as a number. 0 makes SALDORECIBO start at the full ImporteRecibo,
            ' and any other value starts it at 0, stored through a String variable as "0". A
            ' non-numeric TipoPago throws and rolls back.
            If CDbl(TipoPago) = 0 Then
                pagoafecIMPRECIBO = ImporteRecibo
            Else
                pagoafecIMPRECIBO = 0
            End If
            If detFormaPago.Rows.Count > 0 Then
                For i1 = 0 To detFormaPago.Rows.Count - 1
                    importeMonPag = detFormaPago.Rows(i1).Item("importe")
                    codMoneda1 = detFormaPago.Rows(i1).Item("CodMoneda")
                    ' Existence check as in Insertar. No matching row leaves resp at 0 through the
                    ' swallowed read error, which leads to an INSERT.
                    sql = "select isnull(CODPAGANZAS,0) as existe from PAGANZAS where CODPAGANZAS = " & CodPaganzas & " and MON_CODMONEDA = " & detFormaPago.Rows(i1).Item("CodMoneda") & " and CODTIPOPAGO = " & detFormaPago.Rows(i1).Item("CodTipoPago") & " AND CODEMPRESA = " & CodEmpresa & ""
                    cmd.CommandText = sql
                    dr = cmd.ExecuteReader
                    resp = 0
                    Try
                        dr.Read()
                        If dr.Item("existe") = 0 Then
                            resp = 0
                        Else
                            resp = 1
                        End If
                    Catch ex As Exception
                    Finally
                        dr.Close()
                    End Try
                    ' codforcobro and codMoneda1 are overwritten for each payment row, so the
                    ' links inserted after this loop carry the type and currency of the last row.
                    codforcobro = detFormaPago.Rows(i1).Item("CodTipoPago")
                    importeMonPag = importeMonPag.Replace(".", "")
                    importeMonPag = importeMonPag.Replace(",", ".")

                    Dim cotiz1 As String
                    Dim cotiz2 As String
                    cotiz1 = detFormaPago.Rows(i1).Item("cotizacion1")
                    cotiz2 = detFormaPago.Rows(i1).Item("cotizacion2")
                    cotiz1 = cotiz1.Replace(".", "")
                    cotiz1 = cotiz1.Replace(",", ".")
                    cotiz2 = cotiz2.Replace(".", "")
                    cotiz2 = cotiz2.Replace(",", ".")
                    If resp = 0 Then
                        sql = ""
                        sql = "INSERT INTO PAGANZAS(CODPAGANZAS, CODUSUARIO, CODEMPRESA, CODTIPOPAGO, CODPROVEEDOR, MON_CODMONEDA, CODSUCURSAL, CODMONEDA, CODCOMPROBANTE, NUMCOMPROBANTE, " & _
                        " TOTALDESCUENTO, TIPPAGO, IMPORTE, SALDO, FECHAPAGO, COTIZACION1, COTIZACION2, COTIZACION1MR, COTIZACION2MR, " & _
                        " FECGRA, VUELTOMR,IMPORTERECIBO, SALDORECIBO, FECHAPROCESO)" & _
                        "VALUES(" & CodPaganzas & ", " & CodUsuario & ", " & CodEmpresa & ", " & detFormaPago.Rows(i1).Item("CodTipoPago") & ", " & CodProveedor & ", " & detFormaPago.Rows(i1).Item("CODMONEDA") & ", " & _
                        " " & CodSucursal & ", " & CodMoneda & ", " & CodComprobante & ", @NUMCOMPROBANTE, @TOTALDESCUENTO, @TIPPAGO, " & importeMonPag & ", " & importeMonPag & ", @FECHAPAGO, " & _
                        "  " & cotiz1 & ", " & cotiz2 & ", @COTIZACION1MR , @COTIZACION2MR , " & _
                        " GETDATE(), @VUELTOMR, @IMPORTERECIBO, @SALDORECIBO, @FECHAPAGO)"
                        cmd.CommandText = sql
                        cmd.Parameters.Clear()
                        cmd.Parameters.AddWithValue("@NUMCOMPROBANTE", If(NumComprobante, ""))
                        cmd.Parameters.AddWithValue("@TOTALDESCUENTO", If(TotalDescuento, ""))
                        cmd.Parameters.AddWithValue("@TIPPAGO", If(TipoPago, ""))
                        cmd.Parameters.AddWithValue("@FECHAPAGO", If(FECHAPAGO, ""))
                        cmd.Parameters.AddWithValue("@COTIZACION1MR", If(Cotizacion1MR, ""))
                        cmd.Parameters.AddWithValue("@COTIZACION2MR", If(Cotizacion2MR, ""))
                        cmd.Parameters.AddWithValue("@VUELTOMR", If(Vuelto, ""))
                        cmd.Parameters.AddWithValue("@IMPORTERECIBO", If(ImporteRecibo, ""))
                        ' Only an inserted row gets IMPORTERECIBO and SALDORECIBO. A later row
                        ' with the same currency and type only adds to IMPORTE and SALDO.
                        cmd.Parameters.AddWithValue("@SALDORECIBO", If(pagoafecIMPRECIBO, ""))
                        cmd.ExecuteNonQuery()
                        cmd.Parameters.Clear()
                    Else
                        sql = ""
                        sql = "UPDATE PAGANZAS SET IMPORTE = IMPORTE + " & importeMonPag & ", SALDO = SALDO + " & importeMonPag & _
                       " WHERE CODPAGANZAS = " & CodPaganzas & " and MON_CODMONEDA = " & detFormaPago.Rows(i1).Item("CodMoneda") & " and CODTIPOPAGO = " & detFormaPago.Rows(i1).Item("CodTipoPago") & " AND CODEMPRESA = " & CodEmpresa & ""
                        cmd.CommandText = sql
                        cmd.ExecuteNonQuery()

                    End If
                    decimales = detFormaPago.Rows(i1).Item("DecimalMonedaPrincipal")
                Next
                If DetFactura.Rows.Count > 0 Then
                    Dim Importe_monedaPrincipalNotaCredito As Decimal
                    Dim imponamedacobroFC As Decimal
                    Dim cotxdiaFormCobro As Decimal
                    Dim l As Integer
                    Dim codmonedaNotaMov As Long
                    Dim cotxdia1FormCobro As Decimal
                    Dim importeNota As Decimal
                    Dim condec As Integer
                    Dim importealiquidar As Decimal
                    Dim importemonedaprincipalventa As Decimal
                    Dim codAfec As Long
                    Dim siguiente As Integer
                    If respuesta <> 0 Then
                        If k > 0 Then
                            k = k - 1
                        End If
                    End If
                    ' Each installment is settled from its own impRecibo amount, with no currency
                    ' conversion. The applied amount is the smaller of Importe and impRecibo.
                    ' Example: Importe 300 with impRecibo 120 records 120, lowers SALDOCUOTA by
                    ' 120 and leaves Importe at 180. The loop starts at row 0 and stops at the
                    ' first row whose impRecibo is not positive.
                    For l = 0 To DetFactura.Rows.Count - 1
                        Importe_monedaPrincipalNotaCredito = DetFactura.Rows(l).Item("impRecibo")
                        k = l
                        If Importe_monedaPrincipalNotaCredito > 0 Then
                            respuesta = 0
                            codmonedaNotaMov = DetFactura.Rows(l).Item("CODMONEDA")
                            cotxdia1FormCobro = DetFactura.Rows(l).Item("COTIZACIONDEBITO")
                            importeNota = DetFactura.Rows(l).Item("Importe")
                            importemonedaprincipalventa = DetFactura.Rows(l).Item("SALDOMONEDAPRINCIPAL")
                            codAfec = DetFactura.Rows(l).Item("CUOTA")
                            cotxdiaFormCobro = DetFactura.Rows(l).Item("CotizacionDia")
                            condec = DetFactura.Rows(l).Item("CantidadDecimales")

                            ' Rows with no open Importe are skipped without ending the loop.
                            If importeNota > 0 Then
                                importealiquidar = importeNota
                                If importealiquidar > Importe_monedaPrincipalNotaCredito Then
                                    importealiquidar = Importe_monedaPrincipalNotaCredito
                                    Importe_monedaPrincipalNotaCredito = 0
                                ElseIf importealiquidar <= Importe_monedaPrincipalNotaCredito Then
                                    Importe_monedaPrincipalNotaCredito = Importe_monedaPrincipalNotaCredito - importealiquidar
                                    siguiente = 1
                                End If
                                imponamedacobroFC = importealiquidar
                                ' siguiente is never reset, so once an amount fits its budget,
                                ' each later applied amount is clamped to the row's Importe.
                                If siguiente = 1 Then
                                    If importeNota < imponamedacobroFC Then
                                        imponamedacobroFC = importeNota
                                        importealiquidar = importeNota
                                    End If
                                End If


                                Dim imponamedacobroFCconComa As String
                                Dim importealiquidarConComa As String
                                ' Both amounts are turned into text with the current culture and
                                ' then get the separator rewrite before being concatenated into
                                ' the SQL.
                                importealiquidarConComa = importealiquidar
                                importealiquidarConComa = importealiquidarConComa.Replace(".", "")
                                importealiquidarConComa = importealiquidarConComa.Replace(",", ".")
                                imponamedacobroFCconComa = imponamedacobroFC
                                imponamedacobroFCconComa = imponamedacobroFCconComa.Replace(".", "")
                                imponamedacobroFCconComa = imponamedacobroFCconComa.Replace(",", ".")

                                Dim afectada As Long
                                sql = ""
                                ' Next link code under a lock held until the transaction ends. A
                                ' failed read leaves afectada at its earlier value, and a 0
                                ' becomes 1.
                                sql = "SELECT MAX(CODPAGOAFECTADA)AS MAXAFECTADA FROM FACTURAPAGOAFECTADA WITH (UPDLOCK, HOLDLOCK) "
                                cmd.CommandText = sql
                                dr = cmd.ExecuteReader
                                Try
                                    dr.Read()
                                    afectada = CLng(dr.Item("MAXAFECTADA") + 1)
                                Catch ex As Exception
                                Finally
                                    dr.Close()


                                    If afectada = 0 Then
                                        afectada = 1
                                    End If
                                End Try
                                sql = ""

                                ' The link takes the type and currency of the last payment row,
                                ' not of a row matched to this installment.
                                sql = "INSERT INTO FACTURAPAGOAFECTADA(CODPAGOAFECTADA, CODUSUARIO, CODEMPRESA, NUMEROCUOTA, CODCOMPRA, CODPAGANZAS, " & _
                                        "CODTIPOPAGO, CODMONEDA, IMPORTE, FECGRA) VALUES(" & afectada & ", " & CodUsuario & ", " & CodEmpresa & ", " & _
                                        DetFactura.Rows(l).Item("Cuota") & ", " & DetFactura.Rows(l).Item("CodCompra") & " , " & _
                                        CodPaganzas & ",  " & codforcobro & ", " & codMoneda1 & ", " & importealiquidarConComa & ", Getdate())"
                                cmd.CommandText = sql
                                cmd.ExecuteNonQuery()

                                sql = ""
                                sql = "UPDATE FACTURAPAGAR SET SALDOCUOTA = SALDOCUOTA- " & imponamedacobroFCconComa & _
                                        " WHERE CODCOMPRA = " & DetFactura.Rows(l).Item("CodCompra") & " AND NUMEROCUOTA = " & DetFactura.Rows(l).Item("Cuota") & ""
                                cmd.CommandText = sql
                                cmd.ExecuteNonQuery()
                                ' The caller's table is updated in place, so after the call
                                ' Importe shows what each installment still owes.
                                DetFactura.Rows(l).Item("Importe") = DetFactura.Rows(l).Item("Importe") - imponamedacobroFC
                            End If
                        Else
                            respuesta = 1
                            Exit For
                        End If
                    Next

                End If
                ' Cheques are inserted as in Insertar, linked to the new payment code. They are
                ' skipped when there are no payment rows, since this block sits inside that If.
                If DetCheque.Rows.Count > 0 Then
                    Dim numerocheque As Long
                    Dim importeConComa As String
                    Dim CotxdiaCHconComa As String
                    Dim cotxdiaPAconComa As String

                    numerocheque = 1
                    For i = 0 To DetCheque.Rows.Count - 1
                        importeConComa = DetCheque.Rows(i).Item("importe")
                        importeConComa = importeConComa.Replace(".", "")
                        importeConComa = importeConComa.Replace(",", ".")
                        CotxdiaCHconComa = DetCheque.Rows(i).Item("cotizacion1")
                        cotxdiaPAconComa = DetCheque.Rows(i).Item("cotizacion2")
                        sql = ""
                        sql = "INSERT INTO CHEQUEEMITIDO(CODEMPRESA, NUMEROCHEQUE, CODUSUARIO, CODMONEDA,  CODSUCURSAL, CODPAGANZAS, PAG_CODMONEDA, CODTIPOPAGO, CODBANCO,  FECHAVCTO, IMPORTE, BENEFICIARIO, COTIZACION1, COTIZACION2,  FECGRA) " & _
                               " VALUES (" & CodEmpresa & ", @NUMEROCHEQUE," & CodUsuario & " , " & _
                               " " & CodMoneda & ", " & CodSucursal & ", " & CodPaganzas & ", " & _
                               " " & DetCheque.Rows(i).Item("codmoneda") & " ,   " & DetCheque.Rows(i).Item("codTipoFP") & ", " & _
                               " " & DetCheque.Rows(i).Item("codbanco") & ", @FECHAVCTO, @IMPORTE, @BENEFICIARIO, @COTIZACION1, @COTIZACION2, " & _
                               " GETDATE() )"
                        cmd.CommandText = sql
                        cmd.Parameters.Clear()
                        cmd.Parameters.AddWithValue("@NUMEROCHEQUE", DetCheque.Rows(i).Item("numerocheque").ToString())
                        cmd.Parameters.AddWithValue("@FECHAVCTO", DetCheque.Rows(i).Item("Vencimiento"))
                        cmd.Parameters.AddWithValue("@IMPORTE", importeConComa)
                        cmd.Parameters.AddWithValue("@COTIZACION1", Cadenas.Reemplazar(CotxdiaCHconComa, ",", "."))
                        cmd.Parameters.AddWithValue("@COTIZACION2", Cadenas.Reemplazar(cotxdiaPAconComa, ",", "."))
                        cmd.Parameters.AddWithValue("@BENEFICIARIO", DetCheque.Rows(i).Item("Beneficiario").ToString())
                        cmd.ExecuteNonQuery()
                        cmd.Parameters.Clear()
                    Next
                End If
            End If

            ' Audit entry with the receipt type appended to the description, ImporteRecibo as the
            ' amount and DetFactura's row count. It is issued before Commit on the transactional
            ' command.
            auditoria.InsertarMovimiento("Pagos a Proveedores", sentfuncion.Descripcion_Tabla("DESSUCURSAL", "SUCURSAL", "CODSUCURSAL", CodSucursal, CodEmpresa), sentfuncion.Descripcion_Tabla("DESCOMPROBANTE", "TIPOCOMPROBANTE", "CODCOMPROBANTE", CodComprobante, CodEmpresa) & " Proveedor = " & sentfuncion.Descripcion_Tabla("RTRIM(NOMBRE)+' '+RTRIM(APELLIDO)", "PROVEEDOR", "CODPROVEEDOR", CodProveedor, CodEmpresa) & " Tipo Recibo = " & TipoPago, NumComprobante, sentfuncion.Descripcion_Tabla("DESMONEDA", "MONEDA", "CODMONEDA", CodMoneda, CodEmpresa), Cotizacion1MR, Cotizacion2MR, FECHAPAGO, FECHAPAGO, "", ImporteRecibo, DetFactura.Rows.Count, 1, 0, 0, CodUsuario, CodEmpresa, cmd)

            myTrans.Commit()
            Return CodPaganzas
        Catch ex As Exception
            MsgBox(ex.Message)
            Try

                myTrans.Rollback("GeneraPago")
            Catch ex2 As SqlException

                If Not myTrans.Connection Is Nothing Then

                    MsgBox("Error" & ControlChars.CrLf & ex2.Message)
                    Return 0
                End If
            End Try
            MsgBox("Error" & ControlChars.CrLf & ex.Message)
            Return 0
        Finally
            cnn.Close()
            ser.Cerrar(cnn)
        End Try
    End Function


    ''' <summary>
    ''' Applies an existing receipt, CodCobranza, in two passes inside one transaction. The first
    ''' pass spends each detFormaCobro row's SaldoFC over the installments as Modificar does, but
    ''' only lowers PAGANZAS.SALDO and DetFactura's Importe1. The second pass settles each
    ''' DetFactura row from its impRecibo: it lowers SALDORECIBO and SALDOCUOTA, inserts a link and
    ''' an application row under the shared CodAplicacion, and lowers Importe. Returns True after
    ''' commit, False after rollback.
    ''' </summary>
    Function Modificar_Recibo(ByVal CodCobranza As Long, ByVal CodUsuario As Long, ByVal CodSucursal As Long, ByVal CodEmpresa As Long, ByVal CodComprobante As Long, ByVal NumComprobante As String, ByVal TipoCobro As String, ByVal FechaCobro As String, ByVal TotalDescuento As Decimal, ByVal CodMonedaCobro As Long, ByVal Cotizacion1MR As String, ByVal Cotizacion2MR As String, ByVal CodCliente As Long, ByVal detFormaCobro As DataTable, ByVal DetFactura As DataTable, ByVal DetCheque As DataTable, ByVal DetTarjeta As DataTable, ByVal DetNCredito As DataTable, ByVal DetDefinido As DataTable, ByVal canDecimalRecibo As Integer, ByVal vuelto As String) As Boolean
        cnn = New SqlConnection
        cnn = ser.Abrir
        Dim cmd As SqlClient.SqlCommand
        cmd = cnn.CreateCommand()
        Dim myTrans As SqlTransaction
        myTrans = cnn.BeginTransaction(System.Data.IsolationLevel.ReadUncommitted, "GeneraCobro")
        cmd.Connection = cnn
        cmd.Transaction = myTrans
        ' Shared application code for every row this call inserts, reserved under a lock held
        ' until the transaction ends. EliminarAplicacionRecibo undoes the group by it.
        cmd.CommandText = "SELECT ISNULL(MAX(CODAPLICACION),0) FROM APLICACIONRECIBOPAGO WITH (UPDLOCK, HOLDLOCK)"
        Dim CodAplicacion As Long = CLng(cmd.ExecuteScalar()) + 1
        If CodAplicacion = 0 Then
            CodAplicacion = 1
        End If
        Dim decimales As Integer
        Dim decimalesMonedaPrincipal As Integer
        Dim imporRescalculado As Decimal
        Dim cotxdiaFC As String
        Dim cotxdiaMonPrin As String

        Dim cotxdiaReciboDia As String
        Dim cotxdiaRecibo As String
        Dim codMoneda1 As Integer
        Dim codforcobro As Long

        Try
            Dim band As Integer = 0
            Dim cantidad As Integer = 0

            Dim respuesta As Integer = 0
            Dim conforcobro As Integer = 0
            Dim k As Integer = 0
            If detFormaCobro.Rows.Count > 0 Then
                For i = 0 To detFormaCobro.Rows.Count - 1
                    Dim Importe_monedaPrincipalFC As String
                    Importe_monedaPrincipalFC = detFormaCobro.Rows(i).Item("importe")
                    ' codMoneda1, codforcobro and the day's rates keep the values of the last
                    ' payment row, and the second pass reuses them for every link and application
                    ' row.
                    codMoneda1 = detFormaCobro.Rows(i).Item("CodMoneda")
                    Importe_monedaPrincipalFC = Importe_monedaPrincipalFC.Replace(".", "")
                    Importe_monedaPrincipalFC = Importe_monedaPrincipalFC.Replace(",", ".")
                    codforcobro = detFormaCobro.Rows(i).Item("CodTipoCobro")
                    Dim cotiz1 As Decimal
                    Dim cotiz2 As Decimal
                    cotiz1 = detFormaCobro.Rows(i).Item("cotizacion1")
                    cotiz2 = detFormaCobro.Rows(i).Item("cotizacion2")
                    cotxdiaFC = detFormaCobro.Rows(i).Item("cotizacion1hoy")
                    cotxdiaMonPrin = detFormaCobro.Rows(i).Item("cotizacion2hoy")
                    cotxdiaReciboDia = detFormaCobro.Rows(i).Item("cotizacion1recibohoy")
                    cotxdiaRecibo = detFormaCobro.Rows(i).Item("cotizacion2recibohoy")
                    decimales = detFormaCobro.Rows(i).Item("CantidadDecimales")
                    cotxdiaFC = cotxdiaFC.Replace(".", "")
                    cotxdiaFC = cotxdiaFC.Replace(",", ".")
                    cotxdiaMonPrin = cotxdiaMonPrin.Replace(".", "")
                    cotxdiaMonPrin = cotxdiaMonPrin.Replace(",", ".")
                    cotxdiaReciboDia = cotxdiaReciboDia.Replace(".", "")
                    cotxdiaReciboDia = cotxdiaReciboDia.Replace(",", ".")
                    cotxdiaRecibo = cotxdiaRecibo.Replace(".", "")
                    cotxdiaRecibo = cotxdiaRecibo.Replace(",", ".")
                    sql = ""
                    If DetFactura.Rows.Count > 0 Then
                        Dim imponamedacobroFC As Decimal
                        Dim imponamedacobroFCaux As Decimal
                        Dim numerocuotaFC As Long
                        Dim cotxdiaFormCobro As Decimal
                        Dim l As Integer
                        Dim codmonedaNotaMov As Long
                        Dim cotxdia1FormCobro As Decimal
                        Dim importeNota As Decimal
                        Dim condec As Integer
                        Dim importealiquidar As Decimal
                        Dim importemonedaprincipalventa As Decimal
                        Dim siguiente As Integer
                        Dim Importe_monedaPrincipaNtaCredito As Decimal
                        ' SaldoFC is the main-currency budget this payment row spends in the first
                        ' pass.
                        Importe_monedaPrincipaNtaCredito = detFormaCobro.Rows(i).Item("SaldoFC")
                        decimalesMonedaPrincipal = detFormaCobro.Rows(i).Item("DecimalMonedaPrincipal")
                        If respuesta <> 0 Then
                            If k > 0 Then
                                k = k - 1
                            End If
                        End If
                        If k = DetFactura.Rows.Count Then
                            Exit For
                        End If
                        For l = k To DetFactura.Rows.Count - 1
                            k = l
                            If Importe_monedaPrincipaNtaCredito > 0 Then
                                respuesta = 0
                                codmonedaNotaMov = DetFactura.Rows(l).Item("CODMONEDA")
                                cotxdia1FormCobro = DetFactura.Rows(l).Item("COTIZACIONDEBITO")
                                ' The first pass works on Importe1, a separate column from the
                                ' Importe used by the second pass. That way the two passes do not
                                ' consume each other's amounts.
                                importeNota = DetFactura.Rows(l).Item("Importe1")
                                importemonedaprincipalventa = DetFactura.Rows(l).Item("SALDOMONEDAPRINCIPAL")
                                numerocuotaFC = DetFactura.Rows(l).Item("CUOTA")
                                cotxdiaFormCobro = DetFactura.Rows(l).Item("CotizacionDia")
                                condec = DetFactura.Rows(l).Item("CantidadDecimales")
                                If importeNota > 0 Then
                                    importealiquidar = importeNota
                                    importealiquidar = Math.Round(importealiquidar * cotxdia1FormCobro, condec)
                                    If importealiquidar > Importe_monedaPrincipaNtaCredito Then
                                        importealiquidar = Importe_monedaPrincipaNtaCredito
                                        Importe_monedaPrincipaNtaCredito = 0
                                    ElseIf importealiquidar <= Importe_monedaPrincipaNtaCredito Then
                                        Importe_monedaPrincipaNtaCredito = Importe_monedaPrincipaNtaCredito - importealiquidar
                                        siguiente = 1
                                    End If
                                    ' Example with Importe1 50, debit rate 7000, cotiz1 1,
                                    ' decimales 0 and budget 400000: 350000 is charged, the budget
                                    ' drops to 50000, SALDO falls by 350000 and Importe1 by 50.
                                    imponamedacobroFCaux = Math.Round(importealiquidar / cotiz1, decimales)
                                    imponamedacobroFC = Math.Round(importealiquidar / cotxdia1FormCobro, condec)
                                    importealiquidar = Math.Round(importealiquidar / cotxdia1FormCobro, condec)
                                    If siguiente = 1 Then
                                        If importeNota < imponamedacobroFC Then
                                            imponamedacobroFC = importeNota
                                            importealiquidar = importeNota
                                        End If
                                    End If

                                    Dim imponamedacobroFCauxConComa As String
                                    imponamedacobroFCauxConComa = imponamedacobroFCaux
                                    imponamedacobroFCauxConComa = imponamedacobroFCauxConComa.Replace(".", "")
                                    imponamedacobroFCauxConComa = imponamedacobroFCauxConComa.Replace(",", ".")

                                    sql = ""
                                    ' Lowers the unapplied balance of the PAGANZAS row matching
                                    ' this payment row's currency and type.
                                    sql = "UPDATE PAGANZAS SET SALDO = SALDO - " & imponamedacobroFCauxConComa & _
                                    " WHERE CODPAGANZAS = " & CodCobranza & " and MON_CODMONEDA = " & detFormaCobro.Rows(i).Item("CodMoneda") & " and CODTIPOPAGO = " & detFormaCobro.Rows(i).Item("CodTipoCobro") & " AND CODEMPRESA = " & CodEmpresa & ""
                                    cmd.CommandText = sql
                                    cmd.ExecuteNonQuery()
                                    ' Importe1 is lowered in the caller's table so that a resumed
                                    ' payment row sees only the rest.
                                    DetFactura.Rows(l).Item("Importe1") = DetFactura.Rows(l).Item("Importe1") - imponamedacobroFC
                                End If
                            Else
                                respuesta = 1
                                Exit For
                            End If
                        Next

                    End If
                Next
            End If

            ' Second pass. It runs even when detFormaCobro was empty and is driven only by each
            ' DetFactura row's impRecibo.
            If DetFactura.Rows.Count > 0 Then
                Dim codmonedaNotaMov As Long
                Dim CotDebito As Decimal
                Dim afectadaImporte As Decimal
                Dim importemonedaprincipalventa As Decimal
                Dim numerocuotaFC As Long
                Dim cotxdiaFormCobro As Decimal
                Dim condec As Integer
                Dim importealiquidar As Decimal
                Dim imponamedacobroFC As Decimal
                Dim siguiente As Integer
                If respuesta <> 0 Then
                    If k > 0 Then
                        k = k - 1
                    End If
                End If
                ' Starts at row 0 whatever k holds, and stops at the first row whose impRecibo is
                ' not positive.
                For i = 0 To DetFactura.Rows.Count - 1
                    imporRescalculado = DetFactura.Rows(i).Item("impRecibo")
                    k = i
                    If imporRescalculado > 0 Then
                        respuesta = 0
                        codmonedaNotaMov = DetFactura.Rows(i).Item("CODMONEDA")
                        CotDebito = DetFactura.Rows(i).Item("COTIZACIONDEBITO")
                        afectadaImporte = DetFactura.Rows(i).Item("Importe")
                        importemonedaprincipalventa = DetFactura.Rows(i).Item("SALDOMONEDAPRINCIPAL")
                        numerocuotaFC = DetFactura.Rows(i).Item("CUOTA")
                        cotxdiaFormCobro = DetFactura.Rows(i).Item("CotizacionDia")
                        condec = DetFactura.Rows(i).Item("CantidadDecimales")
                        ' The applied amount is the smaller of Importe and impRecibo; for example,
                        ' Importe 80 with impRecibo 100 applies 80.
                        If afectadaImporte > 0 Then
                            importealiquidar = afectadaImporte
                            If importealiquidar > imporRescalculado Then
                                importealiquidar = imporRescalculado
                                imporRescalculado = 0
                            ElseIf importealiquidar <= imporRescalculado Then
                                imporRescalculado = imporRescalculado - importealiquidar
                                siguiente = 1
                            End If

                            imponamedacobroFC = importealiquidar
                            If siguiente = 1 Then
                                If afectadaImporte < imponamedacobroFC Then
                                    imponamedacobroFC = afectadaImporte
                                    importealiquidar = afectadaImporte
                                End If
                            End If
                            Dim afectadaImporteConComa As String
                            Dim importemonedacuotaDebitoConComa As String
                            afectadaImporteConComa = importealiquidar
                            importemonedacuotaDebitoConComa = imponamedacobroFC
                            afectadaImporteConComa = afectadaImporteConComa.Replace(".", "")
                            afectadaImporteConComa = afectadaImporteConComa.Replace(",", ".")
                            importemonedacuotaDebitoConComa = importemonedacuotaDebitoConComa.Replace(".", "")
                            importemonedacuotaDebitoConComa = importemonedacuotaDebitoConComa.Replace(",", ".")

                            sql = ""

                            ' The filter has no currency or type, so every row of this payment
                            ' code has its receipt balance lowered by the applied amount.
                            ' EliminarAplicacionRecibo adds it back with the same filter.
                            sql = "UPDATE PAGANZAS SET SALDORECIBO = SALDORECIBO - " & importemonedacuotaDebitoConComa & _
                                        " WHERE CODPAGANZAS = " & CodCobranza & " AND CODEMPRESA = " & CodEmpresa & ""
                            cmd.CommandText = sql
                            cmd.ExecuteNonQuery()

                            sql = ""
                            Dim afectada As Long
                            ' Next link code, reserved like the others. A failed read keeps the
                            ' earlier value, and a 0 becomes 1.
                            sql = "SELECT MAX(CODPAGOAFECTADA)AS MAXAFECTADA FROM FACTURAPAGOAFECTADA WITH (UPDLOCK, HOLDLOCK)"
                            cmd.CommandText = sql
                            dr = cmd.ExecuteReader
                            Try
                                dr.Read()
                                afectada = CLng(dr.Item("MAXAFECTADA") + 1)
                            Catch ex As Exception
                            Finally
                                dr.Close()

                                If afectada = 0 Then
                                    afectada = 1
                                End If
                            End Try
                            sql = ""
                            sql = "INSERT INTO FACTURAPAGOAFECTADA(CODPAGOAFECTADA, CODPAGANZAS, CODCOMPRA, NUMEROCUOTA, CODMONEDA, " & _
                            "CODTIPOPAGO, IMPORTE, CODUSUARIO, CODEMPRESA, FECGRA) VALUES(" & afectada & ", " & CodCobranza & ", " & _
                            DetFactura.Rows(i).Item("Codventa") & ", " & DetFactura.Rows(i).Item("Cuota") & ", " & codMoneda1 & ", " & _
                            codforcobro & ", " & afectadaImporteConComa & ", " & CodUsuario & ", " & CodEmpresa & ", Getdate())"
                            cmd.CommandText = sql
                            cmd.ExecuteNonQuery()

                            sql = ""
                            sql = "UPDATE FACTURAPAGAR SET SALDOCUOTA = SALDOCUOTA- " & importemonedacuotaDebitoConComa & _
                                    " WHERE CODCOMPRA = " & DetFactura.Rows(i).Item("Codventa") & " AND NUMEROCUOTA = " & DetFactura.Rows(i).Item("Cuota") & ""
                            cmd.CommandText = sql
                            cmd.ExecuteNonQuery()

                            sql = ""
                            ' IMPMONPAGO stores the applied amount, which EliminarAplicacionRecibo
                            ' later returns to SALDORECIBO. TIPOAFECTADO comes from CodPagare and
                            ' the rates from the last payment row.
                            sql = "INSERT INTO APLICACIONRECIBOPAGO(CODAPLICACION, CODPAGOAFECTADA, CODPAGANZAS, CODMONEDA, " & _
                             "CODTIPOPAGO, FECHAAPLICACION, TIPOAFECTADO, COTIZACION1, COTIZACION2, CODUSUARIO, CODEMPRESA, COTIZACION1REC, COTIZACION2REC, CODCOMPRA, NUMEROCUOTA, IMPMONPAGO) VALUES(" & CodAplicacion & ", " & afectada & "," & CodCobranza & ", " & codMoneda1 & ", " & codforcobro & ", @FECHAAPLICACION, " & DetFactura.Rows(i).Item("CodPagare") & ", " & cotxdiaFC & ", " & cotxdiaMonPrin & ", " & CodUsuario & ", " & CodEmpresa & ", " & _
                                " " & cotxdiaReciboDia & ", " & cotxdiaRecibo & ", " & DetFactura.Rows(i).Item("Codventa") & ", " & DetFactura.Rows(i).Item("Cuota") & ", " & afectadaImporteConComa & ")"
                            cmd.CommandText = sql
                            cmd.Parameters.Clear()
                            cmd.Parameters.AddWithValue("@FECHAAPLICACION", If(FechaCobro, ""))
                            cmd.ExecuteNonQuery()
                            cmd.Parameters.Clear()
                            ' Importe is lowered in the caller's table by the applied amount.
                            DetFactura.Rows(i).Item("Importe") = DetFactura.Rows(i).Item("Importe") - imponamedacobroFC


                        End If
                    Else
                        respuesta = 1
                        Exit For
                    End If
                Next

            End If
            ' Audit entry labelled as an application, with no amount and DetFactura's row count,
            ' written before Commit on the transactional command.
            auditoria.InsertarMovimiento("Aplicación de Pago Avance", sentfuncion.Descripcion_Tabla("DESSUCURSAL", "SUCURSAL", "CODSUCURSAL", CodSucursal, CodEmpresa), sentfuncion.Descripcion_Tabla("DESCOMPROBANTE", "TIPOCOMPROBANTE", "CODCOMPROBANTE", CodComprobante, CodEmpresa) & " Proveedor = " & sentfuncion.Descripcion_Tabla("RTRIM(NOMBRE)+' '+RTRIM(APELLIDO)", "PROVEEDOR", "CODPROVEEDOR", CodCliente, CodEmpresa), NumComprobante, sentfuncion.Descripcion_Tabla("DESMONEDA", "MONEDA", "CODMONEDA", CodMonedaCobro, CodEmpresa), Cotizacion1MR, Cotizacion2MR, FechaCobro, FechaCobro, "", "", DetFactura.Rows.Count, 1, 0, 0, CodUsuario, CodEmpresa, cmd)
            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try

                myTrans.Rollback("GeneraCobro")
            Catch ex2 As SqlException

                If Not myTrans.Connection Is Nothing Then

                    MsgBox("Error" & ControlChars.CrLf & ex2.Message)
                    Return False
                End If
            End Try
            MsgBox("Error" & ControlChars.CrLf & ex.Message)
            Return False
        Finally
            cnn.Close()
            ser.Cerrar(cnn)
        End Try
    End Function

    '******************************** RECIBOS EN ORDENES DE PAGO **********************************

    Public Function DsRecorrerFacturasAfectadasDeOP(ByVal codBanco As Long, ByVal numBoleta As String, ByVal codEmpresa As Long) As DataTable
        ' Lists the payment orders whose cheques belong to one deposit slip, identified by bank
        ' and NUMBOLETA, with one row per order. IMPORTEPAGO falls back to IMPORTE when it is
        ' null. SALDOCUOTA is the balance of the lowest-numbered open installment of the order's
        ' purchase, and DIFPAGOCUOTA is the difference; for example, 500 paid against 300 gives
        ' 200. The shared dtFacAfectadas is cleared first.
        dtFacAfectadas.Rows.Clear()
        cnn = New SqlConnection
        cnn = ser.Abrir
        sql = ""
        sql = " SELECT MAX(OPC.NROORDEN) AS NROORDEN, " & _
                " ISNULL(MAX(OPC.IMPORTEPAGO), " & _
                " MAX(OPC.IMPORTE)) AS IMPORTEPAGO, " & _
                " ISNULL((SELECT SALDOCUOTA " & _
                "FROM FACTURAPAGAR " & _
                "WHERE CODCOMPRA = MAX(FP.CODCOMPRA) " & _
                "AND SALDOCUOTA > 0  " & _
                "AND NUMEROCUOTA = ((SELECT MIN(NUMEROCUOTA) " & _
                "FROM FACTURAPAGAR " & _
                "WHERE CODCOMPRA = MAX(FP.CODCOMPRA) " & _
                "AND SALDOCUOTA > 0))),0) AS SALDOCUOTA, " & _
                " ISNULL(MAX(OPC.IMPORTEPAGO), MAX(OPC.IMPORTE)) - " & _
                " ISNULL((SELECT SALDOCUOTA FROM FACTURAPAGAR " & _
                "WHERE CODCOMPRA = MAX(FP.CODCOMPRA) " & _
                "AND SALDOCUOTA > 0  " & _
                " AND NUMEROCUOTA = ((SELECT MIN(NUMEROCUOTA) " & _
                "FROM FACTURAPAGAR " & _
                "WHERE CODCOMPRA = MAX(FP.CODCOMPRA) " & _
                "AND SALDOCUOTA > 0))),0) AS DIFPAGOCUOTA, " & _
                " MAX(OPC.IMPORTE) AS IMPORTE, " & _
                " MAX(C.CODCOMPROBANTE) AS CODCOMPROBANTE, " & _
                " MAX(RTRIM(TC.NUMTIPOCOMPRO)) AS NUMCOMPROBANTE, " & _
                " MAX(RTRIM(TC.DESCOMPROBANTE)) AS DESCOMPROBANTE, " & _
                " MAX(OP.CODCOMPRA) AS CODCOMPRA, " & _
                " MAX(RTRIM(C.NUMCOMPRA)) AS NUMCOMPRA, " & _
                " MAX(C.COTIZACION1) AS COTIZACION1, " & _
                " MAX(C.COTIZACION2) AS COTIZACION2, " & _
                " MAX(FP.NUMEROCUOTA) AS NUMEROCUOTA, " & _
                " (SELECT MIN(NUMEROCUOTA) " & _
                "FROM FACTURAPAGAR " & _
                "WHERE CODCOMPRA = MAX(FP.CODCOMPRA) " & _
                "AND SALDOCUOTA > 0) AS CUOTACONSALDO, " & _
                " (SELECT CONVERT(VARCHAR(10),MIN(FECHAVCTO),103) " & _
                "FROM FACTURAPAGAR " & _
                "WHERE CODCOMPRA = MAX(FP.CODCOMPRA) " & _
                "AND SALDOCUOTA > 0) AS VENCIMIENTO, " & _
                " MAX(C.CODMONEDA) AS CODMONEDA, " & _
                " (SELECT MAX(NUMMONEDA) " & _
                "FROM MONEDA " & _
                "WHERE CODMONEDA = MAX(C.CODMONEDA)) AS NUMMONEDA, " & _
                " (SELECT MAX(DESMONEDA) " & _
                "FROM MONEDA " & _
                "WHERE CODMONEDA = MAX(C.CODMONEDA)) AS DESMONEDA " & _
                " FROM ORDENPAGOCHEQUE OPC " & _
                " INNER JOIN DEBITOS D ON OPC.CODDEBITO = D.CODDEBITO " & _
                " INNER JOIN ORDENPAGO OP ON OPC.NROORDEN = OP.NROORDEN " & _
                " INNER JOIN COMPRAS C ON OP.CODCOMPRA = C.CODCOMPRA " & _
                " INNER JOIN TIPOCOMPROBANTE TC ON C.CODCOMPROBANTE = TC.CODCOMPROBANTE " & _
                " INNER JOIN FACTURAPAGAR FP ON FP.CODCOMPRA = C.CODCOMPRA " & _
                " WHERE D.CODEMPRESA = " & codEmpresa & " " & _
                " AND D.CODBANCO = " & codBanco & " AND D.NUMBOLETA = @NUMBOLETA " & _
                " GROUP BY OPC.NROORDEN " & _
                " ORDER BY NROORDEN "
        Try
            cmd = New SqlClient.SqlCommand(sql, cnn)
            cmd.Parameters.AddWithValue("@NUMBOLETA", If(numBoleta, ""))
            da = New SqlClient.SqlDataAdapter(cmd)
            da.Fill(dtFacAfectadas)
        Catch ex As Exception
            ' Throw without an argument rethrows the same exception with its stack trace. The
            ' Finally still passes the connection to Cerrar.
            Throw
        Finally
            ser.Cerrar(cnn)
        End Try
        Return dtFacAfectadas
    End Function

    Public Function DsRecorrerCuotasDeFP(ByVal codcompra As Long, ByVal codEmpresa As Long) As DataTable
        ' Open installments of one purchase in installment order, loaded into the shared dtCuotas,
        ' which is cleared first. Only codcompra filters the rows.
        dtCuotas.Rows.Clear()
        cnn = New SqlConnection
        cnn = ser.Abrir
        sql = ""
        sql = " SELECT FP.CODCOMPRA AS CODCOMPRA, " & _
                " FP.NUMEROCUOTA AS NUMEROCUOTA, " & _
                " CONVERT(VARCHAR(10),FP.FECHAVCTO,103) AS VENCIMIENTO, " & _
                " FP.SALDOCUOTA AS " & _
                " SALDOCUOTA, " & _
                " FP.IMPORTECUOTA AS IMPORTECUOTA " & _
                " FROM FACTURAPAGAR FP " & _
                " WHERE FP.CODCOMPRA " & _
                " = " & codcompra & " " & _
                " AND FP.SALDOCUOTA > 0 " & _
                " ORDER BY FP.CODCOMPRA, FP.NUMEROCUOTA "
        Try
            cmd = New SqlClient.SqlCommand(sql, cnn)
            da = New SqlClient.SqlDataAdapter(cmd)
            da.Fill(dtCuotas)
        Catch ex As Exception
            Throw
        Finally
            ser.Cerrar(cnn)
        End Try
        Return dtCuotas
    End Function

    Public Function DatosFacturas(ByVal codDebito As Long, ByVal codEmpresa As Long) As DataTable
        ' For a debit, lists the purchases reached through its payment-order cheques. Each row has
        ' currency, voucher and supplier data, the cheque IMPORTE, and the number, balance and due
        ' date of the lowest-numbered open installment. Those installment values come back NULL
        ' when the purchase has none open. DECIMALES is the currency's precision. Results go into
        ' the shared dtDatosFacturas, which is cleared first.
        dtDatosFacturas.Rows.Clear()
        cnn = New SqlConnection
        cnn = ser.Abrir
        sql = ""
        sql = " SELECT C.CODCOMPRA AS CODCOMPRA, C.CODCOMPROBANTE AS CODCOMPROBANTE, " & _
                " RTRIM(C.NUMCOMPRA) AS NUMCOMPRA, C.COTIZACION1 AS COTIZACION1, C.COTIZACION2 AS COTIZACION2, " & _
                " C.CODMONEDA AS CODMONEDA, " & _
                " ISNULL((SELECT RTRIM(M.NUMMONEDA) AS NUMMONEDA FROM MONEDA M WHERE C.CODMONEDA = M.CODMONEDA ),'') AS NUMMONEDA, " & _
                " ISNULL((SELECT RTRIM(M.DESMONEDA) AS DESMONEDA FROM MONEDA M WHERE C.CODMONEDA = M.CODMONEDA ),'') AS DESMONEDA, " & _
                " ISNULL((SELECT RTRIM(TC.NUMTIPOCOMPRO) FROM TIPOCOMPROBANTE TC WHERE C.CODCOMPROBANTE = TC.CODCOMPROBANTE ),'') AS NUMCOMPROBANTE, " & _
                " ISNULL((SELECT RTRIM(TC.DESCOMPROBANTE) FROM TIPOCOMPROBANTE TC WHERE C.CODCOMPROBANTE = TC.CODCOMPROBANTE ),'') AS DESCOMPROBANTE, " & _
                " C.CODPROVEEDOR AS CODPROVEEDOR, " & _
                " ISNULL((SELECT RTRIM(P.NUMPROVEEDOR) AS NUMPROVEEDOR FROM PROVEEDOR P WHERE P.CODPROVEEDOR = C.CODPROVEEDOR),'') AS NUMPROVEEDOR, " & _
                " ISNULL((SELECT RTRIM(RTRIM(P.APELLIDO)+', '+ RTRIM(P.NOMBRE)) AS NOMBREPROVEEDOR FROM PROVEEDOR P WHERE P.CODPROVEEDOR = C.CODPROVEEDOR ),'') AS NOMBREPROVEEDOR, " & _
                " OPC.IMPORTE, " & _
                " (SELECT MIN(NUMEROCUOTA) FROM FACTURAPAGAR WHERE SALDOCUOTA > 0 AND CODCOMPRA = C.CODCOMPRA) AS NUMEROCUOTA, " & _
                " (SELECT SALDOCUOTA FROM FACTURAPAGAR WHERE SALDOCUOTA > 0 AND CODCOMPRA " & _
                " = C.CODCOMPRA AND NUMEROCUOTA = (SELECT MIN(NUMEROCUOTA) FROM FACTURAPAGAR WHERE SALDOCUOTA > 0 AND CODCOMPRA = C.CODCOMPRA)) AS SALDOCUOTA, " & _
                " (SELECT CONVERT(VARCHAR(10),FECHAVCTO,103) FROM FACTURAPAGAR WHERE SALDOCUOTA > 0 AND CODCOMPRA " & _
                " = C.CODCOMPRA AND NUMEROCUOTA = (SELECT MIN(NUMEROCUOTA) FROM FACTURAPAGAR WHERE SALDOCUOTA > 0 AND CODCOMPRA = C.CODCOMPRA)) AS FECHAVENCIMIENTO, " & _
                " (SELECT DECIMALES FROM MONEDA WHERE CODMONEDA = C.CODMONEDA) AS DECIMALES " & _
                " FROM ORDENPAGOCHEQUE OPC " & _
                " INNER JOIN ORDENPAGO OP ON OPC.NROORDEN = OP.NROORDEN " & _
                " INNER JOIN COMPRAS C ON OP.CODCOMPRA = C.CODCOMPRA " & _
                " WHERE OPC.CODEMPRESA = " & codEmpresa & " " & _
                " AND OPC.CODDEBITO = " & codDebito & " "
        Try
            cmd = New SqlClient.SqlCommand(sql, cnn)
            da = New SqlClient.SqlDataAdapter(cmd)
            da.Fill(dtDatosFacturas)
        Catch ex As Exception
            Throw
        Finally
            ser.Cerrar(cnn)
        End Try
        Return dtDatosFacturas
    End Function

    Public Function Debitos_ProveedorFactura(ByVal codcompra As Long, ByVal CodEmpresa As Long) As SqlClient.SqlDataReader
        ' Reader over the non-zero-balance installments of one purchase, ordered by due date. It
        ' has the same columns as Debitos_Proveedor, plus the raw FECHACOMPRA and FECHAVCTO
        ' values.
        cnn = New SqlConnection
        cnn = ser.Abrir
        sql = " "
        sql = "DECLARE @EMPRE NUMERIC(9), @CODCOMPRA  NUMERIC(18) " & _
             "SET @EMPRE = " & CodEmpresa & " " & _
             "SET @CODCOMPRA = " & codcompra & "  " & _
             "SELECT 'D' AS DEBITO, FP.CODCOMPRA, FP.IMPORTECUOTA, FP.SALDOCUOTA, C.CODMONEDA, C.COTIZACION1, C.COTIZACION2, C.CODPROVEEDOR, C.FECHACOMPRA, " & _
            "FP.FECHAVCTO,CONVERT(DATETIME, FP.FECHAVCTO, 103) AS FECHA,FP.NUMEROCUOTA, C.NUMCOMPRA, C.CODCOMPROBANTE," & _
            "CONVERT(VARCHAR(10),C.FECHACOMPRA,103) AS FECHAEMISION," & _
            "CONVERT(VARCHAR(10),FP.FECHAVCTO,103) AS FECHAVENCIMIENTO," & _
            "ISNULL(FP.SALDOCUOTA*C.COTIZACION1,0) AS SALDOMONEDAPRINCIPAL," & _
            "ISNULL(RTRIM(CAST((SELECT RTRIM(M.NUMMONEDA) AS NUMMONEDA FROM MONEDA M WHERE C.CODMONEDA = M.CODMONEDA AND M.CODEMPRESA = @EMPRE) AS VARCHAR(40))),'') AS NUMMONEDA," & _
            "ISNULL(RTRIM(CAST((SELECT RTRIM(M.DESMONEDA) AS DESMONEDA FROM MONEDA M WHERE C.CODMONEDA = M.CODMONEDA AND M.CODEMPRESA = @EMPRE) AS VARCHAR(40))),'') AS DESMONEDA," & _
            "ISNULL(RTRIM(CAST((SELECT RTRIM(T.NUMTIPOCOMPRO) AS NUMTIPOCOMPRO FROM TIPOCOMPROBANTE T WHERE C.CODCOMPROBANTE = T.CODCOMPROBANTE AND T.CODEMPRESA = @EMPRE) AS VARCHAR(40))),'') AS NUMTIPOCOMPRO," & _
            "ISNULL(RTRIM(CAST((SELECT RTRIM(T.DESCOMPROBANTE) AS DESCOMPROBANTE FROM TIPOCOMPROBANTE T WHERE C.CODCOMPROBANTE = T.CODCOMPROBANTE AND T.CODEMPRESA = @EMPRE) AS VARCHAR(40))),'') AS DESCOMPROBANTE " & _
             "FROM FACTURAPAGAR FP, COMPRAS C WHERE FP.CODCOMPRA = C.CODCOMPRA " & _
             "AND FP.SALDOCUOTA <> 0 AND FP.CODCOMPRA = @CODCOMPRA AND C.CODEMPRESA = @EMPRE ORDER BY FECHA"
        Try
            cmd = New SqlClient.SqlCommand(sql, cnn)
            ' Closing the returned reader also closes the connection.
            dr = cmd.ExecuteReader(CommandBehavior.CloseConnection)
        Catch ex As Exception
            ' On failure the full exception text is shown and Nothing is returned, so callers must
            ' check for Nothing before reading.
            MsgBox(ex.ToString)
            dr = Nothing
        End Try
        Return dr
    End Function
End Class
