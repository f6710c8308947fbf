Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ServiceModel
Imports System.Configuration
Imports Npgsql

Imports ServicioAlumnos.VarGlobales
''' <summary>
''' Each operation implements one IAlumno contract method for library patrons: loan history, open
''' loans, debts and fines, the school list, self-registration, renewal, credential checks and
''' reservation cancelling. Every operation except ABCSIS_Version first passes the same license and
''' edition gate. It then opens a fresh PostgreSQL connection from the PostgreSQLProvider connection
''' string inside a Using block, so the connection is disposed on every Return and Throw. Renovar
''' calls ValidaUsuario2 and CancelarLaReservacion calls ValidaUsuario, and those inner calls open
''' their own connections and repeat the gate.
''' </summary>
Public Class Alumno
    Implements IAlumno

    ''' <summary>
    ''' Returns the account's returned loans whose return timestamp falls between FInicio and FFin,
    ''' oldest return first, and returns Nothing rather than an empty array when no row matches.
    ''' </summary>
    Public Function PHistoricos(NoCta As String, FInicio As String, FFin As String) As RegistroABCSISpHistoricos() Implements IAlumno.PHistoricos

        ' The gate needs the local license check to yield 1 and the shared edition value to be
        ' exactly "PROFESIONAL". Any other combination goes to the Else branch and throws a
        ' FaultException carrying an ABCSISFault. VB's And does not short-circuit, so
        ' ValidarLicenciaLocal runs even when the edition test alone would fail.
        If (ValidarLicenciaLocal() = 1 And VersionSIABUC9 = "PROFESIONAL") Then
            Dim RegistrosADevolver As New List(Of RegistroABCSISpHistoricos)
            Using conn As New NpgsqlConnection(ConfigurationManager.ConnectionStrings("PostgreSQLProvider").ConnectionString)

                ' ErrAux works as a marker: 4545 means a required parameter was missing and 0
                ' means any other failure. The Catch block reads it to choose the fault reason and
                ' also sends it as the fault code.
                Dim ErrAux As Integer = 0
                Dim MsgError As String
                Try
                    Dim sSQL As String
                    Dim readerW As Npgsql.NpgsqlDataReader
                    Dim RV As RegistroABCSISpHistoricos
                    ' All three parameters are required; Nothing and "" are both rejected, while
                    ' whitespace-only text passes this test.
                    If String.IsNullOrEmpty(NoCta) Or
                    String.IsNullOrEmpty(FInicio) Or
                    String.IsNullOrEmpty(FFin) Then
                        Dim falla As New ABCSISFault
                        ErrAux = 4545
                        ' This fault is thrown inside the Try, so the Catch below intercepts it
                        ' and rethrows a new fault whose reason is the missing-parameter text,
                        ' because ErrAux was set just before.
                        Throw New FaultException(Of ABCSISFault)(falla)
                    End If


                    ' Only the account number is trimmed. The two date strings go through as
                    ' given, so they must be text PostgreSQL accepts in the CAST to timestamp
                    ' inside the query; otherwise execution fails and surfaces through the Catch
                    ' as a fault.
                    NoCta = SQL_Sin_Apostrofe(NoCta.Trim)
                    FInicio = SQL_Sin_Apostrofe(FInicio)
                    FFin = SQL_Sin_Apostrofe(FFin)

                    ' The inner joins through usuarios, grupos, escuelas and bibliotecas list a
                    ' return only when its account has a user row whose group, school and library
                    ' rows all exist. BETWEEN is inclusive at both ends, so a return stamped
                    ' exactly at FFin is included. Only the material name is read from the joined
                    ' tables.
                    sSQL = "SELECT DEVOLUCIONES.no_adqui, DEVOLUCIONES.titulo, DEVOLUCIONES.clasificacion, " _
                        & "DEVOLUCIONES.f_prestamo, DEVOLUCIONES.f_entrega, DEVOLUCIONES.f_devolucion, DEVOLUCIONES.tipo_prestamo, " _
                        & "DEVOLUCIONES.renovaciones, MATERIALES.nombre AS material " _
                        & "FROM ((((prestamo.devoluciones AS DEVOLUCIONES INNER JOIN catalogos.tiposmateriales AS MATERIALES " _
                        & "ON DEVOLUCIONES.tipo_material = MATERIALES.idtipomaterial) INNER JOIN catalogos.usuarios AS USUARIOS " _
                        & "ON DEVOLUCIONES.no_cuenta = USUARIOS.no_cuenta) INNER JOIN catalogos.grupos AS GRUPOS " _
                        & "ON USUARIOS.no_grupo = GRUPOS.no_grupo) INNER JOIN catalogos.escuelas AS ESCUELAS " _
                        & "ON USUARIOS.idescuela = ESCUELAS.idescuela) INNER JOIN catalogos.bibliotecas AS BIBLIOTECAS ON ESCUELAS.idbiblioteca = BIBLIOTECAS.idbiblioteca " _
                        & "WHERE DEVOLUCIONES.f_devolucion BETWEEN CAST(@finicio AS timestamp) AND CAST(@ffin AS timestamp)" _
                        & " AND DEVOLUCIONES.no_cuenta = @nocta ORDER BY DEVOLUCIONES.f_devolucion"

                    ' The connection opens only after validation, so a call with a missing
                    ' parameter never reaches the database.
                    conn.Open()
                    Dim command As Npgsql.NpgsqlCommand
                    command = New Npgsql.NpgsqlCommand(sSQL, conn)
                    command.Parameters.AddWithValue("@finicio", FInicio)
                    command.Parameters.AddWithValue("@ffin", FFin)
                    command.Parameters.AddWithValue("@nocta", NoCta)
                    ' All three values travel as Npgsql parameters rather than being pasted into
                    ' the SQL text.
                    readerW = command.ExecuteReader()
                    ' An empty result returns Nothing instead of an empty array, so callers must
                    ' test for Nothing.
                    If readerW.HasRows Then
                        While readerW.Read
                            RV = New RegistroABCSISpHistoricos
                            With RV
                                ' Reemplazamos si la Fecha de Devolución es Null por "" , de lo contrario por el valor Real : 24/05/2010
                                .Clasificacion = IIf(IsDBNull(readerW.Item("clasificacion")), "", readerW.Item("clasificacion").ToString.Trim)
                                ' IIf evaluates both branches, but ToString on DBNull yields an
                                ' empty string, so the right-hand side does not fail on NULL
                                ' columns; the IsDBNull test decides which result is kept. Dates
                                ' come back in the server's default DateTime text rendering, not
                                ' in a fixed format.
                                .FDevolucion = IIf(IsDBNull(readerW.Item("f_devolucion")), "", readerW.Item("f_devolucion").ToString.Trim)
                                .FPrestamo = IIf(IsDBNull(readerW.Item("f_prestamo")), "", readerW.Item("f_prestamo").ToString.Trim)
                                .NumAdqui = IIf(IsDBNull(readerW.Item("no_adqui")), "", readerW.Item("no_adqui").ToString.Trim)
                                ' A NULL renewal count becomes 0; otherwise the trimmed text is
                                ' converted implicitly to the Renovaciones field's type on
                                ' assignment.
                                .Renovaciones = IIf(IsDBNull(readerW.Item("renovaciones")), 0, readerW.Item("renovaciones").ToString.Trim)
                                .TipoMaterial = IIf(IsDBNull(readerW.Item("material")), "", readerW.Item("material").ToString.Trim)
                                .TipoPrestamo = IIf(IsDBNull(readerW.Item("tipo_prestamo")), "", readerW.Item("tipo_prestamo").ToString.Trim)
                                .Titulo = IIf(IsDBNull(readerW.Item("titulo")), "", readerW.Item("titulo").ToString.Trim)


                            End With
                            RegistrosADevolver.Add(RV)
                        End While
                        Return RegistrosADevolver.ToArray
                    Else
                        Return Nothing
                    End If
                Catch ex As Exception
                    ' Every exception lands here, including the missing-parameter fault thrown
                    ' above, and is replaced by a fresh FaultException. Err.Description holds the
                    ' caught exception's message, and TipoProblema carries ex.ToString, which
                    ' includes the exception type and stack trace. ErrAux becomes the fault code
                    ' text, "4545" or "0".
                    Dim ve As New ABCSISFault
                    If ErrAux = 4545 Then
                        MsgError = "Faltan valores en los parámetros de la operación PHistoricos"
                    Else
                        MsgError = Err.Description
                    End If
                    ve.Operacion = "Operación PHistoricos"
                    ve.TipoProblema = ex.ToString
                    Throw New FaultException(Of ABCSISFault)(ve, New FaultReason(MsgError), New FaultCode(ErrAux))
                End Try
            End Using

        Else
            ' On a license or edition failure no connection is created, and the client receives a
            ' fault with a fixed reason text.
            Dim ve As New ABCSISFault
            ve.Operacion = "Operación PHistoricos"
            ve.TipoProblema = "Esta version de siabuc no tiene permiso de usar este web service"
            Throw New FaultException(Of ABCSISFault)(ve, "Esta funcionalidad no se encuentra disponible para esta versión de SIABUC.")
        End If

    End Function

    ''' <summary>
    ''' Lists the account's loans still open in prestamo.prestamos, with no date filter, together
    ''' with the library id reached through the user's school. Rows come in whatever order the
    ''' database returns because there is no ORDER BY. An account with no open loans yields Nothing.
    ''' </summary>
    Public Function PPendientes(NoCta As String) As RegistroABCSISpPendientes() Implements IAlumno.PPendientes

        If (ValidarLicenciaLocal() = 1 And VersionSIABUC9 = "PROFESIONAL") Then
            Dim RegistrosADevolver As New List(Of RegistroABCSISpPendientes)
            Using conn As New NpgsqlConnection(ConfigurationManager.ConnectionStrings("PostgreSQLProvider").ConnectionString)

                Dim ErrAux As Integer = 0
                Dim MsgError As String
                Try
                    Dim sSQL As String
                    Dim readerW As Npgsql.NpgsqlDataReader
                    Dim RV As RegistroABCSISpPendientes
                    If String.IsNullOrEmpty(NoCta) Then
                        Dim falla As New ABCSISFault
                        ErrAux = 4545
                        Throw New FaultException(Of ABCSISFault)(falla)
                    End If
                    ' Here the connection opens before NoCta is cleaned, unlike PHistoricos; the
                    ' order only affects when a connection failure is reported.
                    conn.Open()
                    NoCta = SQL_Sin_Apostrofe(NoCta.Trim)
                    ' As in PHistoricos, the inner joins drop loans whose account lacks a matching
                    ' user, group, school or library row. MATERIALES is joined only to require a
                    ' valid material type, and none of its columns are read.
                    sSQL = "SELECT BIBLIOTECAS.idbiblioteca, PRESTA.no_adqui, PRESTA.titulo, PRESTA.clasificacion, " _
                        & "PRESTA.f_prestamo, PRESTA.f_entrega, PRESTA.renovaciones, PRESTA.tipo_prestamo " _
                        & "FROM (((prestamo.prestamos AS PRESTA INNER JOIN catalogos.tiposmateriales AS MATERIALES " _
                        & "ON PRESTA.tipo_material = MATERIALES.idtipomaterial) " _
                        & "INNER JOIN catalogos.usuarios AS USUARIOS ON PRESTA.no_cuenta = USUARIOS.no_cuenta) " _
                        & "INNER JOIN catalogos.grupos AS GRUPOS ON USUARIOS.no_grupo = GRUPOS.no_grupo) " _
                        & "INNER JOIN catalogos.escuelas AS ESCUELAS ON USUARIOS.idescuela = ESCUELAS.idescuela " _
                        & "INNER JOIN catalogos.bibliotecas AS BIBLIOTECAS ON ESCUELAS.idbiblioteca = BIBLIOTECAS.idbiblioteca " _
                        & "WHERE PRESTA.no_cuenta = @nocta"

                    Dim command As Npgsql.NpgsqlCommand
                    command = New Npgsql.NpgsqlCommand(sSQL, conn)
                    command.Parameters.AddWithValue("@nocta", NoCta)
                    readerW = command.ExecuteReader()
                    If readerW.HasRows Then
                        While readerW.Read
                            RV = New RegistroABCSISpPendientes
                            With RV
                                ' A NULL library id becomes 0; otherwise the trimmed text is
                                ' converted implicitly to the idbiblio field's type.
                                .idbiblio = IIf(IsDBNull(readerW.Item("idbiblioteca")), 0, readerW.Item("idbiblioteca").ToString.Trim)
                                .Clasificacion = IIf(IsDBNull(readerW.Item("clasificacion")), "", readerW.Item("clasificacion").ToString.Trim)
                                ' FEntrega is the due date of the open loan. Like the other dates
                                ' it is the server's default text rendering of the value, or ""
                                ' when the column is NULL.
                                .FEntrega = IIf(IsDBNull(readerW.Item("f_entrega")), "", readerW.Item("f_entrega").ToString.Trim)
                                .FPrestamo = IIf(IsDBNull(readerW.Item("f_prestamo")), "", readerW.Item("f_prestamo").ToString.Trim)
                                .NumAdqui = IIf(IsDBNull(readerW.Item("no_adqui")), "", readerW.Item("no_adqui").ToString.Trim)
                                .Renovaciones = IIf(IsDBNull(readerW.Item("renovaciones")), 0, readerW.Item("renovaciones").ToString.Trim)
                                .TipoPrestamo = IIf(IsDBNull(readerW.Item("tipo_prestamo")), "", readerW.Item("tipo_prestamo").ToString.Trim)
                                .Titulo = IIf(IsDBNull(readerW.Item("titulo")), "", readerW.Item("titulo").ToString.Trim)
                            End With
                            RegistrosADevolver.Add(RV)
                        End While
                        Return RegistrosADevolver.ToArray
                    Else
                        Return Nothing
                    End If
                Catch ex As Exception
                    Dim ve As New ABCSISFault
                    If ErrAux = 4545 Then
                        MsgError = "Faltan valores en los parámetros de la operación PPendientes"
                    Else
                        MsgError = Err.Description
                    End If
                    ve.Operacion = "Operación PPendientes"
                    ve.TipoProblema = ex.ToString
                    Throw New FaultException(Of ABCSISFault)(ve, New FaultReason(MsgError), New FaultCode(ErrAux))
                End Try
            End Using
        Else
            Dim ve As New ABCSISFault
            ve.Operacion = "Operación PHistoricos"
            ve.TipoProblema = "Esta version de siabuc no tiene permiso de usar este web service"
            Throw New FaultException(Of ABCSISFault)(ve, "Esta funcionalidad no se encuentra disponible para esta versión de SIABUC.")
        End If
    End Function

    ''' <summary>
    ''' Summarises an account's debt with three counts on one connection. multas adds closed block
    ''' records to overdue loans, prestamospasados counts overdue loans alone, and prestamosactivos
    ''' counts loans not yet due. For example, 2 block rows with f_devolucion set, 3 loans due
    ''' before the server date and 1 due later give multas 5, prestamospasados 3 and
    ''' prestamosactivos 1.
    ''' </summary>
    Public Function VAdeudo(NoCta As String) As RegistroABCSISAdeudo Implements IAlumno.VAdeudo
        If (ValidarLicenciaLocal() = 1 And VersionSIABUC9 = "PROFESIONAL") Then
            Using conn As New NpgsqlConnection(ConfigurationManager.ConnectionStrings("PostgreSQLProvider").ConnectionString)
                Dim ErrAux As Integer = 0
                Dim MsgError As String
                Try
                    Dim sSQL As String
                    Dim readerW As Npgsql.NpgsqlDataReader
                    Dim RV As RegistroABCSISAdeudo
                    If String.IsNullOrEmpty(NoCta) Then
                        Dim falla As New ABCSISFault
                        ErrAux = 4545
                        Throw New FaultException(Of ABCSISFault)(falla)
                    End If
                    conn.Open()
                    NoCta = SQL_Sin_Apostrofe(NoCta.Trim)
                    ' count(*) always returns one row per branch, and UNION ALL keeps both counts
                    ' even when they are equal, so the outer sum always yields exactly one row;
                    ' that is why the reader is read once without checking HasRows. The server
                    ' date from ObtenerFechaServer is spliced into the text as a quoted literal,
                    ' while the account number goes in as a parameter.
                    sSQL = "select sum(uni.multas) as multas from (SELECT count(*) AS multas " _
                        & "FROM prestamo.bloqueos WHERE bloqueos.f_devolucion NOTNULL AND bloqueos.no_cuenta = @nocta union all " _
                        & "SELECT count(*) as multas  FROM prestamo.prestamos   WHERE  ( prestamos.no_cuenta=@nocta " _
                        & "AND prestamos.f_entrega<'" & ObtenerFechaServer(conn) & "'))as uni "
                    Dim command As Npgsql.NpgsqlCommand
                    command = New Npgsql.NpgsqlCommand(sSQL, conn)
                    command.Parameters.AddWithValue("@nocta", NoCta)
                    readerW = command.ExecuteReader()
                    readerW.Read()
                    RV = New RegistroABCSISAdeudo
                    ' Summing count values gives a numeric result rather than an integer, and the
                    ' assignment converts it implicitly to the field's type.
                    RV.multas = readerW.Item("multas")
                    ' The reader is closed before the next query because a connection serves only
                    ' one open reader at a time, and the next statement also passes conn to
                    ' ObtenerFechaServer.
                    readerW.Close()
                    ' This is the second branch of the first query on its own, so its count equals
                    ' multas minus the closed-block count.
                    sSQL = "select sum(uni.multas) as multas from ( " _
                        & "SELECT count(*) as multas  FROM prestamo.prestamos   WHERE  ( prestamos.no_cuenta=@nocta " _
                        & "AND prestamos.f_entrega<'" & ObtenerFechaServer(conn) & "'))as uni "
                    command = New Npgsql.NpgsqlCommand(sSQL, conn)
                    command.Parameters.AddWithValue("@nocta", NoCta)
                    readerW = command.ExecuteReader()
                    readerW.Read()
                    RV.prestamospasados = readerW.Item("multas")
                    readerW.Close()
                    ' The >= operator makes this the complement of the previous query: for a given
                    ' server date, each open loan of the account falls into exactly one of
                    ' prestamospasados or prestamosactivos.
                    sSQL = "select sum(uni.multas) as multas from ( " _
                        & "SELECT count(*) as multas  FROM prestamo.prestamos   WHERE  ( prestamos.no_cuenta=@nocta " _
                        & "AND prestamos.f_entrega>='" & ObtenerFechaServer(conn) & "'))as uni "
                    command = New Npgsql.NpgsqlCommand(sSQL, conn)
                    command.Parameters.AddWithValue("@nocta", NoCta)
                    readerW = command.ExecuteReader()

                    readerW.Read()
                    RV.prestamosactivos = readerW.Item("multas")
                    ' The third reader is still open at Return; disposing the connection at the
                    ' end of the Using block releases it.
                    Return RV
                Catch ex As Exception
                    Dim ve As New ABCSISFault
                    If ErrAux = 4545 Then
                        MsgError = "Faltan valores en los parámetros de la operación VAdeudo"
                    Else
                        MsgError = Err.Description
                    End If
                    ve.Operacion = "Operación VAdeudo"
                    ve.TipoProblema = ex.ToString
                    Throw New FaultException(Of ABCSISFault)(ve, New FaultReason(MsgError), New FaultCode(ErrAux))
                End Try
            End Using
        Else
            Dim ve As New ABCSISFault
            ve.Operacion = "Operación PHistoricos"
            ve.TipoProblema = "Esta version de siabuc no tiene permiso de usar este web service"
            Throw New FaultException(Of ABCSISFault)(ve, "Esta funcionalidad no se encuentra disponible para esta versión de SIABUC.")
        End If
    End Function

    ''' <summary>
    ''' Builds one list of fine records from two sources. The first is recorded block rows that have
    ''' a return date, with their stored amount. The second is one computed record per overdue loan,
    ''' priced at the per-day fine times the days CalcularDiasMultados counts as fined. Returns
    ''' Nothing when both sources are empty.
    ''' </summary>
    Public Function VMulta(NoCta As String) As RegistroABCSISMulta() Implements IAlumno.VMulta
        If (ValidarLicenciaLocal() = 1 And VersionSIABUC9 = "PROFESIONAL") Then
            Dim RegistrosADevolver As New List(Of RegistroABCSISMulta)
            Using conn As New NpgsqlConnection(ConfigurationManager.ConnectionStrings("PostgreSQLProvider").ConnectionString)

                Dim ErrAux As Integer = 0
                Dim MsgError As String
                Try
                    Dim sSQL As String
                    Dim readerW As Npgsql.NpgsqlDataReader
                    Dim RV As RegistroABCSISMulta
                    If String.IsNullOrEmpty(NoCta) Then
                        Dim falla As New ABCSISFault
                        ErrAux = 4545
                        Throw New FaultException(Of ABCSISFault)(falla)
                    End If
                    conn.Open()
                    NoCta = SQL_Sin_Apostrofe(NoCta.Trim)
                    ' Only block rows with a return date are listed, which matches the first count
                    ' in VAdeudo.
                    sSQL = "SELECT bloqueos.observaciones, bloqueos.f_bloqueo, bloqueos.monto FROM prestamo.bloqueos AS bloqueos WHERE bloqueos.f_devolucion NOTNULL AND bloqueos.no_cuenta = @nocta "

                    Dim command As Npgsql.NpgsqlCommand
                    command = New Npgsql.NpgsqlCommand(sSQL, conn)
                    command.Parameters.AddWithValue("@nocta", NoCta)
                    readerW = command.ExecuteReader()
                    If readerW.HasRows Then
                        While readerW.Read
                            RV = New RegistroABCSISMulta
                            With RV
                                ' A NULL block date becomes a default DateTime. Otherwise the
                                ' trimmed text is converted implicitly back to the FechaBloqueo
                                ' field's type, so it must parse as a date under the server
                                ' culture.
                                .FechaBloqueo = IIf(IsDBNull(readerW.Item("f_bloqueo")), New DateTime, readerW.Item("f_bloqueo").ToString.Trim)
                                ' A NULL amount becomes 0, and other amounts are converted from
                                ' their text form.
                                .Monto = IIf(IsDBNull(readerW.Item("monto")), 0, readerW.Item("monto").ToString.Trim)
                                .Observacion = IIf(IsDBNull(readerW.Item("observaciones")), "", readerW.Item("observaciones").ToString.Trim)
                            End With
                            RegistrosADevolver.Add(RV)
                        End While
                    End If
                    Dim StrAdeudo As List(Of String)
                    Dim fentrega As List(Of String)
                    Dim fentregaDias As List(Of Integer)
                    ' These three arrays are parallel: StrAdeudoFE holds acquisition numbers,
                    ' StrAdeudoF due dates as yyyy-MM-dd and StrAdeudoD day differences, all
                    ' indexed by the same overdue loan.
                    Dim StrAdeudoFE As String()
                    Dim StrAdeudoF As String()
                    Dim StrAdeudoD As Integer()
                    StrAdeudo = New List(Of String)
                    fentrega = New List(Of String)
                    fentregaDias = New List(Of Integer)
                    ' The reader from the block query is still open whether or not it returned
                    ' rows, because HasRows does not close it; it must be closed before the next
                    ' command runs on the same connection.
                    If Not readerW.IsClosed Then readerW.Close()
                    ' diferencia is the whole number of days between the server date and the due
                    ' date, plus one. If the server date is a midnight value on day D and
                    ' f_entrega is day D-5 at 23:59:59, the interval is 4 days 00:00:01, extract
                    ' gives 4, and diferencia is 5. Only loans due strictly before the server date
                    ' are selected.
                    sSQL = "select no_adqui,f_entrega, (extract(days from (timestamp '" & ObtenerFechaServer(conn) & "' -  f_entrega))+1) as diferencia from prestamo.prestamos where no_cuenta=@nocta and f_entrega<'" & ObtenerFechaServer(conn) & "'"
                    command = New Npgsql.NpgsqlCommand(sSQL, conn)
                    command.Parameters.AddWithValue("@nocta", NoCta)
                    readerW = command.ExecuteReader()
                    If readerW.HasRows Then
                        While readerW.Read
                            ' Due dates are reduced to yyyy-MM-dd text, and the three lists are
                            ' filled in step, so index i in each refers to the same loan.
                            fentrega.Add(CDate(readerW.Item("f_entrega")).ToString("yyyy-MM-dd"))
                            StrAdeudo.Add(readerW.Item("no_adqui").ToString.Trim)
                            fentregaDias.Add(CInt(readerW.Item("diferencia").ToString))
                        End While
                        If Not readerW.IsClosed Then readerW.Close()
                        StrAdeudoFE = StrAdeudo.ToArray
                        StrAdeudoF = fentrega.ToArray
                        StrAdeudoD = fentregaDias.ToArray
                        'Definimos los días feriados 
                        Fijos_Sabados = ""
                        Fijos_Domingos = ""
                        ' Fijos_Sabados and Fijos_Domingos are module-level values shared with
                        ' other operations. They are blanked above and are expected to be refilled
                        ' here from the connection. The CBool calls further down need them to hold
                        ' Boolean-convertible text, because CBool of "" raises an
                        ' InvalidCastException.
                        ObtenerFinesDSemana(conn)
                        Dim ContAdeudoArt As Integer
                        ' One fine record is made per overdue loan, with bounds taken from the
                        ' number of acquisition numbers collected. If no overdue loan was found,
                        ' this whole block is skipped because HasRows was false.
                        For ContAdeudoArt = 0 To StrAdeudoFE.GetLength(0) - 1
                            Dim DiasMultados As Integer
                            Dim CostoMultas As Integer

                            Dim RVad As New RegistroABCSISMulta
                            If Not readerW.IsClosed Then readerW.Close()
                            ' The reader is closed first because CalcularDiasMultados receives the
                            ' same connection. It gets the due date, the raw day difference and
                            ' the two weekend flags, and returns the number of days to charge.
                            DiasMultados = CalcularDiasMultados(Replace(StrAdeudoF(ContAdeudoArt), "pm", ""), StrAdeudoD(ContAdeudoArt), CBool(Fijos_Sabados), CBool(Fijos_Domingos), conn)
                            ' The group's daily fine is looked up again on every pass. The result
                            ' does not depend on the loop index, so each overdue loan starts from
                            ' the same rate.
                            sSQL = "SELECT monto_multa FROM catalogos.grupos, catalogos.usuarios WHERE grupos.no_grupo = usuarios.no_grupo AND usuarios.no_cuenta = @nocta"
                            command = New Npgsql.NpgsqlCommand(sSQL, conn)
                            command.Parameters.AddWithValue("@nocta", NoCta)
                            If Not readerW.IsClosed Then readerW.Close()
                            readerW = command.ExecuteReader()
                            readerW.Read()
                            ' If the account has no user-and-group row, Read finds nothing and
                            ' Item throws; the error reaches the Catch and the whole call ends in
                            ' a fault.
                            CostoMultas = CInt(readerW.Item("monto_multa").ToString.Trim)
                            ' A restriction tied to this acquisition number overrides the group
                            ' rate. With a group rate of 5 and 3 fined days the amount is 15; if
                            ' the item has a restriction with multa 10, it becomes 30. When
                            ' several restriction rows match, only the first one read is used.
                            sSQL = "select multa from catalogos.restricciones, catalogos.ctrl_restricciones where restricciones.id_restriccion=ctrl_restricciones.id_restriccion and ctrl_restricciones.no_adqui=@noadq"
                            command = New Npgsql.NpgsqlCommand(sSQL, conn)
                            command.Parameters.AddWithValue("@noadq", StrAdeudoFE(ContAdeudoArt))
                            If Not readerW.IsClosed Then readerW.Close()
                            readerW = command.ExecuteReader()
                            If readerW.HasRows Then    ' hay restriccion 
                                readerW.Read()
                                CostoMultas = CInt(readerW.Item("multa").ToString.Trim)
                            End If
                            With RVad
                                ' FechaBloqueo holds the loan's due date here rather than a block
                                ' date, so both kinds of record share one shape.
                                .FechaBloqueo = Replace(StrAdeudoF(ContAdeudoArt), "pm", "")
                                .Monto = CostoMultas * DiasMultados
                                .Observacion = "Libro no entregado: " & StrAdeudoFE(ContAdeudoArt)
                            End With
                            RegistrosADevolver.Add(RVad)
                        Next
                    End If
                    ' Nothing is returned instead of an empty array when the account has neither
                    ' block rows nor overdue loans.
                    If RegistrosADevolver.Count > 0 Then
                        Return RegistrosADevolver.ToArray
                    Else
                        Return Nothing
                    End If
                Catch ex As Exception
                    Dim ve As New ABCSISFault
                    If ErrAux = 4545 Then
                        MsgError = "Faltan valores en los parámetros de la operación VMulta"
                    Else
                        MsgError = Err.Description
                    End If
                    ve.Operacion = "Operación VMulta"
                    ve.TipoProblema = ex.ToString
                    Throw New FaultException(Of ABCSISFault)(ve, New FaultReason(MsgError), New FaultCode(ErrAux))
                End Try
            End Using
        Else
            Dim ve As New ABCSISFault
            ve.Operacion = "Operación PHistoricos"
            ve.TipoProblema = "Esta version de siabuc no tiene permiso de usar este web service"
            Throw New FaultException(Of ABCSISFault)(ve, "Esta funcionalidad no se encuentra disponible para esta versión de SIABUC.")
        End If
    End Function

    ''' <summary>
    ''' Returns every school when IdBiblio is 0, and only that library's schools otherwise. Only id
    ''' and name are copied into each record, and an empty result yields Nothing.
    ''' </summary>
    Public Function ListarEscuelas(IdBiblio As Integer) As RegistroABCSISEscuela() Implements IAlumno.ListarEscuelas

        If (ValidarLicenciaLocal() = 1 And VersionSIABUC9 = "PROFESIONAL") Then
            Dim RegistrosADevolver As New List(Of RegistroABCSISEscuela)
            Using conn As New NpgsqlConnection(ConfigurationManager.ConnectionStrings("PostgreSQLProvider").ConnectionString)
                Try
                    Dim readerW As Npgsql.NpgsqlDataReader
                    Dim RV As RegistroABCSISEscuela
                    Dim whereBiblio As String
                    conn.Open()
                    If IdBiblio = 0 Then
                        whereBiblio = ""
                    Else
                        ' IdBiblio is an Integer, so the text concatenated into the WHERE clause
                        ' consists only of digits and an optional minus sign.
                        whereBiblio = " WHERE idbiblioteca = " & IdBiblio
                    End If
                    Dim sSQL As String = "SELECT idescuela, nombre, idbiblioteca FROM catalogos.escuelas " & whereBiblio
                    Dim command As Npgsql.NpgsqlCommand
                    command = New Npgsql.NpgsqlCommand(sSQL, conn)
                    readerW = command.ExecuteReader()
                    If readerW.HasRows Then
                        While readerW.Read
                            RV = New RegistroABCSISEscuela
                            With RV
                                ' The id is copied as the raw column value, without ToString, and
                                ' converted implicitly to the IdEscuela field.
                                .IdEscuela = IIf(IsDBNull(readerW.Item("idescuela")), 0, readerW.Item("idescuela"))
                                .Nombre = IIf(IsDBNull(readerW.Item("nombre")), "", readerW.Item("nombre").ToString.Trim)
                            End With
                            RegistrosADevolver.Add(RV)
                        End While
                        Return RegistrosADevolver.ToArray
                    Else
                        Return Nothing
                    End If
                Catch ex As Exception
                    Dim ve As New ABCSISFault
                    ve.Operacion = "Operación ListarEscuelas"
                    ve.TipoProblema = ex.ToString
                    ' This operation has no missing-parameter case, yet every failure is reported
                    ' with fault code 4545 and the exception message as its reason.
                    Throw New FaultException(Of ABCSISFault)(ve, New FaultReason(Err.Description), New FaultCode(4545))
                End Try
            End Using
        Else
            Dim ve As New ABCSISFault
            ve.Operacion = "Operación PHistoricos"
            ve.TipoProblema = "Esta version de siabuc no tiene permiso de usar este web service"
            Throw New FaultException(Of ABCSISFault)(ve, "Esta funcionalidad no se encuentra disponible para esta versión de SIABUC.")
        End If
    End Function

    ''' <summary>
    ''' Inserts a new patron into catalogos.usuarios and answers with a status word. It returns
    ''' "registro_repetido" when the account already exists, "guardado" when one row was inserted,
    ''' and "no_guardado" otherwise. The account number is truncated to 20 characters before the
    ''' duplicate test, so the test and the insert use the same value.
    ''' </summary>
    Public Function RegUsuario(NumCuenta As String, Nombre As String, Escuela As Integer, Correo As String, Domicilio As String, Colonia As String, Ciudad As String, CodPos As String, Telefono As String, NumGrupo As Integer, VigenciaIni As String, VigenciaFin As String) As String Implements IAlumno.RegUsuario
        If (ValidarLicenciaLocal() = 1 And VersionSIABUC9 = "PROFESIONAL") Then
            Using conn As New NpgsqlConnection(ConfigurationManager.ConnectionStrings("PostgreSQLProvider").ConnectionString)
                Dim ErrAux As Integer = 0
                Dim MsgError As String
                Try
                    conn.Open()
                    Dim sSQL As String
                    Dim readerW As Npgsql.NpgsqlDataReader

                    ' NumCuenta, Nombre and both validity dates are required. NumGrupo and Escuela
                    ' are Integers whose ToString is never empty, so those two tests never reject
                    ' a call, and a 0 passes through to the insert.
                    If String.IsNullOrEmpty(NumCuenta) Or
                    String.IsNullOrEmpty(Nombre) Or
                    String.IsNullOrEmpty(NumGrupo.ToString) Or
                    String.IsNullOrEmpty(Escuela.ToString) Or
                    String.IsNullOrEmpty(VigenciaFin) Or
                    String.IsNullOrEmpty(VigenciaIni) Then
                        ErrAux = 4545
                        Dim falla As New ABCSISFault
                        Throw New FaultException(Of ABCSISFault)(falla)
                    End If
                    ' Left keeps at most 20 characters after trimming, so a 25-character account
                    ' number keeps its first 20. The optional text fields below are cut the same
                    ' way to 50, 100, 30, 30, 10 and 50 characters, and a Nothing value becomes
                    ' "".
                    NumCuenta = SQL_Sin_Apostrofe(Microsoft.VisualBasic.Left(NumCuenta.Trim, 20))
                    sSQL = "SELECT no_cuenta, nombre FROM catalogos.usuarios WHERE no_cuenta = @nocta"
                    Dim command As Npgsql.NpgsqlCommand
                    command = New Npgsql.NpgsqlCommand(sSQL, conn)
                    command.Parameters.AddWithValue("@nocta", NumCuenta)
                    readerW = command.ExecuteReader()
                    ' An existing row for the account ends the call with "registro_repetido". The
                    ' open reader is released when the connection is disposed.
                    If readerW.HasRows Then
                        Return "registro_repetido"
                    Else
                        ' Closing the reader frees the connection for the INSERT below.
                        readerW.Close()
                        Nombre = SQL_Sin_Apostrofe(Microsoft.VisualBasic.Left(Nombre.Trim, 50))
                        If Not String.IsNullOrEmpty(Correo) Then
                            Correo = SQL_Sin_Apostrofe(Microsoft.VisualBasic.Left(Correo.Trim, 50))
                        Else : Correo = ""
                        End If

                        If Not String.IsNullOrEmpty(Domicilio) Then
                            Domicilio = SQL_Sin_Apostrofe(Microsoft.VisualBasic.Left(Domicilio.Trim, 100))
                        Else : Domicilio = ""
                        End If
                        If Not String.IsNullOrEmpty(Colonia) Then
                            Colonia = SQL_Sin_Apostrofe(Microsoft.VisualBasic.Left(Colonia.Trim, 30))
                        Else : Colonia = ""
                        End If
                        If Not String.IsNullOrEmpty(Ciudad) Then
                            Ciudad = SQL_Sin_Apostrofe(Microsoft.VisualBasic.Left(Ciudad.Trim, 30))
                        Else : Ciudad = ""
                        End If
                        If Not String.IsNullOrEmpty(CodPos) Then
                            CodPos = SQL_Sin_Apostrofe(Microsoft.VisualBasic.Left(CodPos.Trim, 10))
                        Else : CodPos = ""
                        End If
                        If Not String.IsNullOrEmpty(Telefono) Then
                            Telefono = SQL_Sin_Apostrofe(Microsoft.VisualBasic.Left(Telefono.Trim, 50))
                        Else : Telefono = ""
                        End If
                        ' Validity dates are not trimmed or truncated. PostgreSQL casts them to
                        ' timestamp in the INSERT, so text it cannot parse ends the call in a
                        ' fault.
                        VigenciaIni = SQL_Sin_Apostrofe(VigenciaIni)
                        VigenciaFin = SQL_Sin_Apostrofe(VigenciaFin)



                        ' The analista column is fixed to 'webusuario', the same tag this class
                        ' passes when it renews or cancels on a patron's behalf.
                        sSQL = "INSERT INTO catalogos.usuarios (no_cuenta, nombre, no_grupo, idescuela, correo, domicilio, " _
                                    & "colonia, ciudad_estado, cod_pos, telefono, inicio_vigencia, fin_vigencia, analista) " _
                                    & "VALUES (@nocta, @nombre, @grupo, @escuela, @correo, @domicilio, " _
                                    & "@colonia, @ciudad, @codpos, @telefono, CAST(@vigini AS timestamp), " _
                                    & "CAST(@vigfin AS timestamp), 'webusuario')"
                        command = New Npgsql.NpgsqlCommand(sSQL, conn)
                        command.Parameters.AddWithValue("@nocta", NumCuenta)
                        command.Parameters.AddWithValue("@nombre", Nombre)
                        command.Parameters.AddWithValue("@grupo", NumGrupo)
                        command.Parameters.AddWithValue("@escuela", Escuela)
                        command.Parameters.AddWithValue("@correo", Correo)
                        command.Parameters.AddWithValue("@domicilio", Domicilio)
                        command.Parameters.AddWithValue("@colonia", Colonia.Trim)
                        command.Parameters.AddWithValue("@ciudad", Ciudad)
                        command.Parameters.AddWithValue("@codpos", CodPos)
                        command.Parameters.AddWithValue("@telefono", Telefono)
                        command.Parameters.AddWithValue("@vigini", VigenciaIni)
                        command.Parameters.AddWithValue("@vigfin", VigenciaFin)
                        Dim Respuesta As Integer
                        ' ExecuteNonQuery returns the number of rows inserted, so a single-row
                        ' INSERT gives 1 on success. A database error throws instead of returning
                        ' a count.
                        Respuesta = command.ExecuteNonQuery()
                        If Respuesta = 1 Then
                            Return "guardado"
                        Else : Return "no_guardado"
                        End If

                    End If
                Catch ex As Exception
                    Dim ve As New ABCSISFault
                    If ErrAux = 4545 Then
                        MsgError = "Faltan valores en los parámetros de la operación RegUsuario"
                    Else
                        MsgError = Err.Description
                    End If
                    ve.Operacion = "Operación RegUsuario"
                    ve.TipoProblema = ex.ToString
                    Throw New FaultException(Of ABCSISFault)(ve, New FaultReason(MsgError), New FaultCode(ErrAux))
                End Try
            End Using
        Else
            Dim ve As New ABCSISFault
            ve.Operacion = "Operación PHistoricos"
            ve.TipoProblema = "Esta version de siabuc no tiene permiso de usar este web service"
            Throw New FaultException(Of ABCSISFault)(ve, "Version sin permiso")
        End If
    End Function

    ''' <summary>
    ''' Extends the due date of one loan after a chain of checks. Each check can end the call early
    ''' with a message: active block, credentials, loan existence, the one-web-renewal rule, an
    ''' active reservation, then renewal limits and lateness. The new due date comes from
    ''' CalcularFechaFinalDPrestamo and is written by RenovarEjemplar at 23:59:59. When login is
    ''' given, credentials are checked for login, which must resolve to the same account as NoCta.
    ''' </summary>
    Public Function Renovar(NoCta As String, ElNiP As String, NoAdq As String, RenovarUnaVez As Boolean, IdBiblio As Long, renovacionAlExpirar As Boolean, Optional login As String = "") As String Implements IAlumno.Renovar
        If (ValidarLicenciaLocal() = 1 And VersionSIABUC9 = "PROFESIONAL") Then
            Using conn As New NpgsqlConnection(ConfigurationManager.ConnectionStrings("PostgreSQLProvider").ConnectionString)
                Dim ErrAux As Integer = 0
                Dim MsgError As String
                Try
                    Dim Renovado As Boolean = False
                    Dim sSQL As String
                    Dim readerW As Npgsql.NpgsqlDataReader
                    Dim NumRenovaciones As Integer
                    If String.IsNullOrEmpty(NoCta) Or
                    String.IsNullOrEmpty(NoAdq) Then
                        Dim falla As New ABCSISFault
                        ErrAux = 4545
                        Throw New FaultException(Of ABCSISFault)(falla)
                    End If
                    conn.Open()


                    NoCta = SQL_Sin_Apostrofe(NoCta)
                    NoAdq = SQL_Sin_Apostrofe(NoAdq)
                    ElNiP = SQL_Sin_Apostrofe(ElNiP)
                    ' Any active block stops the renewal, and only the first block row is read. A
                    ' NULL f_final renders as "" through ToString; in that case the observation
                    ' text alone is returned, otherwise the message names the block reason.
                    sSQL = "SELECT observaciones, f_final FROM prestamo.bloqueos WHERE no_cuenta = @nocta AND ACTIVO = 't'"
                    Dim command As Npgsql.NpgsqlCommand
                    command = New Npgsql.NpgsqlCommand(sSQL, conn)
                    command.Parameters.AddWithValue("@nocta", NoCta)
                    readerW = command.ExecuteReader()
                    If readerW.HasRows Then
                        readerW.Read()
                        If String.IsNullOrEmpty(readerW.Item("f_final").ToString) Then
                            Return readerW.Item("observaciones")
                        Else
                            Return "No se puede hacer la renovación debido a que el usuario se encuentra bloqueado debido a: " & readerW.Item("observaciones")
                        End If
                    End If
                    readerW.Close()
                    Dim EstadoCta As New RegistroABCSISDatosCuenta
                    ' Credentials are checked for NoCta unless a separate login is given.
                    ' ValidaUsuario2 opens its own connection and repeats the license gate.
                    If login = "" Then

                        EstadoCta = ValidaUsuario2(NoCta, ElNiP)
                    Else
                        EstadoCta = ValidaUsuario2(login, ElNiP)
                    End If
                    ' Estado "2" and "3" return their messages. When login was used and
                    ' credentials were valid, the resolved account must equal the trimmed NoCta. A
                    ' mismatch sets ErrAux to 5050, and the Catch turns it into the "not lent or
                    ' wrong NIP" fault.
                    If EstadoCta.Estado <> "1" Then
                        If EstadoCta.Estado = "2" Then
                            Return "No existe el usuario"
                        ElseIf EstadoCta.Estado = "3" Then
                            Return "El Nip del usuario es incorrecto"
                        End If
                    ElseIf login <> "" AndAlso EstadoCta.Cuenta <> NoCta.Trim Then
                        ErrAux = 5050
                        Throw New FaultException(Of ABCSISFault)(New ABCSISFault)
                    End If
                    ' The loan must match the acquisition number, account and library together.
                    ' IdBiblio is a Long and is appended to the text as digits.
                    sSQL = "SELECT prestamos.no_adqui, prestamos.no_cuenta FROM prestamo.prestamos WHERE  prestamos.no_adqui = " _
                    & "@noadq AND prestamos.no_cuenta = @nocta  AND prestamos.idbiblioteca=" & IdBiblio
                    command = New Npgsql.NpgsqlCommand(sSQL, conn)
                    command.Parameters.AddWithValue("@noadq", NoAdq)
                    command.Parameters.AddWithValue("@nocta", NoCta)
                    readerW = command.ExecuteReader()
                    If readerW.HasRows Then
                        If Not readerW.IsClosed Then readerW.Close()
                        Dim FechaRenovado As String
                        ' With RenovarUnaVez set, any earlier renewal recorded by 'webusuario' for
                        ' this loan blocks a second web renewal. The date of the first matching
                        ' row is shown in the message.
                        If RenovarUnaVez Then
                            sSQL = "SELECT fecha FROM prestamo.renovaciones, prestamo.prestamos WHERE renovaciones.analista = 'webusuario' AND prestamos.no_adqui = " _
                            & "@noadq AND prestamos.no_cuenta = @nocta AND prestamos.idprestamo = renovaciones.idprestamo"
                            command = New Npgsql.NpgsqlCommand(sSQL, conn)
                            command.Parameters.AddWithValue("@noadq", NoAdq)
                            command.Parameters.AddWithValue("@nocta", NoCta)
                            readerW = command.ExecuteReader()
                            If readerW.HasRows Then
                                readerW.Read()
                                FechaRenovado = readerW.Item("fecha")
                            Else
                                FechaRenovado = ""
                            End If
                            readerW.Close()
                            If FechaRenovado <> "" Then
                                Return "Este ejemplar ya fue renovado el día " & FechaRenovado & ". No puedes renovar este ejemplar mas de 1 vez por este medio, si deseas renovarlo de nuevo acude a la bilioteca"
                            End If
                        End If
                        ' Any active reservation on the acquisition number blocks the renewal,
                        ' whoever holds it.
                        sSQL = "SELECT fecha_fin, usuario FROM prestamo.reservaciones WHERE no_adqui =@noadq AND activa = 'true'"
                        command = New Npgsql.NpgsqlCommand(sSQL, conn)
                        command.Parameters.AddWithValue("@noadq", NoAdq)
                        readerW = command.ExecuteReader()
                        If readerW.HasRows Then
                            readerW.Read()
                            Return "El ejemplar se encuentra previamente reservado hasta el día " & readerW.Item("fecha_fin").ToString
                        End If
                        ' The account's group supplies the normal loan length in days and the
                        ' renewal limit. With no matching row both fall back to 0, so the
                        ' group-based limit check below refuses, since any renewal count is at
                        ' least 0.
                        sSQL = "SELECT dias_prestamo, renovaciones FROM catalogos.grupos, catalogos.usuarios WHERE grupos.no_grupo = usuarios.no_grupo AND usuarios.no_cuenta = @nocta"
                        If Not readerW.IsClosed Then readerW.Close()
                        command = New Npgsql.NpgsqlCommand(sSQL, conn)
                        command.Parameters.AddWithValue("@nocta", NoCta)
                        readerW = command.ExecuteReader()
                        Dim DiasFechaFinal As Integer
                        If readerW.HasRows Then
                            readerW.Read()
                            DiasFechaFinal = readerW.Item("dias_prestamo")
                            NumRenovaciones = readerW.Item("renovaciones")
                        Else
                            DiasFechaFinal = 0
                            NumRenovaciones = 0
                        End If
                        ' The loan's current renewal count, due date and id feed the limit checks,
                        ' the date arithmetic and RenovarEjemplar. If no row is found, they
                        ' default to 0, Date's minimum value and 0.
                        sSQL = "SELECT idprestamo, renovaciones, f_entrega FROM prestamo.prestamos WHERE no_adqui = @noadq AND no_cuenta = @nocta AND prestamos.idbiblioteca =" & IdBiblio
                        If Not readerW.IsClosed Then readerW.Close()
                        command = New Npgsql.NpgsqlCommand(sSQL, conn)
                        command.Parameters.AddWithValue("@noadq", NoAdq)
                        command.Parameters.AddWithValue("@nocta", NoCta)
                        readerW = command.ExecuteReader()
                        Dim Renovaciones As Integer
                        Dim Fentrega As Date
                        Dim IDPrestamo As Long
                        If readerW.HasRows Then
                            readerW.Read()
                            Renovaciones = readerW.Item("renovaciones")
                            Fentrega = readerW.Item("f_entrega")
                            IDPrestamo = readerW.Item("idprestamo")
                            If Not readerW.IsClosed Then readerW.Close()
                        Else
                            If Not readerW.IsClosed Then readerW.Close()
                            Renovaciones = 0
                            Fentrega = Nothing
                            IDPrestamo = 0
                        End If
                        ' These are the same shared weekend flags as in VMulta.
                        ' ObtenerFinesDSemana must refill them before the CBool calls in the date
                        ' calculations.
                        Fijos_Sabados = ""
                        Fijos_Domingos = ""
                        ObtenerFinesDSemana(conn)
                        Dim FechaFinal As Date
                        Dim FechaPrestamo As String
                        ' A 'PD' restriction attached to the item replaces the group's loan length
                        ' and renewal limit while its f_final date is on or after the server date.
                        ' Only the first matching restriction row is read.
                        sSQL = "SELECT restricciones.tipo_restriccion, restricciones.f_final, restricciones.dias_prestamo, restricciones.no_renovaciones, restricciones.descripcion FROM catalogos.ctrl_restricciones AS ctrl_restricciones, catalogos.restricciones AS restricciones WHERE ctrl_restricciones.id_restriccion = restricciones.id_restriccion AND ctrl_restricciones.id_restriccion = restricciones.id_restriccion AND ctrl_restricciones.no_adqui = @noadq AND restricciones.tipo_restriccion = 'PD'"
                        If Not readerW.IsClosed Then readerW.Close()
                        command = New Npgsql.NpgsqlCommand(sSQL, conn)
                        command.Parameters.AddWithValue("@noadq", NoAdq)
                        readerW = command.ExecuteReader()
                        If readerW.HasRows Then
                            readerW.Read()
                            Dim fechaFinalPD As Date = readerW.Item("f_final")
                            Dim DiasPDprestamo As Integer = readerW.Item("dias_prestamo")
                            Dim NoRenovacionesPD As Integer = readerW.Item("no_renovaciones")
                            readerW.Close()
                            ' Both sides are reduced to dates without time, so a restriction
                            ' ending today still applies. For example, with a restriction allowing
                            ' 3 renewals and 5 days, a loan already renewed 3 times is refused. A
                            ' loan renewed once gets a due date 5 counted days after the base
                            ' date.
                            If CDate(fechaFinalPD.ToString("yyyy-MM-dd")) >= CDate(ObtenerFechaServer(conn)) Then
                                If Renovaciones >= NoRenovacionesPD Then
                                    Return "Este usuario ya ha renovado " & Renovaciones & " veces este ejemplar y solamente estan permitidas " & NoRenovacionesPD & " renovaciones"
                                End If
                                ' renovacionAlExpirar picks the base date: False counts from the
                                ' server date, and True counts from the loan's current due date.
                                If Not renovacionAlExpirar Then
                                    FechaFinal = CalcularFechaFinalDPrestamo(ObtenerFechaServer(conn), DiasPDprestamo, CBool(Fijos_Sabados), CBool(Fijos_Domingos), conn)
                                Else
                                    FechaFinal = CalcularFechaFinalDPrestamo(Fentrega.ToString("yyyy-MM-dd"), DiasPDprestamo, CBool(Fijos_Sabados), CBool(Fijos_Domingos), conn)
                                End If
                                If Not readerW.IsClosed Then readerW.Close()
                                FechaPrestamo = FechaFinal.ToString("yyyy-MM-dd") & " 23:59:59"
                                Renovado = RenovarEjemplar(NoAdq, FechaPrestamo, IDPrestamo, conn)
                            Else
                                If Not renovacionAlExpirar Then
                                    FechaFinal = CalcularFechaFinalDPrestamo(ObtenerFechaServer(conn), DiasFechaFinal, CBool(Fijos_Sabados), CBool(Fijos_Domingos), conn)
                                Else
                                    FechaFinal = CalcularFechaFinalDPrestamo(Fentrega.ToString("yyyy-MM-dd"), DiasFechaFinal, CBool(Fijos_Sabados), CBool(Fijos_Domingos), conn)
                                End If
                                If Not readerW.IsClosed Then readerW.Close()
                                FechaPrestamo = FechaFinal.ToString("yyyy-MM-dd") & " 23:59:59"
                                Renovado = RenovarEjemplar(NoAdq, FechaPrestamo, IDPrestamo, conn)
                            End If
                        Else
                            ' Without a 'PD' restriction, an overdue loan is refused first, then a
                            ' loan that has already used the group's renewal limit. For example,
                            ' with a group limit of 2, a loan renewed twice gets the exhausted
                            ' message.
                            readerW.Close()
                            If CDate(Fentrega.ToString("yyyy-MM-dd")) < CDate(ObtenerFechaServer(conn)) Then
                                Return "El ejemplar que intentas renovar ha expirado su fecha de entrega, favor de pasara a la biblioteca a entregarlo para que la cantidad de la multa no se muy elevada"
                            End If
                            If Renovaciones >= NumRenovaciones Then
                                Return "Ya has agotado la cantidad de veces que puedes renovar un ejemplar"
                            End If
                            If Not renovacionAlExpirar Then
                                FechaFinal = CalcularFechaFinalDPrestamo(ObtenerFechaServer(conn), DiasFechaFinal, CBool(Fijos_Sabados), CBool(Fijos_Domingos), conn)
                            Else
                                FechaFinal = CalcularFechaFinalDPrestamo(Fentrega.ToString("yyyy-MM-dd"), DiasFechaFinal, CBool(Fijos_Sabados), CBool(Fijos_Domingos), conn)
                            End If
                            If Not readerW.IsClosed Then readerW.Close()
                            ' The computed date is stored as the last second of that day,
                            ' yyyy-MM-dd 23:59:59. The Boolean RenovarEjemplar returns picks the
                            ' final message.
                            FechaPrestamo = FechaFinal.ToString("yyyy-MM-dd") & " 23:59:59"
                            Renovado = RenovarEjemplar(NoAdq, FechaPrestamo, IDPrestamo, conn)
                        End If
                        If Renovado = True Then
                            Return "Ejemplar renovado"
                        Else
                            Return "No se renovo el ejemplar"
                        End If
                    Else
                        Return "El ejemplar que intentas renovar no esta prestado o tu cuenta es incorrecta"
                    End If
                Catch ex As Exception
                    Dim ve As New ABCSISFault
                    ' 5050 is the account-mismatch marker set after ValidaUsuario2 and gets its
                    ' own message. 4545 gets the missing-parameter text, and anything else gets
                    ' the exception's own message.
                    Select Case ErrAux
                        Case 4545
                            MsgError = "Faltan valores en los parámetros de la operación Renovar"
                        Case 5050
                            MsgError = "El ejemplar que intentas renovar no esta prestado o tu nip es incorrecto"
                        Case Else
                            MsgError = Err.Description
                    End Select
                    ve.Operacion = "Operación Renovar"
                    ve.TipoProblema = ex.ToString
                    Throw New FaultException(Of ABCSISFault)(ve, New FaultReason(MsgError), New FaultCode(ErrAux))
                End Try
            End Using
        Else
            Dim ve As New ABCSISFault
            ve.Operacion = "Operación PHistoricos"
            ve.TipoProblema = "Esta version de siabuc no tiene permiso de usar este web service"
            Throw New FaultException(Of ABCSISFault)(ve, "Version sin permiso")
        End If
    End Function

    ''' <summary>
    ''' Answers with a Byte: 1 for valid credentials, 2 for an unknown account, 3 for a wrong NIP.
    ''' wss.txt in the application base directory decides which source is checked. The text NO
    ''' selects the local usuarios table, and any other text is used as the address of a remote
    ''' login service.
    ''' </summary>
    Public Function ValidaUsuario(NoCta As String, NiP As String) As Byte Implements IAlumno.ValidaUsuario
        If ValidarLicenciaLocal() = 1 And VersionSIABUC9 = "PROFESIONAL" Then
            Using conn As New NpgsqlConnection(ConfigurationManager.ConnectionStrings("PostgreSQLProvider").ConnectionString)
                Dim ErrAux As Integer = 0
                Dim MsgError As String
                Try
                    Dim sSQL, NoCtaS As String
                    Dim readerW As Npgsql.NpgsqlDataReader

                    If String.IsNullOrEmpty(NoCta) Or
                    String.IsNullOrEmpty(NiP) Then
                        Dim falla As New ABCSISFault
                        ErrAux = 4545
                        Throw New FaultException(Of ABCSISFault)(falla)
                    End If
                    Dim line As String = ""
                    ' If the file is missing, the StreamReader constructor throws, and the Catch
                    ' turns that into a fault.
                    Dim RutaWss As String = AppDomain.CurrentDomain.BaseDirectory & "\wss.txt"
                    Dim LectorWss As New System.IO.StreamReader(RutaWss)
                    Dim UrlSer As String = ""
                    ' The loop overwrites UrlSer on each line, so only the file's last line
                    ' counts. An empty file leaves UrlSer as "" and takes the remote branch.
                    Do
                        line = LectorWss.ReadLine()
                        If line IsNot Nothing Then
                            UrlSer = line

                        End If
                    Loop While line IsNot Nothing
                    LectorWss.Close()

                    If UrlSer = "NO" Then
                        conn.Open()
                        NoCtaS = SQL_Sin_Apostrofe(NoCta.Trim)
                        sSQL = "SELECT nip FROM catalogos.usuarios WHERE no_cuenta = @nocta"
                        Dim command As Npgsql.NpgsqlCommand
                        command = New Npgsql.NpgsqlCommand(sSQL, conn)
                        command.Parameters.AddWithValue("@nocta", NoCtaS)
                        readerW = command.ExecuteReader()
                        If readerW.HasRows Then
                            readerW.Read()
                            ' The NIP argument is trimmed before comparing, while the stored value
                            ' is compared as read from the column.
                            If readerW.Item("nip") = NiP.Trim Then
                                Return 1
                            Else : Return 3
                            End If
                        Else : Return 2
                        End If
                    Else

                        ' The remote service receives NoCta and NIP exactly as passed, not trimmed
                        ' or cleaned, together with fixed service credentials. Its estado text is
                        ' translated: "true" to 1, "4" to 3 and "3" to 2. Any other estado reaches
                        ' End Function without a Return, which yields the Byte default of 0.
                        Dim servicio As New ServicioAlumnos.AutLogin.ServicioLogin
                        Dim AutUsuario As New ServicioAlumnos.AutLogin.DatosCuenta
                        servicio.Url = UrlSer

                        AutUsuario = servicio.autByLoginCorreo("<USUARIO_SERVICIO>", "<CLAVE_SERVICIO>", NoCta, NiP)
                        If AutUsuario.estado = "true" Then
                            Return 1
                        ElseIf AutUsuario.estado = "4" Then
                            Return 3
                        ElseIf AutUsuario.estado = "3" Then
                            Return 2
                        End If
                    End If


                Catch ex As Exception
                    Dim ve As New ABCSISFault
                    If ErrAux = 4545 Then
                        MsgError = "Faltan valores en los parámetros de la operación ValidaUsuario"
                    Else
                        MsgError = Err.Description
                    End If
                    ve.Operacion = "Operación ValidaUsuario"
                    ve.TipoProblema = ex.ToString
                    Throw New FaultException(Of ABCSISFault)(ve, New FaultReason(MsgError), New FaultCode(ErrAux))
                End Try
            End Using
        Else
            Dim ve As New ABCSISFault
            ve.Operacion = "Operación PHistoricos"
            ve.TipoProblema = "Esta version de siabuc no tiene permiso de usar este web service"
            Throw New FaultException(Of ABCSISFault)(ve, "Esta funcionalidad no se encuentra disponible para esta versión de SIABUC.")
        End If
    End Function

    ''' <summary>
    ''' Makes the same decision as ValidaUsuario but returns a record: Estado holds "1", "2" or "3"
    ''' as text, and Cuenta names the account checked. Renovar relies on Cuenta to match an
    ''' authenticated login against the account being renewed.
    ''' </summary>
    Public Function ValidaUsuario2(NoCta As String, NiP As String) As RegistroABCSISDatosCuenta Implements IAlumno.ValidaUsuario2
        If ValidarLicenciaLocal() = 1 And VersionSIABUC9 = "PROFESIONAL" Then

            Using conn As New NpgsqlConnection(ConfigurationManager.ConnectionStrings("PostgreSQLProvider").ConnectionString)
                Dim ErrAux As Integer = 0
                Dim MsgError As String
                Try
                    Dim sSQL, NoCtaS As String
                    Dim readerW As Npgsql.NpgsqlDataReader

                    If String.IsNullOrEmpty(NoCta) Or
                    String.IsNullOrEmpty(NiP) Then
                        Dim falla As New ABCSISFault
                        ErrAux = 4545
                        Throw New FaultException(Of ABCSISFault)(falla)
                    End If
                    Dim line As String = ""
                    Dim Estado As New RegistroABCSISDatosCuenta
                    Dim RutaWss As String = AppDomain.CurrentDomain.BaseDirectory & "\wss.txt"

                    Dim LectorWss As New System.IO.StreamReader(RutaWss)
                    Dim UrlSer As String = ""
                    Do
                        line = LectorWss.ReadLine()
                        If line IsNot Nothing Then
                            UrlSer = line

                        End If
                    Loop While line IsNot Nothing
                    LectorWss.Close()
                    If UrlSer = "NO" Then
                        conn.Open()
                        NoCtaS = SQL_Sin_Apostrofe(NoCta.Trim)
                        sSQL = "SELECT nip FROM catalogos.usuarios WHERE no_cuenta = @nocta"
                        Dim command As Npgsql.NpgsqlCommand
                        command = New Npgsql.NpgsqlCommand(sSQL, conn)
                        command.Parameters.AddWithValue("@nocta", NoCtaS)
                        readerW = command.ExecuteReader()
                        If readerW.HasRows Then
                            readerW.Read()
                            If readerW.Item("nip") = NiP.Trim Then
                                ' In the local branch Cuenta is the trimmed, cleaned input itself,
                                ' so for a login Renovar compares that login text with NoCta.
                                Estado.Cuenta = NoCtaS
                                Estado.Estado = "1"
                                Return Estado
                            Else
                                Estado.Cuenta = NoCtaS
                                Estado.Estado = "3"
                                Return Estado
                            End If
                        Else
                            Estado.Cuenta = NoCtaS
                            Estado.Estado = "2"
                            Return Estado
                        End If
                    Else
                        Dim servicio As New ServicioAlumnos.AutLogin.ServicioLogin
                        Dim AutUsuario As New ServicioAlumnos.AutLogin.DatosCuenta
                        servicio.Url = UrlSer

                        AutUsuario = servicio.autByLoginCorreo("<USUARIO_SERVICIO>", "<CLAVE_SERVICIO>", NoCta, NiP)

                        ' Only a successful remote login fills Cuenta, Dependencia and Nombre from
                        ' the remote record; the failure cases set Estado alone. An unrecognised
                        ' estado reaches End Function, and the caller receives Nothing.
                        If AutUsuario.estado = "true" Then
                            Estado.Cuenta = AutUsuario.cuenta
                            Estado.Dependencia = AutUsuario.dependencia
                            Estado.Nombre = AutUsuario.nombre
                            Estado.Estado = "1"
                            Return Estado
                        ElseIf AutUsuario.estado = "4" Then
                            Estado.Estado = "3"
                            Return Estado
                        ElseIf AutUsuario.estado = "3" Then
                            Estado.Estado = "2"
                            Return Estado
                        End If
                    End If

                Catch ex As Exception
                    Dim ve As New ABCSISFault
                    If ErrAux = 4545 Then
                        MsgError = "Faltan valores en los parámetros de la operación ValidaUsuario"
                    Else
                        MsgError = Err.Description
                    End If
                    ve.Operacion = "Operación ValidaUsuario"
                    ve.TipoProblema = ex.ToString
                    Throw New FaultException(Of ABCSISFault)(ve, New FaultReason(MsgError), New FaultCode(ErrAux))
                End Try
            End Using
        Else
            Dim ve As New ABCSISFault
            ve.Operacion = "Operación PHistoricos"
            ve.TipoProblema = "Esta version de siabuc no tiene permiso de usar este web service"
            Throw New FaultException(Of ABCSISFault)(ve, "Esta funcionalidad no se encuentra disponible para esta versión de SIABUC.")
        End If
    End Function

    ''' <summary>
    ''' Returns the account's active reservations with library id, classification, acquisition
    ''' number and title. There is no Try block, so a database error or a Nothing NoCta reaches the
    ''' client as a plain exception rather than an ABCSISFault. An account without reservations
    ''' yields Nothing.
    ''' </summary>
    Public Function ListarReservados(NoCta As String) As RegistroABCSISReservado() Implements IAlumno.ListarReservados
        If (ValidarLicenciaLocal() = 1 And VersionSIABUC9 = "PROFESIONAL") Then
            Dim rv As New List(Of RegistroABCSISReservado)
            Using conn As New NpgsqlConnection(ConfigurationManager.ConnectionStrings("PostgreSQLProvider").ConnectionString)
                conn.Open()
                Dim sSQL As String = "SELECT idreservacion, idbiblioteca, no_adqui, fecha_fin, usuario, fecha_inicio, titulo, no_cuenta,clasificacion FROM prestamo.reservaciones WHERE no_cuenta = " _
                    & "@nocta AND activa = 'true'"
                Dim command As NpgsqlCommand
                command = New NpgsqlCommand(sSQL, conn)
                command.Parameters.AddWithValue("@nocta", SQL_Sin_Apostrofe(NoCta.Trim))
                Dim sR As NpgsqlDataReader = command.ExecuteReader()
                Dim OpArtR As RegistroABCSISReservado
                If sR.HasRows Then
                    While sR.Read()
                        OpArtR = New RegistroABCSISReservado
                        With OpArtR
                            .idbiblio = sR("idbiblioteca").ToString.Trim
                            .Clasificacion = sR("clasificacion").ToString.Trim
                            .NumAdqui = sR("no_adqui").ToString.Trim
                            .Titulo = sR("titulo").ToString.Trim
                        End With

                        rv.Add(OpArtR)
                    End While
                    ' Close runs before returning, and the Using block still disposes the
                    ' connection afterwards.
                    conn.Close()
                    Return rv.ToArray
                Else
                    conn.Close()
                    Return Nothing
                End If
            End Using
        Else
            Dim ve As New ABCSISFault
            ve.Operacion = "Operación PHistoricos"
            ve.TipoProblema = "Esta version de siabuc no tiene permiso de usar este web service"
            Throw New FaultException(Of ABCSISFault)(ve, "Version sin permiso")
        End If
    End Function

    ''' <summary>
    ''' Checks the patron's credentials with ValidaUsuario on that method's own connection. It then
    ''' cancels the reservation of NoAdq in library idBiblio through CancelarLaReservacion2 on this
    ''' method's connection, passing 'webusuario' and a note naming the item and account. It answers
    ''' "OK", one of the credential messages, or a could-not-cancel message.
    ''' </summary>
    Public Function CancelarLaReservacion(NoCta As String, ElNiP As String, NoAdq As String, idBiblio As Integer) As String Implements IAlumno.CancelarLaReservacion
        If (ValidarLicenciaLocal() = 1 And VersionSIABUC9 = "PROFESIONAL") Then
            Using conn As New NpgsqlConnection(ConfigurationManager.ConnectionStrings("PostgreSQLProvider").ConnectionString)
                ' Validation runs before conn.Open, so a bad account or NIP never opens this
                ' method's connection.
                Dim Validacion As Byte = ValidaUsuario(NoCta, ElNiP)
                If Validacion <> 1 Then
                    If Validacion = 2 Then
                        Return "No existe el usuario"
                    ElseIf Validacion = 3 Then
                        Return "El Nip del usuario es incorrecto"
                    End If
                End If
                conn.Open()
                NoCta = SQL_Sin_Apostrofe(NoCta.Trim)
                ' Only code 1 reaches the cancel call. If ValidaUsuario returned 0, no branch
                ' runs, and the String function ends returning Nothing.
                If Validacion = 1 Then
                    ' The note uses the trimmed, cleaned account number, while NoAdq is passed to
                    ' the helper and embedded in the note exactly as received.
                    If CancelarLaReservacion2("webusuario", NoAdq, NoCta, "La reservacion del libro con No. de adquisición " & NoAdq & " fue cancelada via web por el usuario con no. de cuenta " & NoCta, conn, idBiblio) Then
                        conn.Close()
                        Return "OK"
                    Else
                        conn.Close()
                        Return "No se pudo cancelar, posiblemente ya estaba cancelado"
                    End If
                End If
            End Using
        Else
            Dim ve As New ABCSISFault
            ve.Operacion = "Operación PHistoricos"
            ve.TipoProblema = "Esta version de siabuc no tiene permiso de usar este web service"
            Throw New FaultException(Of ABCSISFault)(ve, "Esta funcionalidad no se encuentra disponible para esta versión de SIABUC.")
        End If
    End Function

    ''' <summary>
    ''' Cancels every active reservation of one account whose fecha_fin is before the server date
    ''' and reports how many cancellations CancelarLaReservacion2 confirmed. For example, 3 expired
    ''' reservations with 2 confirmed cancellations return "Fueron borrados: 2 registros".
    ''' </summary>
    Public Function CancelarReservVencidos(NoCta As String) As String Implements IAlumno.CancelarReservVencidos
        If (ValidarLicenciaLocal() = 1 And VersionSIABUC9 = "PROFESIONAL") Then
            Dim Eliminados As Integer
            Dim sSQL As String
            Dim ListaAdqui As New List(Of Long)
            Dim ListaBibliotecas As New List(Of Long)
            Using conn As New NpgsqlConnection(ConfigurationManager.ConnectionStrings("PostgreSQLProvider").ConnectionString)
                conn.Open()
                sSQL = "SELECT idreservacion, no_adqui, fecha_fin, usuario, fecha_inicio, titulo, no_cuenta, clasificacion, idbiblioteca FROM prestamo.reservaciones WHERE activa = 'true' and fecha_fin<'" & ObtenerFechaServer(conn) & "' AND no_cuenta=@nocta"
                Dim command As NpgsqlCommand
                command = New NpgsqlCommand(sSQL, conn)
                command.Parameters.AddWithValue("@nocta", SQL_Sin_Apostrofe(NoCta))
                Dim sR As NpgsqlDataReader = command.ExecuteReader()
                If sR.HasRows Then
                    Eliminados = 0
                    While sR.Read()
                        ' Acquisition numbers and library ids must be numeric text because CLng
                        ' converts them. The two lists are filled in step, so index i of each
                        ' refers to the same reservation.
                        ListaAdqui.Add(CLng(sR("no_adqui").ToString.Trim))

                        ListaBibliotecas.Add(CLng(sR("idbiblioteca").ToString.Trim))

                    End While
                    Dim arrayAdqui() As Long = ListaAdqui.ToArray()
                    Dim arrayBiblio() As Long = ListaBibliotecas.ToArray()
                    ' All rows are read into arrays, and the reader is closed before any
                    ' cancellation. CancelarLaReservacion2 works on the same connection, and a
                    ' connection allows only one open reader.
                    sR.Close()
                    Dim i As Integer
                    For i = 0 To arrayAdqui.GetLength(0) - 1
                        ' The account number is passed here as received, not cleaned, while the
                        ' query above used the cleaned value.
                        If CancelarLaReservacion2("webusuario", arrayAdqui(i), NoCta, "La reservacion del libro con No. de adquisición " & arrayAdqui(i) & " fue cancelada via web por caducidad excedida ", conn, arrayBiblio(i)) = True Then
                            Eliminados = Eliminados + 1
                        End If
                    Next
                    conn.Close()
                    Return "Fueron borrados: " & Eliminados & " registros"
                Else
                    conn.Close()
                    Return "No habia ninguna reservacion vencida"
                End If
            End Using
        Else
            Dim ve As New ABCSISFault
            ve.Operacion = "Operación PHistoricos"
            ve.TipoProblema = "Esta version de siabuc no tiene permiso de usar este web service"
            Throw New FaultException(Of ABCSISFault)(ve, "Esta funcionalidad no se encuentra disponible para esta versión de SIABUC.")
        End If
    End Function

    ''' <summary>
    ''' Does the same as CancelarReservVencidos across all accounts and takes no account parameter.
    ''' Every active reservation with fecha_fin before the server date is cancelled under the
    ''' account stored on its own row.
    ''' </summary>
    Public Function CancelarReservVencidosT() As String Implements IAlumno.CancelarReservVencidosT
        If (ValidarLicenciaLocal() = 1 And VersionSIABUC9 = "PROFESIONAL") Then
            Dim Eliminados As Integer
            Dim sSQL As String
            Dim ListaAdqui As New List(Of Long)
            Dim ListaBibliotecas As New List(Of Long)
            Dim ListaAlumnos As New List(Of String)
            Using conn As New NpgsqlConnection(ConfigurationManager.ConnectionStrings("PostgreSQLProvider").ConnectionString)
                conn.Open()
                sSQL = "SELECT idreservacion, no_adqui, fecha_fin, usuario, fecha_inicio, titulo, no_cuenta, clasificacion, idbiblioteca FROM prestamo.reservaciones WHERE activa = 'true' and fecha_fin<'" _
                    & ObtenerFechaServer(conn) & "'"
                Dim command As NpgsqlCommand
                command = New NpgsqlCommand(sSQL, conn)
                Dim sR As NpgsqlDataReader = command.ExecuteReader()
                If sR.HasRows Then
                    Eliminados = 0
                    While sR.Read()
                        ListaAdqui.Add(CLng(sR("no_adqui").ToString.Trim))
                        ListaBibliotecas.Add(CLng(sR("idbiblioteca").ToString.Trim))
                        ' The account list is kept in step with the other two lists, so each
                        ' cancellation uses its reservation's own account.
                        ListaAlumnos.Add(sR("no_cuenta").ToString.Trim)
                    End While
                    Dim arrayAdqui() As Long = ListaAdqui.ToArray()
                    Dim arrayBiblio() As Long = ListaBibliotecas.ToArray()
                    Dim arrayAlumno() As String = ListaAlumnos.ToArray()
                    sR.Close()
                    Dim i As Integer
                    For i = 0 To arrayAdqui.GetLength(0) - 1
                        If CancelarLaReservacion2("webusuario", arrayAdqui(i), arrayAlumno(i), "La reservacion del libro con No. de adquisición " & arrayAdqui(i) & " fue cancelada via web por caducidad excedida ", conn, arrayBiblio(i)) = True Then
                            Eliminados = Eliminados + 1
                        End If
                    Next
                    conn.Close()
                    Return "Fueron borrados: " & Eliminados & " registros"
                Else
                    conn.Close()
                    Return "No habia ninguna reservacion vencida"
                End If
            End Using
        Else
            Dim ve As New ABCSISFault
            ve.Operacion = "Operación PHistoricos"
            ve.TipoProblema = "Esta version de siabuc no tiene permiso de usar este web service"
            Throw New FaultException(Of ABCSISFault)(ve, "Esta funcionalidad no se encuentra disponible para esta versión de SIABUC.")
        End If
    End Function

    ''' <summary>
    ''' Returns a fixed version string; unlike every other operation here, it skips the license gate
    ''' and touches no database.
    ''' </summary>
    Public Function ABCSIS_Version() As String Implements IAlumno.ABCSIS_Version
        Return "ABCSIS Version: 1.38"
    End Function
End Class
