Imports System.Data.SqlClient
Imports System.Data
Imports BD
Imports Funcion

Partial Public Class GenerarDatosFinancieros

    ''' <summary>
    ''' Fields sql, cnn, myTrans, da, dr, cmd and ser are class-level state, and both methods assign
    ''' them. IngresosPorCtaContable declares its own local cmd and ser, which hide the fields of
    ''' the same name. Two calls on one instance should therefore not run at the same time, because
    ''' they would overwrite each other's connection, transaction and SQL text.
    ''' </summary>
    Dim sql, sql1 As String
    Dim sentFuncion As New Funcion.Funcion
    Dim cmd As New SqlCommand
    Dim ds As DataSet
    Dim dr As SqlDataReader
    Dim da As SqlDataAdapter
    Dim cnn As SqlConnection

    Dim myTrans As SqlTransaction
    Dim ser As ABD
    Dim cnn1, cnn2 As SqlConnection
    Dim cmd1, cmd3 As New SqlCommand
    Dim dr1 As SqlDataReader
    Dim dt As DataTable
    Dim importeExenta As String
    Dim importeGravada As String
    Dim importeIva As String
    Dim importeRetencion As String
    Dim importeBaseImponible As String
    Dim impuesto, importeDebe, importeHaber As String

    Dim cotizacion1, cotizacion2 As String

    Public Function IngresosPorCtaContable(ByVal condiciones As String, ByVal empCodigo As Long, _
                                       ByVal usucodigo As Long) As Boolean
        ' The connection comes from ABD.Abrir and is handed back through ser.Cerrar in the Finally
        ' block. That block runs on every exit path, including the Return statements inside Try
        ' and Catch.
        cnn = New SqlConnection
        Dim ser As New ABD()
        cnn = ser.Abrir()

        Dim cmd As SqlCommand = cnn.CreateCommand()
        Dim tabla_CAB As New DataTable("INGRESOS")
        Dim codigoCtaContable As Integer = False
        Dim mesMovimiento, anioMovimiento As Long
        Dim totalCreditos As Long = 0
        ' Every upsert below runs inside this one ReadCommitted transaction, so the monthly totals
        ' are committed together or not at all. The name "INGRESOS" is the one passed to Rollback
        ' in the Catch block.
        myTrans = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "INGRESOS")
        cmd.Connection = cnn
        cmd.Transaction = myTrans
        Try

            '/*************************************************************
            '/* CREDITOS POR CREDITOS
            '/*************************************************************

            sql = ""
            ' Five SELECTs are combined with UNION ALL, and each returns month, year, summed
            ' amount and ledger account. They cover credits by credit type, credits by bank
            ' account, collections by collection form, cash sales paid in cash (amount minus
            ' change) and cash sales paid by other forms. Each branch replaces every "FECHA" in
            ' condiciones with its own date column, so condiciones must be a fragment that starts
            ' with AND. For example, " AND FECHA >= '20240101'" becomes " AND V.FECHAVENTA >=
            ' '20240101'" in the sales branches. Amounts are multiplied by COTIZACION1.
            sql = " /* 1. CREDITOS POR TIPO DE CREDITO */ " & vbNewLine _
                & " SELECT MONTH(C.FECHA) AS MES, YEAR(C.FECHA) AS ANIO, " & vbNewLine _
                & " SUM(C.IMPORTE + C.EFECTIVO * C.COTIZACION1)  AS IMPORTE, MAX(PL.NUMPLANCUENTA)AS NUMPLANCUENTA, PL.CODPLANCUENTA " & vbNewLine _
                & " FROM CREDITOS  C " & vbNewLine _
                & " INNER JOIN TIPOCREDITO TC ON TC.CODTIPOCREDITO = C.CODTIPOCREDITO " & vbNewLine _
                & " INNER JOIN PLANCUENTAS PL ON PL.CODPLANCUENTA = TC.CODPLANCUENTA " & vbNewLine _
                & " WHERE C.CODEMPRESA = " & empCodigo & condiciones.Replace("FECHA", "C.FECHA") _
                & " GROUP BY PL.CODPLANCUENTA, MONTH(C.FECHA), YEAR(C.FECHA) " & vbNewLine _
                & " UNION ALL /* 2. CREDITOS POR CUENTABANCARIA */ " & vbNewLine _
                & " SELECT  MONTH(C.FECHA) AS MES, YEAR(C.FECHA) AS ANIO,  " & vbNewLine _
                & " SUM((C.IMPORTE * C.COTIZACION1) + (C.EFECTIVO * C.COTIZACION1)) AS IMPORTE, " & vbNewLine _
                & " MAX(PL.NUMPLANCUENTA)AS NUMPLANCUENTA, PL.CODPLANCUENTA  " & vbNewLine _
                & " FROM CREDITOS C    " & vbNewLine _
                & " INNER JOIN CUENTABANCARIA CB ON C.CODBANCO = CB.CODBANCO AND C.NUMCUENTA = CB.NUMCUENTA    " & vbNewLine _
                & " INNER JOIN PLANCUENTAS PL ON PL.CODPLANCUENTA = CB.CODPLANCUENTA " & vbNewLine _
                & " WHERE C.CODEMPRESA = " & empCodigo & condiciones.Replace("FECHA", "C.FECHA") _
                & " GROUP BY PL.CODPLANCUENTA, MONTH(C.FECHA), YEAR(C.FECHA) " & vbNewLine _
                & " UNION ALL /* 3. COBRANZAS POR FORMA DE COBRO DE VENTAS CREDITO */ " & vbNewLine _
                & " SELECT MONTH(CO.FECHAPROCESO) AS MES, YEAR(CO.FECHAPROCESO) AS ANIO, " & vbNewLine _
                & " SUM(CO.IMPORTECOBRO * CO.COTIZACION1 ) AS IMPORTE, MAX(PL.NUMPLANCUENTA) AS NUMPLANCUENTA, " & vbNewLine _
                & " PL.CODPLANCUENTA " & vbNewLine _
                & " FROM COBRANZAS CO " & vbNewLine _
                & " INNER JOIN TIPOFORMACOBRO TF ON TF.CODFORCOBRO = CO.CODFORCOBRO   " & vbNewLine _
                & " INNER JOIN PLANCUENTAS PL ON PL.CODPLANCUENTA = TF.CODPLANCUENTA  " & vbNewLine _
                & " WHERE CO.CODEMPRESA = " & empCodigo & condiciones.Replace("FECHA", "CO.FECHAPROCESO") _
                & "  GROUP BY PL.CODPLANCUENTA, MONTH(CO.FECHAPROCESO), YEAR(CO.FECHAPROCESO) " & vbNewLine _
                & " UNION ALL /* 4. VENTAS AL CONTADO - EFE */ " & vbNewLine _
                & " SELECT MONTH(V.FECHAVENTA) AS MES, YEAR(V.FECHAVENTA) AS ANIO,  " & vbNewLine _
                & " SUM((CF.IMPORTE - CI.VUELTO)* V.COTIZACION1) AS IMPORTE, " & vbNewLine _
                & " MAX(PL.NUMPLANCUENTA) AS NUMPLANCUENTA, PL.CODPLANCUENTA  " & vbNewLine _
                & " FROM VENTAS V " & vbNewLine _
                & " INNER JOIN CAJAFACTURASCOBRADAS CFC ON V.CODVENTA = CFC.CODVENTA " & vbNewLine _
                & " INNER JOIN CAJAINGRESOS CI ON CI.CODINGRESO = CFC.CODINGRESO " & vbNewLine _
                & " INNER JOIN CAJAFORMACOBRO CF ON CF.CODINGRESO = CI.CODINGRESO " & vbNewLine _
                & " INNER JOIN TIPOFORMACOBRO TF ON TF.CODFORCOBRO = CF.CODFORCOBRO " & vbNewLine _
                & " INNER JOIN PLANCUENTAS PL ON PL.CODPLANCUENTA = TF.CODPLANCUENTA " & vbNewLine _
                & " WHERE V.ESTADO = 0 AND V.MODALIDADPAGO = 0  AND TF.NUMFORCOBRO = 'EFE' " & vbNewLine _
                & " AND V.CODEMPRESA = " & empCodigo & condiciones.Replace("FECHA", "V.FECHAVENTA") _
                & " GROUP BY PL.CODPLANCUENTA, MONTH(V.FECHAVENTA), YEAR(V.FECHAVENTA) " & vbNewLine _
                & " UNION ALL /* VENTAS CONTADO - NO EFECTIVO */ " & vbNewLine _
                & " SELECT MONTH(V.FECHAVENTA) AS MES, YEAR(V.FECHAVENTA) AS ANIO,  " & vbNewLine _
                & " SUM(CF.IMPORTE* V.COTIZACION1) AS IMPORTE, MAX(PL.NUMPLANCUENTA) AS NUMPLANCUENTA, PL.CODPLANCUENTA " & vbNewLine _
                & " FROM VENTAS V " & vbNewLine _
                & " INNER JOIN CAJAFACTURASCOBRADAS CFC ON V.CODVENTA = CFC.CODVENTA " & vbNewLine _
                & " INNER JOIN CAJAINGRESOS CI ON CI.CODINGRESO = CFC.CODINGRESO " & vbNewLine _
                & " INNER JOIN CAJAFORMACOBRO CF ON CF.CODINGRESO = CI.CODINGRESO " & vbNewLine _
                & " INNER JOIN TIPOFORMACOBRO TF ON TF.CODFORCOBRO = CF.CODFORCOBRO " & vbNewLine _
                & " INNER JOIN PLANCUENTAS PL ON PL.CODPLANCUENTA = TF.CODPLANCUENTA " & vbNewLine _
                & " WHERE V.ESTADO = 0 AND V.MODALIDADPAGO = 0  AND TF.NUMFORCOBRO <> 'EFE'  " & vbNewLine _
                & " AND V.CODEMPRESA = " & empCodigo & condiciones.Replace("FECHA", "V.FECHAVENTA") _
                & " GROUP BY PL.CODPLANCUENTA, MONTH(V.FECHAVENTA), YEAR(V.FECHAVENTA)" & vbNewLine _
                & " ORDER BY  ANIO, MES, NUMPLANCUENTA "

            ' A timeout of 0 lets the union query run with no time limit.
            cmd.Connection = cnn
            cmd.CommandText = sql
            cmd.CommandTimeout = 0
            da = New SqlDataAdapter(cmd)
            tabla_CAB.Clear()
            ' Because the branches are joined with UNION ALL, one account, month and year can
            ' appear on several rows, one per branch. The upsert in the loop adds each of those
            ' rows into the same DATOSFINANCIEROS record.
            da.Fill(tabla_CAB)

            For i As Integer = 0 To tabla_CAB.Rows.Count - 1
                ' codigoCtaContable is an Integer, so the account code must fit in Int32 or CInt
                ' throws. The exception sends control to the Catch block, which rolls back every
                ' upsert already made.
                codigoCtaContable = CInt(tabla_CAB.Rows(i).Item("CODPLANCUENTA"))
                anioMovimiento = CLng(tabla_CAB.Rows(i).Item("ANIO"))
                mesMovimiento = CLng(tabla_CAB.Rows(i).Item("MES"))
                ' CLng rounds the summed amount to a whole number; for example, 1234.6 becomes
                ' 1235. The string built from it carries no fractional part into the SQL.
                totalCreditos = CLng(tabla_CAB.Rows(i).Item("IMPORTE"))
                Dim importeDbe As String = CStr(totalCreditos)
                importeDbe = importeDbe.Replace(".", "")
                importeDbe = importeDbe.Replace(",", ".")
                'Ingresos
                If totalCreditos > 0 Then
                    sql = ""
                    ' The existing row is matched on account, year and month only, and the amount
                    ' is added to TOTALCALCULADO. Calling the method twice for the same period
                    ' therefore doubles the stored total. If no row exists, a new CODFINANCIERO is
                    ' taken as MAX+1, or 1 on an empty table. UPDLOCK and HOLDLOCK keep that range
                    ' locked until the transaction ends, so concurrent callers cannot take the
                    ' same number.
                    sql = " IF EXISTS (SELECT CODPLANCUENTA FROM DATOSFINANCIEROS " & vbNewLine _
                        & " WHERE CODPLANCUENTA = " & codigoCtaContable & " AND " & vbNewLine _
                        & " ANIO = " & anioMovimiento & " AND MES = " & mesMovimiento & " ) " & vbNewLine _
                        & " BEGIN " & vbNewLine _
                        & "   UPDATE DATOSFINANCIEROS SET " & vbNewLine _
                        & "   TOTALCALCULADO = TOTALCALCULADO + " & importeDbe & ", " & vbNewLine _
                        & "      CODUSUARIO = " & usucodigo & ", CODEMPRESA = " & empCodigo & " , FECGRA = GETDATE() " & vbNewLine _
                        & "   WHERE CODPLANCUENTA = " & codigoCtaContable & " " & vbNewLine _
                        & "   AND ANIO = " & anioMovimiento & " AND MES = " & mesMovimiento & " " & vbNewLine _
                        & " END " & vbNewLine _
                        & " ELSE " & vbNewLine _
                        & " BEGIN " & vbNewLine _
                        & " DECLARE @CODIGO NUMERIC(18) " & vbNewLine _
                        & " SET @CODIGO = (SELECT ISNULL(MAX(CODFINANCIERO),0) FROM DATOSFINANCIEROS WITH (UPDLOCK, HOLDLOCK)) + 1 " & vbNewLine _
                        & "  INSERT INTO DATOSFINANCIEROS(CODFINANCIERO, CODPLANCUENTA, ANIO, MES, TOTALCALCULADO, CODUSUARIO, CODEMPRESA, FECGRA)" & vbNewLine _
                        & "   VALUES( @CODIGO, " & codigoCtaContable & ", " & anioMovimiento & ", " & vbNewLine _
                        & "   " & mesMovimiento & ", " & importeDbe & ", " & usucodigo & ", " & empCodigo & ", GETDATE()) " & vbNewLine _
                        & " END "
                    cmd.CommandText = sql
                    cmd.ExecuteNonQuery()

                End If
            Next


            myTrans.Commit()
            Return True

        Catch ex As Exception
            ' Any failure in the query, a conversion or an upsert shows its message, then rolls
            ' back the named transaction. The method returns False whether or not the rollback
            ' succeeds.
            MsgBox(ex.Message)
            Try
                If Not myTrans Is Nothing Then myTrans.Rollback("INGRESOS")
            Catch ex1 As SqlException
                If Not (myTrans.Connection Is Nothing) Then

                    Return False
                End If
            End Try

            Return False

        Finally
            ser.Cerrar(cnn)
        End Try
    End Function

    ''' <summary>
    ''' Deletes the financial movements of one company whose FECHAMOVI matches condiciones. The
    ''' returned Spanish text reports whether records were removed, none were found, or the deletion
    ''' failed.
    ''' </summary>
    Public Function EliminarDatosFinanaciero(ByVal empCodigo As Long, ByVal condiciones As String) As String


        Dim mensaje As String
        Dim contador As Long
        ser = New ABD()
        cnn = ser.Abrir()
        sql = ""
        ' A static cursor first copies the matching CODFINANCIERO values into the table variable.
        ' The detail tables MOVIFINANCIERODET and MOVIFINANCIEROMOVI are cleared before the
        ' MOVIFINANCIERO header rows. The final SELECT returns the number of codes collected, and
        ' that count is the only result set the reader sees. As in the other method, "FECHA" in
        ' condiciones is rewritten, here to MA.FECHAMOVI.
        sql = " DECLARE @TABLAPROPUESTA TABLE(CODFINANCIERO NUMERIC(25)) " & vbNewLine _
            & " DECLARE @CODFINANCIERO NUMERIC(25) " & vbNewLine _
            & " DECLARE CURSORPROPUESTA CURSOR STATIC FOR " & vbNewLine _
            & " SELECT MA.CODFINANCIERO " & vbNewLine _
            & " FROM MOVIFINANCIERO MA " & vbNewLine _
            & " WHERE MA.CODEMPRESA = " & empCodigo & " " & condiciones.Replace("FECHA", "MA.FECHAMOVI") _
            & " OPEN CURSORPROPUESTA " & vbNewLine _
            & " FETCH NEXT FROM CURSORPROPUESTA INTO @CODFINANCIERO " & vbNewLine _
            & " WHILE @@FETCH_STATUS = 0 " & vbNewLine _
            & " BEGIN " & vbNewLine _
            & " INSERT INTO @TABLAPROPUESTA (CODFINANCIERO) " & vbNewLine _
            & " VALUES(@CODFINANCIERO) " & vbNewLine _
            & " FETCH NEXT FROM CURSORPROPUESTA INTO @CODFINANCIERO " & vbNewLine _
            & " END " & vbNewLine _
            & " CLOSE CURSORPROPUESTA " & vbNewLine _
            & " DEALLOCATE CURSORPROPUESTA " & vbNewLine _
            & " DELETE FROM MOVIFINANCIERODET WHERE CODFINANCIERO IN(SELECT CODFINANCIERO FROM @TABLAPROPUESTA) " & vbNewLine _
            & " DELETE FROM MOVIFINANCIEROMOVI WHERE CODFINANCIERO IN(SELECT CODFINANCIERO FROM @TABLAPROPUESTA) " & vbNewLine _
            & " DELETE FROM MOVIFINANCIERO WHERE CODFINANCIERO IN(SELECT CODFINANCIERO FROM @TABLAPROPUESTA) " & vbNewLine _
            & " SELECT COUNT(CODFINANCIERO) AS CONTADOR FROM @TABLAPROPUESTA "
        Try
            myTrans = Nothing

            cmd = New SqlCommand()
            myTrans = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "EliminarPropuestaAsiento")
            cmd.Connection = cnn

            cmd.Transaction = myTrans
            cmd.CommandText = sql
            ' CommandTimeout is measured in seconds, so this batch may run far longer than the
            ' 30-second default.
            cmd.CommandTimeout = 300000
            dr = cmd.ExecuteReader()

            Try
                ' If the read or the conversion fails, the exception is swallowed and contador
                ' keeps its default of 0. That path then takes the rollback branch and reports
                ' that no records exist.
                dr.Read()
                contador = CLng(dr("CONTADOR"))


            Catch ex As Exception


            Finally
                ' The reader must be closed before Commit or Rollback can run on the same
                ' connection.
                dr.Close()
            End Try


            ' A count of zero means the deletes touched no rows. The transaction is rolled back
            ' and the "nothing to delete" text is returned, and the Finally block still closes the
            ' connection.
            If contador = 0 Then
                myTrans.Rollback("EliminarPropuestaAsiento")
                mensaje = "No existen registros a eliminar"
                Return mensaje
            Else
                myTrans.Commit()

            End If

        Catch ex As Exception


            ' Any exception from the batch shows its full text and attempts a rollback. The same
            ' failure message is returned whether the rollback succeeds or raises a SqlException.
            MsgBox(ex.ToString)

            Try
                If Not myTrans Is Nothing Then myTrans.Rollback("EliminarPropuestaAsiento")
            Catch ex1 As SqlException
                If Not (myTrans.Connection Is Nothing) Then
                    mensaje = "Registros no fueron eliminados!"
                    Return mensaje
                End If
            Finally

            End Try


            mensaje = "Registros no fueron eliminados!"
            Return mensaje
        Finally


            ser.Cerrar(cnn)
        End Try
        ' Execution reaches this point only after a commit, which happens only with a nonzero
        ' count. The returned text is chosen from contador.
        If contador > 0 Then
            mensaje = " Registros eliminados correctamente"
        Else
            mensaje = "No existen Registros para eliminar"
        End If

        Return mensaje
    End Function


End Class
