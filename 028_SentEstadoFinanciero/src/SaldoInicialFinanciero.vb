' Keeps opening balances per ledger account, company and period in SALDOINICIALFINANCIERO.
' Insertar, Eliminar and Modificar each open a connection, run one statement inside a
' ReadCommitted transaction, commit and return True, or roll back and return False; Insertar and
' Eliminar also hand their command to the audit object before committing. DsRecorrerCodigo and
' DsRecorrerDescripcion fill DataSets for browsing and for showing one row with its account.
' DatosInicialesFinanaciero rebuilds balances for the chart of accounts from journal entries over
' whole calendar years and inserts one row per nonzero result, while
' EliminarDatosInicialesFinanaciero deletes rows for a year range. The connection, transaction and
' SQL text are class-level fields that every call reassigns, so calls on one instance run one at a
' time.
Imports System.Data.SqlClient

Public Class SaldoInicialFinanciero

#Region " Campos "

    Dim ser As New BD.ABD
    Dim sentFuncion As New Funcion.Funcion
    Dim auditoria As New SentAuditoria.Auditoria

    Dim sql As String
    Dim cmd As SqlCommand
    Dim cmd2 As SqlCommand
    Dim cmd3 As SqlCommand
    Dim ds As DataSet
    Dim dr As SqlDataReader
    Dim dar As SqlDataReader
    Dim dar1 As SqlDataReader
    Dim dar2 As SqlDataReader
    Dim dar3 As SqlDataReader
    Dim da As SqlDataAdapter
    Dim cnn As SqlConnection
    Dim cnn2 As SqlConnection
    Dim cnn3 As SqlConnection

    Dim myTrans As SqlTransaction
#End Region

#Region " Metodos "

    ''' <summary>
    ''' Returns True on commit and False on any failure; totalsaldo is expected in a format with
    ''' dots as thousands separators and a comma as the decimal mark.
    ''' </summary>
    Public Function Insertar(ByVal DESDE As String, ByVal HASTA As String, ByVal CODPLANCUENTA As String, ByVal totalsaldo As String, ByVal usugra As String, ByVal empcodigo As String) As Boolean

        Dim codigo As Int32
        cnn = New SqlConnection
        cnn = ser.Abrir
        Dim cmdinsert As SqlCommand = cnn.CreateCommand

        ' The new key is taken as the current maximum plus one on this connection before the
        ' transaction starts, then concatenated into the INSERT as a literal.
        codigo = sentFuncion.MaximoMas1("CODFINANCIERO", "SALDOINICIALFINANCIERO", cnn)
        myTrans = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "Insertar")
        cmdinsert.Connection = cnn
        cmdinsert.Transaction = myTrans
        Try
            sql = ""
            sql = "INSERT INTO SALDOINICIALFINANCIERO" & _
                   "(CODFINANCIERO, CODPLANCUENTA, SALDOINICIAL, INICIOPERIODO, FINPERIODO, CODUSUARIO, CODEMPRESA, FECGRA) " & _
                   " VALUES (" & codigo & ", @CODPLANCUENTA, @SALDOINICIAL, @DESDE, @HASTA,  " & _
                   " @CODUSUARIO , @CODEMPRESA, GETDATE() )"
            cmdinsert.CommandText = sql
            cmdinsert.Parameters.AddWithValue("@CODPLANCUENTA", CODPLANCUENTA)
            ' Converts the grouped decimal text to invariant form: "1.234,56" loses the dots to
            ' become "1234,56", then the comma becomes a dot, giving "1234.56".
            cmdinsert.Parameters.AddWithValue("@SALDOINICIAL", totalsaldo.Replace(".", "").Replace(",", "."))
            cmdinsert.Parameters.AddWithValue("@DESDE", DESDE)
            cmdinsert.Parameters.AddWithValue("@HASTA", HASTA)
            cmdinsert.Parameters.AddWithValue("@CODUSUARIO", usugra)
            cmdinsert.Parameters.AddWithValue("@CODEMPRESA", empcodigo)
            cmdinsert.ExecuteNonQuery()
            cmdinsert.Parameters.Clear()

            'auditoria-sistema -------------------------------------------
            auditoria.InsertarTabla("SALDO INICIAL - ESTADO FINANCIERO ", codigo, "Saldo: " & totalsaldo, 1, 0, 0, usugra, empcodigo, cmdinsert)
            'auditoria-sistema -------------------------------------------
            myTrans.Commit()

            Return 1
        Catch ex As Exception
            ' Whether Rollback succeeds or throws a SqlException, the result is False; any other
            ' exception type raised by Rollback leaves the method instead.
            Try
                myTrans.Rollback("Insertar")
            Catch ex2 As SqlException
                If Not myTrans.Connection Is Nothing Then
                    Return 0
                End If
            End Try
            Return 0
        Finally
            ' Runs on every path, including the early returns, so the connection is handed back to
            ' Cerrar once per call.
            ser.Cerrar(cnn)
        End Try
    End Function

    ''' <summary>
    ''' Deletes one row by key inside its own transaction and records the deletion in the audit log
    ''' through the same command before committing.
    ''' </summary>
    Public Function Eliminar(ByVal valor_de_la_clave_primaria As String, ByVal codusuario As Integer, ByVal empcodigo As Integer) As Boolean

        '<Summary>
        'Eliminar un valor_de_la_clave_primaria.
        '<param name="valor_de_la_clave_primaria">Valor de la clave primaria.</param>
        '</Summary>

        cnn = New SqlConnection
        ' Uses its own BD.ABD instance rather than the shared ser field, and closes through that
        ' same instance in Finally.
        Dim serconeliminar As New BD.ABD
        cnn = serconeliminar.Abrir
        Dim cmdelim As SqlCommand = cnn.CreateCommand

        myTrans = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "EliminarSaldoFinanciero")
        cmdelim.Connection = cnn
        cmdelim.Transaction = myTrans
        Try
            sql = ""
            sql = "DELETE FROM SALDOINICIALFINANCIERO WHERE CODFINANCIERO = @CODFINANCIERO"
            cmdelim.CommandText = sql
            ' The key arrives as text and is trimmed, so surrounding spaces from a grid or text
            ' box do not prevent a match.
            cmdelim.Parameters.AddWithValue("@CODFINANCIERO", valor_de_la_clave_primaria.Trim)
            cmdelim.ExecuteNonQuery()
            cmdelim.Parameters.Clear()

            'auditoria-sistema ----------------------------------------
            auditoria.InsertarTabla("SALDO INICIAL - ESTADO FINANCIERO", valor_de_la_clave_primaria, "Eliminación de Saldo", 0, 0, 1, codusuario, empcodigo, cmdelim)
            'auditoria-sistema ----------------------------------------
            myTrans.Commit()

            Return 1
        Catch ex As Exception
            Try
                myTrans.Rollback("EliminarSaldoFinanciero")
            Catch ex2 As SqlException
                If Not myTrans.Connection Is Nothing Then
                    Return 0
                End If
            End Try
            Return 0
        Finally
            serconeliminar.Cerrar(cnn)
        End Try
    End Function

    ''' <summary>
    ''' Updates the balance, user, company and timestamp of a row only when the key and both period
    ''' bounds all match; with no match no row changes, yet the method still returns True because
    ''' the affected count is not read.
    ''' </summary>
    Public Function Modificar(ByVal CODFINANCIERO As Integer, ByVal DESDE As String, ByVal HASTA As String, ByVal CODPLANCUENTA As String, ByVal totalsaldo As String, ByVal usugra As Integer, ByVal codempresa As Integer) As Boolean

        cnn = New SqlConnection
        cnn = ser.Abrir
        Dim cmdmod As SqlCommand = cnn.CreateCommand
        myTrans = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "Modificar")
        cmdmod.Connection = cnn
        cmdmod.Transaction = myTrans
        Try
            sql = ""
            ' User, company and key are integers concatenated into the text, while the amount and
            ' the period bounds go in as parameters.
            sql = "UPDATE SALDOINICIALFINANCIERO SET " & _
                     "SALDOINICIAL = @SALDOINICIAL " & _
                     ",  CODUSUARIO = " & usugra & " " & _
                     ",  CODEMPRESA = " & codempresa & " " & _
                     ",  FECGRA = GETDATE() " & _
                     " WHERE CODFINANCIERO = " & CODFINANCIERO & " AND INICIOPERIODO = @DESDE AND FINPERIODO = @HASTA "
            cmdmod.CommandText = sql
            ' Same decimal-text conversion as Insertar: "2.500,75" becomes "2500.75".
            cmdmod.Parameters.AddWithValue("@SALDOINICIAL", totalsaldo.Replace(".", "").Replace(",", "."))
            cmdmod.Parameters.AddWithValue("@DESDE", DESDE)
            cmdmod.Parameters.AddWithValue("@HASTA", HASTA)
            cmdmod.ExecuteNonQuery()
            myTrans.Commit()

            Return 1

        Catch ex As Exception
            Try
                myTrans.Rollback("Modificar")
            Catch ex2 As SqlException
                If Not myTrans.Connection Is Nothing Then
                    Return 0
                End If
            End Try
            Return 0
        Finally
            ser.Cerrar(cnn)
        End Try
    End Function

    ''' <summary>
    ''' Returns a DataSet whose single table lists the CODFINANCIERO of every row for the company,
    ''' in whatever order the server returns them.
    ''' </summary>
    Public Function DsRecorrerCodigo(ByVal EMPCODIGO As Integer) As DataSet
        '<Summary>
        'Retorna un objeto System.Data.DataSet con la tabla recorrer.
        'Recomendable Para Recorrer la Tabla
        '</Summary>
        cnn = New SqlConnection

        cnn = ser.Abrir
        da = New SqlDataAdapter
        da = New SqlDataAdapter(" SELECT CODFINANCIERO FROM SALDOINICIALFINANCIERO WHERE CODEMPRESA = " & EMPCODIGO & " ", cnn)
        ds = New DataSet
        da.Fill(ds)
        ' Closes the connection directly instead of going through ser.Cerrar as the transactional
        ' methods do.
        cnn.Close()
        Return ds
    End Function

    ''' <summary>
    ''' Returns the period bounds, balance and account number and description for one row of one
    ''' company.
    ''' </summary>
    Public Function DsRecorrerDescripcion(ByVal codigo_de_busqueda As Long, ByVal codempresa As Long) As DataSet
        '<Summary>
        'Retorna un objeto System.Data.DataSet buscando por codigo.
        '</Summary>
        cnn = New SqlConnection
        cnn = ser.Abrir
        da = New SqlDataAdapter

        sql = ""
        ' Style 103 renders the period dates as dd/mm/yyyy text, ISNULL turns a missing balance
        ' into 0, and the inner join drops a row whose account is absent from PLANCUENTAS, so the
        ' table can come back empty.
        sql = "" & _
         " SELECT CONVERT(VARCHAR(10), SF.INICIOPERIODO, 103) AS INICIO, CONVERT(VARCHAR(10), SF.FINPERIODO, 103) AS FIN,  " & _
         " ISNULL(SF.SALDOINICIAL , 0) AS SALDOINICIAL, PL.NUMPLANCUENTA AS NUMPLANCUENTA , PL.DESPLANCUENTA AS DESPLANCUENTA " & _
         " FROM SALDOINICIALFINANCIERO SF " & _
         " INNER JOIN PLANCUENTAS PL ON PL.CODPLANCUENTA = SF.CODPLANCUENTA " & _
         " WHERE SF.CODFINANCIERO = " & codigo_de_busqueda & " And SF.CODEMPRESA = " & codempresa & " "


        da = New SqlDataAdapter(Me.sql, cnn)
        ds = New DataSet
        da.Fill(ds)
        cnn.Close()
        Return ds
    End Function

    ''' <summary>
    ''' Rebuilds balances by walking every account of the company in padded-number order, summing
    ''' its journal entries for the whole years spanned by Desde and Hasta, and inserting a row when
    ''' the signed net is nonzero; the inserts are not in a transaction, so rows written before a
    ''' failure remain.
    ''' </summary>
    Public Function DatosInicialesFinanaciero(ByVal EmpCodigo As Long, ByVal SucCodigo As Long, ByVal Desde As String, ByVal Hasta As String, ByVal CodUsuario As Long) As Boolean

        Dim VNumPlanCta As String
        Dim VCodPlanCta As Long
        Dim VDesPlanCta As String

        Dim VActivo, VPasivo, VEgreso, VIngreso As String
        Dim VRea, VPate As String
        Dim acti, resu, ingre, result As Decimal
        Dim VTotalImporteD, VTotalImporteH As Decimal
        Dim RepeticionCampoOrdenPlanCta As String
        Dim Temporal, SQLInsert, SQLBSql As String
        Dim fecha, fechahasta As Date
        Dim numplancta As String


#Region "Conexiones"

        ' Three connections are needed because the account reader on cnn stays open while each
        ' account's entries are read on cnn3 and rows are inserted on cnn2; one connection cannot
        ' run a second command while a reader is open on it.
        Dim baseConexion As New BD.ABD

        cnn = baseConexion.Abrir

        baseConexion = New BD.ABD

        cnn2 = baseConexion.Abrir

        baseConexion = New BD.ABD

        cnn3 = baseConexion.Abrir

#End Region


        Try

            ' Each value is compared below as a prefix of the leading digits of account numbers to
            ' decide which of the six groups an account falls in.
            VActivo = sentFuncion.Descripcion_Tabla("ACTIVO", "ORDENPLANDECUENTAS", "CODEMPRESA", CStr(EmpCodigo), EmpCodigo)
            VPasivo = sentFuncion.Descripcion_Tabla("PASIVO", "ORDENPLANDECUENTAS", "CODEMPRESA", CStr(EmpCodigo), EmpCodigo)
            VIngreso = sentFuncion.Descripcion_Tabla("INGRESOS", "ORDENPLANDECUENTAS", "CODEMPRESA", CStr(EmpCodigo), EmpCodigo)
            VEgreso = sentFuncion.Descripcion_Tabla("EGRESOS", "ORDENPLANDECUENTAS", "CODEMPRESA", CStr(EmpCodigo), EmpCodigo)
            VRea = sentFuncion.Descripcion_Tabla("RESULTADO", "ORDENPLANDECUENTAS", "CODEMPRESA", CStr(EmpCodigo), EmpCodigo)
            VPate = sentFuncion.Descripcion_Tabla("PATRIMONIO", "ORDENPLANDECUENTAS", "CODEMPRESA", CStr(EmpCodigo), EmpCodigo)

            ' Widens the range to whole calendar years: entries are summed from 1 January of
            ' Desde's year through 31 December of Hasta's year, whatever days were passed in.
            fecha = CDate("01/01/" & CDate(Desde).Year)
            fechahasta = CDate("31/12/" & CDate(Hasta).Year)

            '-----------------------------------------------------------------------------------
            'Temporal As String - Temporal total del Debe y el Haber de las Cuentas por Periodo

            Temporal = ""

            ' Shared T-SQL preamble prepended to both queries; the company code and both dates are
            ' written into it as literal text, and the account bounds are 13-character strings.
            Temporal = " DECLARE @TRANSPORTEDEBE DECIMAL(13,5), @TRANSPORTEHABER DECIMAL(13,5), " & _
              "  @TRANSPORTESALDODEBE DECIMAL(13,5), @DESDE DATETIME, @HASTA DATETIME, @TRANSPORTESALDOHABER DECIMAL(13,5), " & _
              " @CUENTADESDE VARCHAR(25), @CUENTAHASTA VARCHAR(25), @EMPRE  NUMERIC(9) " & _
              " SET @EMPRE " & vbTab & vbTab & "= " & EmpCodigo & _
              vbTab & vbTab & " SET @DESDE" & vbTab & vbTab & "= '" & fecha & "' " & _
              vbTab & vbTab & " SET @HASTA" & vbTab & vbTab & "= '" & fechahasta & "'" & _
              vbTab & vbTab & " SET @CUENTADESDE" & vbTab & "= '1000000000000'" & _
              vbTab & "     SET @CUENTAHASTA" & vbTab & "= '9000000000000'        "

            SQLInsert = ""
            ' The CASE pads an account number to 13 characters only for lengths 1, 3, 5, 7 and 10:
            ' "1" becomes "1000000000000", equal to the lower bound and so included, while a
            ' 2-digit "11" gets NULL, fails both comparisons and is left out.
            SQLInsert = Temporal & _
                              " /*Todas las cuentas asentables de mi Plan de Cuentas*/ " & _
                    " SELECT C.CODPLANCUENTA, C.NUMPLANCUENTA, RTRIM(C.DESPLANCUENTA) AS DESPLANCUENTA, C.NIVELCUENTA AS NIVEL,  " & _
                              "(SELECT CASE LEN(PPP.NUMPLANCUENTA) " & _
                              "WHEN 1 THEN CAST(PPP.NUMPLANCUENTA AS VARCHAR(18)) + '000000000000' " & _
                              "WHEN 3 THEN CAST(PPP.NUMPLANCUENTA AS VARCHAR(18)) + '0000000000' " & _
                              "WHEN 5 THEN CAST(PPP.NUMPLANCUENTA AS VARCHAR(18)) + '00000000' " & _
                              "WHEN 7 THEN CAST(PPP.NUMPLANCUENTA AS VARCHAR(18)) + '000000' " & _
                              "WHEN 10 THEN CAST(PPP.NUMPLANCUENTA AS VARCHAR(18)) + '000' END AS CUENTA " & _
                              "FROM PLANCUENTAS PPP " & _
                              "WHERE PPP.CODEMPRESA = @EMPRE " & _
                              "AND PPP.CODPLANCUENTA = C.CODPLANCUENTA) " & _
                              "AS  CUENTA " & _
                    " FROM PLANCUENTAS C" & _
                    " WHERE C.CODEMPRESA = @EMPRE " & _
                              "  AND (SELECT CASE LEN(P.NUMPLANCUENTA) " & _
                              "WHEN 1 THEN CAST(P.NUMPLANCUENTA AS VARCHAR(18)) + '000000000000' " & _
                              "WHEN 3 THEN CAST(P.NUMPLANCUENTA AS VARCHAR(18)) + '0000000000' " & _
                              "WHEN 5 THEN CAST(P.NUMPLANCUENTA AS VARCHAR(18)) + '00000000' " & _
                              "WHEN 7 THEN CAST(P.NUMPLANCUENTA AS VARCHAR(18)) + '000000' " & _
                              "WHEN 10 THEN CAST(P.NUMPLANCUENTA AS VARCHAR(18)) + '000' END AS CUENTA " & _
                              "FROM PLANCUENTAS P " & _
                              "WHERE P.CODEMPRESA = @EMPRE " & _
                              "AND P.CODPLANCUENTA = C.CODPLANCUENTA ) >= @CUENTADESDE " & _
                              "  AND (SELECT CASE LEN(P.NUMPLANCUENTA) " & _
                              "WHEN 1 THEN CAST(P.NUMPLANCUENTA AS VARCHAR(18)) + '000000000000' " & _
                              "WHEN 3 THEN CAST(P.NUMPLANCUENTA AS VARCHAR(18)) + '0000000000' " & _
                              "WHEN 5 THEN CAST(P.NUMPLANCUENTA AS VARCHAR(18)) + '00000000' " & _
                              "WHEN 7 THEN CAST(P.NUMPLANCUENTA AS VARCHAR(18)) + '000000' " & _
                              "WHEN 10 THEN CAST(P.NUMPLANCUENTA AS VARCHAR(18)) + '000' END AS CUENTA " & _
                              "FROM PLANCUENTAS P " & _
                              "WHERE P.CODEMPRESA = @EMPRE " & _
                              "AND P.CODPLANCUENTA = C.CODPLANCUENTA ) <= @CUENTAHASTA " & _
                    "  GROUP BY C.CODPLANCUENTA, C.NUMPLANCUENTA, C.DESPLANCUENTA, C.NIVELCUENTA " & _
                    " ORDER BY CUENTA " & _
                vbTab
            ' The reader stays open on cnn for the whole loop and is closed only in the Finally
            ' below.
            cmd = New SqlCommand(SQLInsert, cnn)
            dar = cmd.ExecuteReader()

            Try
                While dar.Read()

                    ' Field names are case-insensitive here, so "codplancuenta" matches the
                    ' CODPLANCUENTA column of the query.
                    VCodPlanCta = dar.Item("codplancuenta")
                    VNumPlanCta = dar.Item("numplancuenta")
                    VDesPlanCta = dar.Item("Desplancuenta")
                    SQLBSql = ""
                    ' Per-account query: only entries of the company within the widened year range
                    ' and with MARCACIERRE = 0 count, each amount scaled by COTIZACION1.
                    SQLBSql = Temporal & _
                                  "  /*Sumas de la Cuenta entre el Desde y el Hasta*/ " & _
                                  " SELECT D.CODDETASIENTO, A.NUMASIENTO, A.FECHAASIENTO,A.COTIZACION1," & _
                                    "A.COTIZACION2,A.CODMONEDA, RTRIM(D.COMENTARIO) AS COMENTARIO," & _
                                    "D.IMPORTED,D.IMPORTEH, (D.IMPORTED * A.COTIZACION1) AS IMPORTEDINF, (A.COTIZACION1 * D.IMPORTEH ) AS IMPORTEHINF " & _
                            " FROM DETASIENTO D, ASIENTOS A" & _
                            " WHERE A.CODEMPRESA = @EMPRE" & _
                            " AND A.CODASIENTO = D.CODASIENTO" & _
                            " AND D.CODPLANCUENTA = " & VCodPlanCta & "" & _
                            "  AND (A.FECHAASIENTO BETWEEN @DESDE AND @HASTA)" & _
                            " AND A.MARCACIERRE = 0  " & _
                            " ORDER BY A.NUMASIENTO, A.FECHAASIENTO, D.COMENTARIO" & _
                        " "

                    ' Runs on cnn3 so the outer reader on cnn can stay open; the reader is closed
                    ' before the next account is read.
                    cmd3 = New SqlCommand(SQLBSql, cnn3)
                    dar3 = cmd3.ExecuteReader
                    VTotalImporteD = 0
                    VTotalImporteH = 0
                    ' Totals are rounded to whole units after every row, not once at the end:
                    ' debits of 10.4 and 10.4 give 10, then 20.4 rounded to 20, where rounding the
                    ' sum 20.8 would give 21.
                    While dar3.Read
                        VTotalImporteD = VTotalImporteD + dar3.Item("IMPORTEDINF")
                        VTotalImporteH = VTotalImporteH + dar3.Item("IMPORTEHINF")
                        VTotalImporteD = Math.Round(CDbl(VTotalImporteD), 0)
                        VTotalImporteH = Math.Round(CDbl(VTotalImporteH), 0)

                    End While
                    dar3.Close()
                    resu = 0
                    result = 0
                    ' Re-reads the account number from the outer reader for the prefix tests
                    ' below.
                    numplancta = dar.Item("NUMPLANCUENTA")
                    Try
                        ' Prefixes are tested in a fixed order (Activo, Patrimonio, Pasivo,
                        ' Ingresos, Egresos, Resultado) and the first match jumps to Siguiente; an
                        ' account matching none leaves resu and result at zero and nothing is
                        ' inserted.
                        RepeticionCampoOrdenPlanCta = Val(numplancta.Substring(0, Len(VActivo)))
                        If RepeticionCampoOrdenPlanCta = Val(VActivo) Then
                            ' acti and ingre start at zero and are only ever assigned from each
                            ' other or zero, so this branch reduces to debit minus credit: debits
                            ' 500 and credits 200 give resu = 300.
                            acti = acti - ingre
                            resu = acti + VTotalImporteD - VTotalImporteH
                            ingre = 0
                            GoTo Siguiente
                        End If
                        RepeticionCampoOrdenPlanCta = Val(numplancta.Substring(0, Len(VPate)))
                        If RepeticionCampoOrdenPlanCta = Val(VPate) Then
                            ingre = ingre - acti
                            ' Credit-side groups take credit minus debit instead: debits 500 and
                            ' credits 200 give result = -300, and a nonzero negative value is
                            ' still stored.
                            result = ingre + VTotalImporteH - VTotalImporteD
                            acti = 0
                            GoTo Siguiente
                        End If

                        RepeticionCampoOrdenPlanCta = Val(numplancta.Substring(0, Len(VPasivo)))
                        If RepeticionCampoOrdenPlanCta = Val(VPasivo) Then
                            ingre = ingre - acti
                            result = ingre + VTotalImporteH - VTotalImporteD
                            acti = 0
                            GoTo Siguiente
                        End If

                        RepeticionCampoOrdenPlanCta = Val(numplancta.Substring(0, Len(VIngreso)))
                        If RepeticionCampoOrdenPlanCta = Val(VIngreso) Then
                            ingre = ingre - acti
                            result = ingre + VTotalImporteH - VTotalImporteD
                            acti = 0
                            GoTo Siguiente
                        End If
                        RepeticionCampoOrdenPlanCta = Val(numplancta.Substring(0, Len(VEgreso)))
                        If RepeticionCampoOrdenPlanCta = Val(VEgreso) Then
                            acti = acti - ingre
                            resu = acti + VTotalImporteD - VTotalImporteH
                            ingre = 0
                            GoTo Siguiente
                        End If

                        RepeticionCampoOrdenPlanCta = Val(numplancta.Substring(0, Len(VRea)))
                        If RepeticionCampoOrdenPlanCta = Val(VRea) Then
                            ingre = ingre - acti
                            result = ingre + VTotalImporteH - VTotalImporteD
                            acti = 0
                            GoTo Siguiente

                        End If
                    Catch ex As Exception

                    End Try

Siguiente:
                    ' Only nonzero amounts are stored, so an account with balanced or no entries
                    ' produces no row.
                    If Not resu = 0 Then
                        sql = ""
                        ' The new key is computed inside the same batch as the INSERT with UPDLOCK
                        ' and HOLDLOCK on the table, so two concurrent batches cannot both read
                        ' the same maximum before inserting.
                        sql = "DECLARE @CODIGO AS NUMERIC " & _
                            "SET @CODIGO = (SELECT ISNULL(MAX(CODFINANCIERO),0) + 1 FROM SALDOINICIALFINANCIERO WITH (UPDLOCK, HOLDLOCK)) " & _
                         "INSERT INTO SALDOINICIALFINANCIERO" & _
                            "(CODFINANCIERO, CODPLANCUENTA,CODUSUARIO, CODEMPRESA,INICIOPERIODO, FINPERIODO,  SALDOINICIAL, FECGRA) " & _
                            " VALUES ( @CODIGO, " & VCodPlanCta & ", " & CodUsuario & ", " & EmpCodigo & ", " & _
                            "@INICIOPERIODO , " & _
                            "@FINPERIODO ,  " & resu & ", GETDATE() )"
                        cmd2 = New SqlCommand(sql, cnn2)
                        ' The period columns get the Desde and Hasta text as passed in, not the
                        ' widened whole-year dates used for the sums.
                        cmd2.Parameters.AddWithValue("@INICIOPERIODO", Desde)
                        cmd2.Parameters.AddWithValue("@FINPERIODO", Hasta)
                        cmd2.ExecuteNonQuery()
                    End If

                    ' At most one of resu and result is nonzero for an account, since each matched
                    ' branch sets only one of them.
                    If Not result = 0 Then
                        sql = ""
                        sql = "DECLARE @CODIGO AS NUMERIC " & _
                            "SET @CODIGO = (SELECT ISNULL(MAX(CODFINANCIERO),0) + 1 FROM SALDOINICIALFINANCIERO WITH (UPDLOCK, HOLDLOCK)) " & _
                        "INSERT INTO SALDOINICIALFINANCIERO" & _
                            "(CODFINANCIERO, CODPLANCUENTA,CODUSUARIO, CODEMPRESA,INICIOPERIODO, FINPERIODO,  SALDOINICIAL, FECGRA) " & _
                            " VALUES ( @CODIGO, " & VCodPlanCta & ", " & CodUsuario & ", " & EmpCodigo & ", " & _
                            "@INICIOPERIODO , " & _
                            "@FINPERIODO ,  " & result & ", GETDATE() )"
                        cmd2 = New SqlCommand(sql, cnn2)
                        cmd2.Parameters.AddWithValue("@INICIOPERIODO", Desde)
                        cmd2.Parameters.AddWithValue("@FINPERIODO", Hasta)
                        cmd2.ExecuteNonQuery()

                    End If

                End While
            Catch ex As SqlException

                ' Only a SqlException is shown to the user and turned into False; other exception
                ' types pass through the outer Try, which has only a Finally.
                MsgBox(ex.ToString)

                Return 0

            Finally

                ' Closes the reader and all three connections on every path; baseConexion at this
                ' point is the last instance created, and it is used to close all three.
                dar.Close()
                cnn.Close()
                baseConexion.Cerrar(cnn)
                cnn2.Close()
                baseConexion.Cerrar(cnn2)
                cnn3.Close()
                baseConexion.Cerrar(cnn3)

            End Try
        Finally
            ' Closes again on the way out; closing an already closed SqlConnection has no effect,
            ' so this only matters when an exception skipped the inner Finally.
            cnn.Close()
            cnn2.Close()
            cnn3.Close()
        End Try

        ' Reached only when the loop finished without a SqlException.
        Return 1

    End Function

    ''' <summary>
    ''' Deletes every row whose period lies within the whole calendar years from Desde's year to
    ''' Hasta's year, in one transaction and without an audit entry.
    ''' </summary>
    Public Function EliminarDatosInicialesFinanaciero(ByVal fechaDesde As String, ByVal fechahasta As String) As Boolean

        '<Summary>
        'Elimina los saldos iniciales de los años del periodo indicado.
        '</Summary>

        cnn = New SqlConnection
        Dim serconeliminar As New BD.ABD
        cnn = serconeliminar.Abrir
        Dim cmdelim As SqlCommand = cnn.CreateCommand

        myTrans = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "EliminarSaldoFinanciero")
        cmdelim.Connection = cnn
        cmdelim.Transaction = myTrans
        Try
            sql = ""
            ' Bounds are built as day-first text from the years alone, so inputs from any day of
            ' those years give the same range.
            sql = "DELETE FROM SALDOINICIALFINANCIERO " & _
                  "WHERE INICIOPERIODO >= '01/01/" & Year(CDate(fechaDesde)) & "' " & _
                  "AND FINPERIODO <= '31/12/" & Year(CDate(fechahasta)) & "' "
            cmdelim.CommandText = sql
            cmdelim.ExecuteNonQuery()

            myTrans.Commit()

            Return 1
        Catch ex As Exception
            Try
                ' Uses the same transaction name and failure handling as Eliminar: either outcome
                ' of the rollback returns False.
                myTrans.Rollback("EliminarSaldoFinanciero")
            Catch ex2 As SqlException
                If Not myTrans.Connection Is Nothing Then
                    Return 0
                End If
            End Try
            Return 0
        Finally
            serconeliminar.Cerrar(cnn)
        End Try

    End Function

#End Region

End Class
