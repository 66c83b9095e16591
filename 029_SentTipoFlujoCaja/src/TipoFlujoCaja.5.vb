Imports BD.ABD
Partial Public Class TipoFlujoCaja

    ''' <summary>
    ''' Recalculates one month's outflow totals for the cash-flow type CODFLUJO and stores them in
    ''' FLUJODEDATOS, all inside one named ReadCommitted transaction on a connection opened through
    ''' BD.ABD. It first deletes that type's non-complement rows for the month. It then runs three
    ''' debit queries, each writing through an IF EXISTS UPDATE ELSE INSERT. The first pass sets
    ''' totals; the second and third add onto them, so the delete must come first. On success it
    ''' commits and returns True; any exception shows a message box, rolls back and returns False;
    ''' the connection is closed in every case.
    ''' </summary>
    Public Function ActualizarSalidasNormalesUltimo(ByVal condiciones As String, ByVal empCodigo As Long, ByVal usucodigo As Long, ByRef CODFLUJO As Long, ByVal mesx As String, ByVal aniox As String) As Boolean
        cnn = New SqlClient.SqlConnection
        Dim baseDatos As New BD.ABD
        ' The shared field cnn is replaced by the connection Abrir returns; Finally hands this
        ' same object back to Cerrar.
        cnn = baseDatos.Abrir()
        Dim cmd As SqlClient.SqlCommand = cnn.CreateCommand
        'Variables Locales
        Dim dr As DataTable = New DataTable("SALIDAS")
        'Variables Numericas 
        Dim i As Integer = 0
        Dim anio As Integer = 0
        Dim mes As Integer = 0
        ' Declared Integer, so CODIGOFLUJO values from the DataTable are converted implicitly when
        ' assigned.
        Dim codFlujoActual As Integer = 0
        Dim total As Decimal = 0
        'Variables String
        Dim salida As String
        ' The transaction is stored in the field myTrans and named so that the Catch block can
        ' roll it back by the same name.
        Me.myTrans = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "SalidasNormales")

        'Definir los parametros para la conexion a la base
        cmd.Connection = cnn
        ' Every command on a connection with a pending transaction must carry that transaction, so
        ' each later ExecuteNonQuery and the adapter fills reuse this one command.
        cmd.Transaction = Me.myTrans
        Try

            sql = ""
            'Borra los datos calculados del mes para el tipo de flujo
            sql = ""
            ' Only rows with COMPLEMENTO = 0 are cleared, so complement rows survive a rerun. Year
            ' and month go in as parameters from the string arguments aniox and mesx, while
            ' CODFLUJO is concatenated into the text.
            Me.sql = "DELETE FROM FLUJODEDATOS WHERE CODTIPOFLUJODET in ( " & _
            "(SELECT CODTIPOFLUJODET FROM TIPOFLUJODET where codtipoflujo = " & CODFLUJO & ")) AND ANIO = @anio AND MES = @mes  AND COMPLEMENTO = 0 "

            cmd.CommandText = sql
            cmd.Parameters.AddWithValue("@anio", aniox)
            cmd.Parameters.AddWithValue("@mes", mesx)
            cmd.ExecuteNonQuery()
            cmd.Parameters.Clear()
            '-----------------------------------------------------------------------------------------------
            ' actualiza todos los debitos que tiene pago a proveedores por compras 
            '-----------------------------------------------------------------------------------------------
            sql = ""
            ' Pass one covers debits paid through payment orders whose supplier has its own flow
            ' detail. Rows are dropped when the product's merchandise account has an old number
            ' starting with 1220; a null number becomes an empty string and is kept. The left join
            ' to purchase lines can repeat a debit, so grouping by CODDEBITO with MAX keeps one
            ' amount, IMPORTE times COTIZACION1, per debit. condiciones is pasted straight after
            ' the company code, with FECHA renamed to D.FECHA, so it must be empty or begin with
            ' its own connector such as AND.
            Me.sql = " SELECT  MAX(YEAR(D.FECHA)) ANIO, MAX(MONTH(D.FECHA)) MES,  " & vbCrLf & _
" MAX(D.IMPORTE * D.COTIZACION1) AS TOTALPAGO, FD.CODTIPOFLUJODET AS CODIGOFLUJO  " & vbCrLf & _
" FROM DEBITOS D  " & vbCrLf & _
" INNER JOIN ORDENPAGOCHEQUE OP ON D.CODDEBITO = OP.CODDEBITO " & vbCrLf & _
" INNER JOIN ORDENPAGO P ON P.NROORDEN = OP.NROORDEN AND P.CODEMPRESA = OP.CODEMPRESA  " & vbCrLf & _
" INNER JOIN PROVEEDOR PRO ON  P.CODPROVEEDOR = PRO.CODPROVEEDOR  " & vbCrLf & _
" INNER JOIN TIPOFLUJODET FD ON PRO.CODTIPOFLUJODET = FD.CODTIPOFLUJODET  " & vbCrLf & _
" LEFT OUTER JOIN COMPRASDETALLE CD ON CD.CODCOMPRA = P.CODCOMPRA " & vbCrLf & _
" LEFT OUTER JOIN PRODUCTOS Pr ON Pr.CODPRODUCTO = CD.CODPRODUCTO   " & vbCrLf & _
" LEFT OUTER JOIN PLANCUENTAS PL ON Pr.CUENTAMERCADERIA = PL.CODPLANCUENTA  " & vbCrLf & _
" WHERE ISNULL(D.ANULADO, 0) = 0  " & vbCrLf & _
" AND isnull(LTRIM(STR(PL.NUMPLANCUENTAANT)),'') NOT  LIKE '1220%' " & vbCrLf & _
" AND D.CODEMPRESA =  " & empCodigo & condiciones.Replace("FECHA", "D.FECHA") & " AND FD.CODTIPOFLUJO =  " & CODFLUJO & _
"  GROUP BY D.CODDEBITO, FD.CODTIPOFLUJODET  ORDER BY FD.CODTIPOFLUJODET "
            cmd.Connection = cnn
            cmd.CommandText = Me.sql
            ' A CommandTimeout of 0 lets the fill wait without limit.
            cmd.CommandTimeout = 0
            da = New SqlClient.SqlDataAdapter(cmd)
            ' The same DataTable is reused by all three passes and is cleared before each fill.
            dr.Clear()
            da.Fill(dr)
            'recorre todas las salidas 
            Dim codFlujoPrevio As Object = Nothing
            ' Rows arrive ordered by flow detail, so equal codes are adjacent. total keeps a
            ' running sum while the code repeats and restarts when it changes. The first
            ' comparison against Nothing cannot match a nonzero code.
            For i = 0 To dr.Rows.Count - 1
                'recorre las salidas que tienen pago a proveedores y compras 
                codFlujoActual = dr.Rows(i).Item("CODIGOFLUJO")
                If codFlujoPrevio = codFlujoActual Then
                    total = total + dr.Rows(i).Item("TOTALPAGO")
                Else
                    total = dr.Rows(i).Item("TOTALPAGO")
                    codFlujoPrevio = codFlujoActual
                End If

                If codFlujoActual = 17 Then
                    codFlujoActual = 17
                End If
                anio = dr.Rows(i).Item("ANIO")
                mes = dr.Rows(i).Item("MES")


                ' Turns the Decimal into SQL literal text by dropping dots and turning the comma
                ' into a dot. This assumes the current culture writes a comma as the decimal mark;
                ' for example 1234,5 becomes 1234.5.
                salida = CStr(total)
                salida = salida.Replace(".", "")
                salida = salida.Replace(",", ".")
                ' Rows with no year, month or positive amount are skipped; And evaluates all three
                ' tests.
                If anio > 0 And mes > 0 And total > 0 Then
                    'actualizar el codigo de flujo de caja 
                    sql = ""
                    ' The upsert is keyed on flow detail, year, month and COMPLEMENTO = 0. Here
                    ' TOTALCALCULADO is overwritten with the running sum, so with amounts 100 then
                    ' 50 for one code it writes 100 and then 150, and the last row leaves the
                    ' group total.
                    Me.sql = " IF EXISTS (SELECT CODTIPOFLUJODET FROM FLUJODEDATOS " & vbCrLf & _
 " WHERE CODTIPOFLUJODET = " & codFlujoActual & " AND " & vbCrLf & _
 " ANIO = " & anio & " AND MES = " & mes & " AND COMPLEMENTO = 0) " & vbCrLf & _
 " BEGIN " & vbCrLf & _
 "   UPDATE FLUJODEDATOS SET " & vbCrLf & _
 "      ANIO =  " & anio & ", MES = " & mes & ", TOTALCALCULADO =   " & salida & ", " & vbCrLf & _
 "      CODUSUARIO = " & usucodigo & ", CODEMPRESA = " & empCodigo & " , FECGRA = GETDATE() " & vbCrLf & _
 "   WHERE CODTIPOFLUJODET = " & codFlujoActual & " " & vbCrLf & _
 "   AND ANIO = " & anio & " AND MES = " & mes & "  AND COMPLEMENTO = 0 " & vbCrLf & _
 " END " & vbCrLf & _
" ELSE " & vbCrLf & _
" BEGIN " & vbCrLf & _
"  INSERT INTO FLUJODEDATOS(CODTIPOFLUJODET, ANIO, MES, TOTALCALCULADO, CODUSUARIO, CODEMPRESA, FECGRA, COMPLEMENTO)" & vbCrLf & _
"   VALUES(" & codFlujoActual & ", " & anio & ", " & vbCrLf & _
"   " & mes & ", " & salida & ", " & usucodigo & ", " & empCodigo & ", GETDATE(), 0) " & vbCrLf & _
" END "
                    cmd.CommandText = sql
                    cmd.ExecuteNonQuery()
                End If
            Next
            '-----------------------------------------------------------------------------------
            'ACTUALIZA TODOS LOS DEBITOS QUE TIENEN PROVEEDORES PERO NO TIENEN TIPO DE FLUJO
            'ESTO SE DA CUANDO EXISTEN PROVEEDORES QUE SUS DEBITOS SE LLAMAEN POR EJEMPLO GASTOS
            'PERO PERO EN EL CONCEPTO TIENEN ASOCIADO EL TIPO DE FLUJO
            '------------------------------------------------------------------------------------
            sql = ""
            ' Pass two takes the flow detail from the debit type, for debits with no supplier flow
            ' detail, including debits with no payment order at all, since the left joins then
            ' yield null. It groups by NUMBOLETA, and the 1220 account filter is commented out, so
            ' no account is excluded.
            Me.sql = " SELECT  MAX(YEAR(D.FECHA)) ANIO, MAX(MONTH(D.FECHA)) MES,  " & vbCrLf & _
" MAX(D.IMPORTE * D.COTIZACION1) AS TOTALPAGO, FD.CODTIPOFLUJODET AS CODIGOFLUJO  " & vbCrLf & _
" FROM DEBITOS D  " & vbCrLf & _
" LEFT OUTER JOIN ORDENPAGOCHEQUE OP ON D.CODDEBITO = OP.CODDEBITO " & vbCrLf & _
" LEFT OUTER JOIN ORDENPAGO P ON P.NROORDEN = OP.NROORDEN AND P.CODEMPRESA = OP.CODEMPRESA  " & vbCrLf & _
" LEFT OUTER JOIN PROVEEDOR PRO ON  P.CODPROVEEDOR = PRO.CODPROVEEDOR  " & vbCrLf & _
" INNER JOIN TIPODEBITO td ON td.CODTIPODEBITO = d.CODTIPODEBITO  " & vbCrLf & _
" INNER JOIN TIPOFLUJODET FD ON td.CODTIPOFLUJODET = FD.CODTIPOFLUJODET  " & vbCrLf & _
" LEFT OUTER JOIN COMPRASDETALLE CD ON CD.CODCOMPRA = P.CODCOMPRA " & vbCrLf & _
" LEFT OUTER JOIN PRODUCTOS Pr ON Pr.CODPRODUCTO = CD.CODPRODUCTO   " & vbCrLf & _
" LEFT OUTER JOIN PLANCUENTAS PL ON Pr.CUENTAMERCADERIA = PL.CODPLANCUENTA  " & vbCrLf & _
" WHERE ISNULL(D.ANULADO, 0) = 0  " & vbCrLf & _
" /*AND STR(PL.NUMPLANCUENTAANT) NOT  LIKE '1220%' */" & vbCrLf & _
" AND D.CODEMPRESA =  " & empCodigo & condiciones.Replace("FECHA", "D.FECHA") & "  AND FD.CODTIPOFLUJO =  " & CODFLUJO & _
"  AND PRO.CODTIPOFLUJODET IS NULL  GROUP BY D.NUMBOLETA, FD.CODTIPOFLUJODET  ORDER BY FD.CODTIPOFLUJODET "
            cmd.Connection = cnn
            cmd.CommandText = Me.sql
            cmd.CommandTimeout = 0
            da = New SqlClient.SqlDataAdapter(cmd)
            dr.Clear()
            da.Fill(dr)
            'recorre todas las salidas 
            total = 0
            For i = 0 To dr.Rows.Count - 1
                'recorre las salidas que tienen pago a proveedores y compras 
                codFlujoActual = dr.Rows(i).Item("CODIGOFLUJO")
                ' No running sum here: each row's amount is sent alone, and the UPDATE adds it to
                ' what is stored.
                total = dr.Rows(i).Item("TOTALPAGO")
                If codFlujoActual = 17 Then
                    codFlujoActual = 17
                End If
                anio = dr.Rows(i).Item("ANIO")
                mes = dr.Rows(i).Item("MES")
                salida = CStr(total)
                salida = salida.Replace(".", "")
                salida = salida.Replace(",", ".")
                If anio > 0 And mes > 0 And total > 0 Then
                    'actualizar el codigo de flujo de caja 
                    sql = ""
                    ' TOTALCALCULADO + salida builds on pass one's value. For example, 150 already
                    ' stored plus a 30 row gives 180; a missing row is inserted with 30.
                    sql = " IF EXISTS (SELECT CODTIPOFLUJODET FROM FLUJODEDATOS " & vbCrLf & _
   " WHERE CODTIPOFLUJODET = " & codFlujoActual & " AND " & vbCrLf & _
   " ANIO = " & anio & " AND MES = " & mes & " AND COMPLEMENTO = 0) " & vbCrLf & _
   " BEGIN " & vbCrLf & _
   "   UPDATE FLUJODEDATOS SET " & vbCrLf & _
   "      ANIO =  " & anio & ", MES = " & mes & ", TOTALCALCULADO =  TOTALCALCULADO + " & salida & ", " & vbCrLf & _
   "      CODUSUARIO = " & usucodigo & ", CODEMPRESA = " & empCodigo & " , FECGRA = GETDATE() " & vbCrLf & _
   "   WHERE CODTIPOFLUJODET = " & codFlujoActual & " " & vbCrLf & _
   "   AND ANIO = " & anio & " AND MES = " & mes & "  AND COMPLEMENTO = 0 " & vbCrLf & _
   " END " & vbCrLf & _
" ELSE " & vbCrLf & _
" BEGIN " & vbCrLf & _
"  INSERT INTO FLUJODEDATOS(CODTIPOFLUJODET, ANIO, MES, TOTALCALCULADO, CODUSUARIO, CODEMPRESA, FECGRA, COMPLEMENTO)" & vbCrLf & _
"   VALUES(" & codFlujoActual & ", " & anio & ", " & vbCrLf & _
"   " & mes & ", " & salida & ", " & usucodigo & ", " & empCodigo & ", GETDATE(), 0) " & vbCrLf & _
" END "
                    cmd.CommandText = sql
                    cmd.ExecuteNonQuery()
                End If
            Next
            '-----------------------------------------------------------------------------------
            'ACTUALIZA EL PAGO DE LA MERCADERIA ONLY POR ESO AAAAK
            '-----------------------------------------------------------------------------------

            sql = ""
            ' Pass three takes the flow detail from the SUBCUENTA of the purchased product's
            ' merchandise account. It only covers debits whose supplier and debit type both lack a
            ' flow detail, so its rows meet neither earlier pass's criteria. The 1220 filter
            ' applies again.
            Me.sql = " SELECT  MAX(YEAR(D.FECHA)) ANIO, MAX(MONTH(D.FECHA)) MES,  " & vbCrLf & _
" MAX(D.IMPORTE * D.COTIZACION1) AS TOTALPAGO, FD.CODTIPOFLUJODET AS CODIGOFLUJO  " & vbCrLf & _
" FROM DEBITOS D  " & vbCrLf & _
" LEFT OUTER JOIN ORDENPAGOCHEQUE OP ON D.CODDEBITO = OP.CODDEBITO " & vbCrLf & _
" LEFT OUTER JOIN ORDENPAGO P ON P.NROORDEN = OP.NROORDEN AND P.CODEMPRESA = OP.CODEMPRESA  " & vbCrLf & _
" LEFT OUTER JOIN PROVEEDOR PRO ON  P.CODPROVEEDOR = PRO.CODPROVEEDOR  " & vbCrLf & _
" INNER JOIN TIPODEBITO td ON td.CODTIPODEBITO = d.CODTIPODEBITO  " & vbCrLf & _
" LEFT OUTER JOIN COMPRASDETALLE CD ON CD.CODCOMPRA = P.CODCOMPRA " & vbCrLf & _
" LEFT OUTER JOIN PRODUCTOS Pr ON Pr.CODPRODUCTO = CD.CODPRODUCTO   " & vbCrLf & _
" LEFT OUTER JOIN PLANCUENTAS PL ON Pr.CUENTAMERCADERIA = PL.CODPLANCUENTA  " & vbCrLf & _
" INNER JOIN TIPOFLUJODET FD ON fd.CODTIPOFLUJODET = PL.SUBCUENTA  " & vbCrLf & _
" WHERE ISNULL(D.ANULADO, 0) = 0  " & vbCrLf & _
" AND isnull(LTRIM(STR(PL.NUMPLANCUENTAANT)),'') NOT  LIKE '1220%' " & vbCrLf & _
" AND D.CODEMPRESA =  " & empCodigo & condiciones.Replace("FECHA", "D.FECHA") & "  AND FD.CODTIPOFLUJO =  " & CODFLUJO & _
"  AND PRO.CODTIPOFLUJODET IS NULL  AND TD.CODTIPOFLUJODET IS NULL   GROUP BY D.CODDEBITO, FD.CODTIPOFLUJODET  ORDER BY FD.CODTIPOFLUJODET "
            cmd.Connection = cnn
            cmd.CommandText = Me.sql
            cmd.CommandTimeout = 0
            da = New SqlClient.SqlDataAdapter(cmd)
            dr.Clear()
            da.Fill(dr)
            'recorre todas las salidas 
            total = 0
            For i = 0 To dr.Rows.Count - 1
                'recorre las salidas que tienen pago a proveedores y compras 
                codFlujoActual = dr.Rows(i).Item("CODIGOFLUJO")
                ' As in pass two, each row is added to the stored total rather than summed
                ' locally.
                total = dr.Rows(i).Item("TOTALPAGO")
                If codFlujoActual = 17 Then
                    codFlujoActual = 17
                End If
                anio = dr.Rows(i).Item("ANIO")
                mes = dr.Rows(i).Item("MES")
                salida = CStr(total)
                salida = salida.Replace(".", "")
                salida = salida.Replace(",", ".")
                If anio > 0 And mes > 0 And total > 0 Then
                    'actualizar el codigo de flujo de caja 
                    sql = ""
                    sql = " IF EXISTS (SELECT CODTIPOFLUJODET FROM FLUJODEDATOS " & vbCrLf & _
   " WHERE CODTIPOFLUJODET = " & codFlujoActual & " AND " & vbCrLf & _
   " ANIO = " & anio & " AND MES = " & mes & " AND COMPLEMENTO = 0) " & vbCrLf & _
   " BEGIN " & vbCrLf & _
   "   UPDATE FLUJODEDATOS SET " & vbCrLf & _
   "      ANIO =  " & anio & ", MES = " & mes & ", TOTALCALCULADO =   TOTALCALCULADO + " & salida & ", " & vbCrLf & _
   "      CODUSUARIO = " & usucodigo & ", CODEMPRESA = " & empCodigo & " , FECGRA = GETDATE() " & vbCrLf & _
   "   WHERE CODTIPOFLUJODET = " & codFlujoActual & " " & vbCrLf & _
   "   AND ANIO = " & anio & " AND MES = " & mes & "  AND COMPLEMENTO = 0 " & vbCrLf & _
   " END " & vbCrLf & _
" ELSE " & vbCrLf & _
" BEGIN " & vbCrLf & _
"  INSERT INTO FLUJODEDATOS(CODTIPOFLUJODET, ANIO, MES, TOTALCALCULADO, CODUSUARIO, CODEMPRESA, FECGRA, COMPLEMENTO)" & vbCrLf & _
"   VALUES(" & codFlujoActual & ", " & anio & ", " & vbCrLf & _
"   " & mes & ", " & salida & ", " & usucodigo & ", " & empCodigo & ", GETDATE(), 0) " & vbCrLf & _
" END "
                    cmd.CommandText = sql
                    cmd.ExecuteNonQuery()
                End If
            Next
            ' Nothing written above is kept until this commit. A failure in any pass leaves even
            ' the initial delete undone.
            myTrans.Commit()
            Return True
        Catch ex As Exception
            'deshacer la grabacion 
            MsgBox(ex.Message)
            Try
                ' Rolling back by the transaction's own name undoes the whole transaction.
                myTrans.Rollback("SalidasNormales")
            Catch exp As SqlClient.SqlException
                ' If the rollback itself fails with a SQL error, the method still returns False
                ' whether or not the connection is still attached.
                If Not myTrans.Connection Is Nothing Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ' Runs after both return paths, so the connection is closed on success and on failure.
            baseDatos.Cerrar(cnn)
        End Try

    End Function

End Class
