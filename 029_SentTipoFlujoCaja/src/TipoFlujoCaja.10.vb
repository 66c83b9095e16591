' Computes a company's month-by-month cash balances for one year and stores each as the opening
' balance of the following month. ProcesarSaldos opens a connection and a transaction. It reads
' the company's flow types together with the year's initial balance, then reads each type's
' calculated amounts per month into monthly inflow or outflow totals held in class fields. Those
' fields are reset at the start of every call. The monthly net amounts are then chained into a
' running balance from the initial balance, and months 1–11 are written to MES2–MES12 of
' FLUJOCAJAINICIAL in one UPDATE before committing.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports BD
Imports System.Data

Partial Public Class TipoFlujoCaja
    ''' <summary>
    ''' Monthly inflow totals for months 2 to 12, summed from flow types whose TIPOFLUJO is 1;
    ''' zeroed at the start of each ProcesarSaldos call so no earlier run carries over.
    ''' </summary>
    Private TOTALDISPONIBLE2 As Decimal
    Private TOTALDISPONIBLE3 As Decimal
    Private TOTALDISPONIBLE4 As Decimal
    Private TOTALDISPONIBLE5 As Decimal
    Private TOTALDISPONIBLE6 As Decimal
    Private TOTALDISPONIBLE7 As Decimal
    Private TOTALDISPONIBLE8 As Decimal
    Private TOTALDISPONIBLE9 As Decimal
    Private TOTALDISPONIBLE10 As Decimal
    Private TOTALDISPONIBLE11 As Decimal
    Private TOTALDISPONIBLE12 As Decimal
    ''' <summary>
    ''' Monthly outflow totals, fed by every flow type whose TIPOFLUJO is not 1, and zeroed the same
    ''' way.
    ''' </summary>
    Private TOTALSALIDAS2 As Decimal
    Private TOTALSALIDAS3 As Decimal
    Private TOTALSALIDAS4 As Decimal
    Private TOTALSALIDAS5 As Decimal
    Private TOTALSALIDAS6 As Decimal
    Private TOTALSALIDAS7 As Decimal
    Private TOTALSALIDAS8 As Decimal
    Private TOTALSALIDAS9 As Decimal
    Private TOTALSALIDAS10 As Decimal
    Private TOTALSALIDAS11 As Decimal
    Private TOTALSALIDAS12 As Decimal
    ''' <summary>
    ''' First hold each month's net (inflow minus outflow); after the reader loop they are
    ''' overwritten with that month's running closing balance.
    ''' </summary>
    Private SALDOMES2 As Decimal
    Private SALDOMES3 As Decimal
    Private SALDOMES4 As Decimal
    Private SALDOMES5 As Decimal
    Private SALDOMES6 As Decimal
    Private SALDOMES7 As Decimal
    Private SALDOMES8 As Decimal
    Private SALDOMES9 As Decimal
    Private SALDOMES10 As Decimal
    Private SALDOMES11 As Decimal
    Private SALDOMES12 As Decimal

    ''' <summary>
    ''' Running sum of the initial balance and the cumulative month balances; it is built after the
    ''' loop but is not passed to the UPDATE.
    ''' </summary>
    Private acumula As Decimal

    ''' <summary>
    ''' Returns True once the UPDATE commits; any exception outside the per-row handler shows its
    ''' message, rolls back and returns False. empCodigo filters the flow types, the initial-balance
    ''' row and the updated row.
    ''' </summary>
    Public Function ProcesarSaldos(ByVal ANIO As String, ByVal empCodigo As Long) As Boolean

        Dim valor As Decimal
        Dim tipoFlujodet As Integer
        Dim tipoflujo As String, dt As DataTable
        Dim mes As Integer
        Dim SALDOINICIAL As Decimal
        cnn = New SqlConnection
        Dim abd As New ABD
        ' The connection comes from ABD.Abrir and is handed back to ABD.Cerrar in the Finally
        ' block on every path.
        cnn = abd.Abrir

        Dim proc As SqlCommand = cnn.CreateCommand
        dt = New DataTable

        ' Every command in this method runs inside this one named ReadCommitted transaction, so
        ' the UPDATE is committed or rolled back under the same name.
        myTrans = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "ProcesarSaldos")
        proc.Connection = cnn
        proc.Transaction = myTrans

        Dim var As Integer = 1

        ' All totals start at zero because the reader loop only adds to them.
        TOTALDISPONIBLE1 = 0
        TOTALDISPONIBLE2 = 0
        TOTALDISPONIBLE3 = 0
        TOTALDISPONIBLE4 = 0
        TOTALDISPONIBLE5 = 0
        TOTALDISPONIBLE6 = 0
        TOTALDISPONIBLE7 = 0
        TOTALDISPONIBLE8 = 0
        TOTALDISPONIBLE9 = 0
        TOTALDISPONIBLE10 = 0
        TOTALDISPONIBLE11 = 0
        TOTALDISPONIBLE12 = 0

        TOTALSALIDAS1 = 0
        TOTALSALIDAS2 = 0
        TOTALSALIDAS3 = 0
        TOTALSALIDAS4 = 0
        TOTALSALIDAS5 = 0
        TOTALSALIDAS6 = 0
        TOTALSALIDAS7 = 0
        TOTALSALIDAS8 = 0
        TOTALSALIDAS9 = 0
        TOTALSALIDAS10 = 0
        TOTALSALIDAS11 = 0
        TOTALSALIDAS12 = 0

        SALDOMES1 = 0
        SALDOMES2 = 0
        SALDOMES3 = 0
        SALDOMES4 = 0
        SALDOMES5 = 0
        SALDOMES6 = 0
        SALDOMES7 = 0
        SALDOMES8 = 0
        SALDOMES9 = 0
        SALDOMES10 = 0
        SALDOMES11 = 0
        SALDOMES12 = 0

        sql = ""

        ' The subquery repeats SALDOINICIAL on every flow-type row; ISNULL at both levels yields 0
        ' when the company has no FLUJOCAJAINICIAL row for the year.
        sql = "  SELECT TF.ORDEN1, rtrim(ltrim(TF.DESTIPOFLUJO)) DESTIPOFLUJO, TF.CODTIPOFLUJO, TF.TIPOFLUJO AS TIPOFLUJO," & vbCrLf & _
                        "  isnull((SELECT ISNULL(SALDOINICIAL,0) AS SALDOINICIAL FROM FLUJOCAJAINICIAL WHERE ANIO = @ANIO and codempresa =  @CODEMPRESA),0) AS SALDOINICIAL " & vbCrLf & _
                        "  FROM  TIPOFLUJO TF where codempresa = @CODEMPRESA "

        ' These parameters stay on the command and are reused by the per-type query (@ANIO) and
        ' the final UPDATE (@ANIO and @CODEMPRESA).
        proc.Parameters.AddWithValue("@ANIO", ANIO)
        proc.Parameters.AddWithValue("@CODEMPRESA", empCodigo)

        'ejecutando la consulta
        proc.Connection = cnn
        proc.CommandText = sql
        ' A timeout of 0 lets the command wait without limit.
        proc.CommandTimeout = 0
        da = New SqlDataAdapter(proc)
        dt.Clear()
        da.Fill(dt)

        Try
            ' Only the first row's SALDOINICIAL is read, as every row carries the same value; with
            ' no flow types for the company, Rows(0) throws and the outer Catch returns False.
            SALDOINICIAL = dt.Rows(0)(("SALDOINICIAL"))
            ' Added once with a null value and only reassigned per flow type, so the shared
            ' command always carries a single @CODTIPOFLUJO.
            proc.Parameters.AddWithValue("@CODTIPOFLUJO", DBNull.Value)
            '----RECORRO LA CANTIDAD DE FILAS DEL DATATABLE---'
            For i As Integer = 0 To dt.Rows.Count - 1
                tipoFlujodet = CInt(dt.Rows(i)("TIPOFLUJO"))


                ' A flow type with TIPOFLUJO 1 is an inflow (var 1), any other an outflow (var 2).
                If tipoFlujodet = 1 Then
                    var = 1
                    tipoflujo = "TOTAL DISPONIBLE"
                Else
                    var = 2
                    tipoflujo = "TOTAL SALIDAS"
                End If

                sql = ""

                ' ORDEN2 is left-padded with zeros to five characters so text order follows
                ' numeric order; the sums below do not depend on row order. totalcalculado is
                ' rounded to whole units and a null MES becomes 0.
                sql = "SELECT REPLICATE('0',5-LEN(RTRIM(ORDEN2)))+LTRIM(RTRIM(ORDEN2)) AS ORDEN2, " & vbCrLf & _
                        "TFD.NUMTIPOFLUJODET, TFD.DESTIPOFLUJODET, TFD.TITULOINFORME, " & vbCrLf & _
                        "ISNULL(ROUND(TF.totalcalculado,0),0) AS totalcalculado , ISNULL(TF.MES, 0) AS MES, ISNULL(TF.ANIO,0) AS ANIO  " & vbCrLf & _
                        "FROM FLUJODEDATOS  TF " & vbCrLf & _
                        "INNER JOIN TIPOFLUJODET TFD ON TF.CODTIPOFLUJODET = TFD.CODTIPOFLUJODET " & vbCrLf & _
                        "WHERE TF.ANIO = @ANIO AND TFD.CODTIPOFLUJO =@CODTIPOFLUJO " & vbCrLf & _
                        "ORDER BY ORDEN2, MES, ANIO"

                proc.Parameters("@CODTIPOFLUJO").Value = dt.Rows(i)("CODTIPOFLUJO")
                proc.Connection = cnn
                proc.CommandText = sql

                Dim strValor As String

                dr = proc.ExecuteReader

                Do While dr.Read

                    ' A SqlException on one row is swallowed and reading continues; other
                    ' exceptions, such as a failed conversion, leave the loop for the outer Catch.
                    Try
                        ' The Decimal is held in a String and converted back with CDec at each
                        ' addition, which Option Strict Off allows.
                        strValor = CDec(dr("totalcalculado"))

                        ' A MES outside 1 to 12, including the 0 from a null month, matches no
                        ' Case and adds nothing. Example: an inflow row of 500 and an outflow row
                        ' of 200 for month 3 leave SALDOMES3 at 300.
                        Select Case CInt(dr("MES"))
                            Case 1
                                If var = 1 Then
                                    TOTALDISPONIBLE1 += CDec(strValor)
                                ElseIf var = 2 Then
                                    TOTALSALIDAS1 += CDec(strValor)
                                End If
                                ' The net is recomputed after each row, so it always matches the
                                ' month's current totals.
                                SALDOMES1 = TOTALDISPONIBLE1 - TOTALSALIDAS1
                            Case 2
                                If var = 1 Then
                                    TOTALDISPONIBLE2 += CDec(strValor)
                                ElseIf var = 2 Then
                                    TOTALSALIDAS2 += CDec(strValor)
                                End If
                                SALDOMES2 = TOTALDISPONIBLE2 - TOTALSALIDAS2
                            Case 3
                                If var = 1 Then
                                    TOTALDISPONIBLE3 += CDec(strValor)
                                ElseIf var = 2 Then
                                    TOTALSALIDAS3 += CDec(strValor)
                                End If
                                SALDOMES3 = TOTALDISPONIBLE3 - TOTALSALIDAS3
                            Case 4
                                If var = 1 Then
                                    TOTALDISPONIBLE4 += CDec(strValor)
                                ElseIf var = 2 Then
                                    TOTALSALIDAS4 += CDec(strValor)
                                End If
                                SALDOMES4 = TOTALDISPONIBLE4 - TOTALSALIDAS4
                            Case 5
                                If var = 1 Then
                                    TOTALDISPONIBLE5 += CDec(strValor)
                                ElseIf var = 2 Then
                                    TOTALSALIDAS5 += CDec(strValor)
                                End If
                                SALDOMES5 = TOTALDISPONIBLE5 - TOTALSALIDAS5
                            Case 6
                                If var = 1 Then
                                    TOTALDISPONIBLE6 += CDec(strValor)
                                ElseIf var = 2 Then
                                    TOTALSALIDAS6 += CDec(strValor)
                                End If
                                SALDOMES6 = TOTALDISPONIBLE6 - TOTALSALIDAS6
                            Case 7
                                If var = 1 Then
                                    TOTALDISPONIBLE7 += CDec(strValor)
                                ElseIf var = 2 Then
                                    TOTALSALIDAS7 += CDec(strValor)
                                End If
                                SALDOMES7 = TOTALDISPONIBLE7 - TOTALSALIDAS7
                            Case 8
                                If var = 1 Then
                                    TOTALDISPONIBLE8 += CDec(strValor)
                                ElseIf var = 2 Then
                                    TOTALSALIDAS8 += CDec(strValor)
                                End If
                                SALDOMES8 = TOTALDISPONIBLE8 - TOTALSALIDAS8
                            Case 9
                                If var = 1 Then
                                    TOTALDISPONIBLE9 += CDec(strValor)
                                ElseIf var = 2 Then
                                    TOTALSALIDAS9 += CDec(strValor)
                                End If
                                SALDOMES9 = TOTALDISPONIBLE9 - TOTALSALIDAS9
                            Case 10
                                If var = 1 Then
                                    TOTALDISPONIBLE10 += CDec(strValor)
                                ElseIf var = 2 Then
                                    TOTALSALIDAS10 += CDec(strValor)
                                End If
                                SALDOMES10 = TOTALDISPONIBLE10 - TOTALSALIDAS10
                            Case 11
                                If var = 1 Then
                                    TOTALDISPONIBLE11 += CDec(strValor)
                                ElseIf var = 2 Then
                                    TOTALSALIDAS11 += CDec(strValor)
                                End If
                                SALDOMES11 = TOTALDISPONIBLE11 - TOTALSALIDAS11
                            Case 12
                                If var = 1 Then
                                    TOTALDISPONIBLE12 += CDec(strValor)
                                ElseIf var = 2 Then
                                    TOTALSALIDAS12 += CDec(strValor)
                                End If
                                SALDOMES12 = TOTALDISPONIBLE12 - TOTALSALIDAS12
                        End Select
                    Catch ex As SqlException
                    Finally

                    End Try

                Loop
                ' The reader must be closed before the command runs again on this connection, for
                ' the next flow type or for the UPDATE.
                dr.Close()

            Next
            'TERMINA CICLO

            acumula = 0
            ' Month 1 adds the initial balance, and each later month adds the previous month's
            ' result. Example: initial 1000 with nets 300 and -300 gives SALDOMES1 = 1300 and
            ' SALDOMES2 = 1000.
            acumula = SALDOINICIAL
            ' Val turns the sum into a Double before CDec brings it back to Decimal.
            SALDOMES1 = CDec(Val(SALDOMES1 + acumula))
            acumula += SALDOMES1
            SALDOMES2 = CDec(Val(SALDOMES2 + SALDOMES1))
            acumula = acumula + SALDOMES2
            SALDOMES3 = CDec(Val(SALDOMES3 + SALDOMES2))
            acumula = acumula + SALDOMES3
            SALDOMES4 = CDec(Val(SALDOMES4 + SALDOMES3))
            acumula += SALDOMES4
            SALDOMES5 = CDec(Val(SALDOMES5 + SALDOMES4))
            acumula += SALDOMES5
            SALDOMES6 = CDec(Val(SALDOMES6 + SALDOMES5))
            acumula += SALDOMES6
            SALDOMES7 = CDec(Val(SALDOMES7 + SALDOMES6))
            acumula += SALDOMES7
            SALDOMES8 = CDec(Val(SALDOMES8 + SALDOMES7))
            acumula += SALDOMES8
            SALDOMES9 = CDec(Val(SALDOMES9 + SALDOMES8))
            acumula += SALDOMES9
            SALDOMES10 = CDec(Val(SALDOMES10 + SALDOMES9))
            acumula += SALDOMES10
            ' The chain stops at month 11 because only months 1–11 are written; SALDOMES12 keeps
            ' its net value.
            SALDOMES11 = CDec(Val(SALDOMES11 + SALDOMES10))

            sql = ""

            ' Each MESn column receives the closing balance of month n-1, which is the opening
            ' balance of month n; MES1 is not set here.
            sql = " UPDATE FLUJOCAJAINICIAL SET MES2 = @MES2,  MES3 = @MES3,  MES4 = @MES4,  MES5 = @MES5,  MES6 = @MES6,  MES7 = @MES7,  MES8 = @MES8,  MES9 = @MES9,  MES10 = @MES10,  MES11 = @MES11,  MES12 = @MES12  " & _
                  " WHERE ANIO = @ANIO and codempresa =  @CODEMPRESA"

            proc.Parameters.AddWithValue("@MES2", SALDOMES1)
            proc.Parameters.AddWithValue("@MES3", SALDOMES2)
            proc.Parameters.AddWithValue("@MES4", SALDOMES3)
            proc.Parameters.AddWithValue("@MES5", SALDOMES4)
            proc.Parameters.AddWithValue("@MES6", SALDOMES5)
            proc.Parameters.AddWithValue("@MES7", SALDOMES6)
            proc.Parameters.AddWithValue("@MES8", SALDOMES7)
            proc.Parameters.AddWithValue("@MES9", SALDOMES8)
            proc.Parameters.AddWithValue("@MES10", SALDOMES9)
            proc.Parameters.AddWithValue("@MES11", SALDOMES10)
            proc.Parameters.AddWithValue("@MES12", SALDOMES11)

            proc.CommandText = sql

            proc.ExecuteNonQuery()
            ' Commit is reached only after the UPDATE runs without throwing.
            myTrans.Commit()

            Return True

        Catch ex As Exception
            MsgBox(ex.Message)
            Try
                ' The rollback uses the name given to BeginTransaction.
                myTrans.Rollback("ProcesarSaldos")
            Catch ex2 As SqlException
                ' If the rollback itself fails, the method still returns False whether or not the
                ' transaction kept its connection.
                If Not myTrans.Connection Is Nothing Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ' Runs on success and failure alike, returning the connection through ABD and clearing
            ' the field.
            abd.Cerrar(cnn)
            cnn = Nothing
        End Try

    End Function



End Class
