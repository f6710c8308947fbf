Imports System.Net
Imports System.ServiceModel

Module VarGlobales
    ''' <summary>
    ''' Set to "BASICO" or "PROFESIONAL" by ValidarLicenciaLocal. Unlike the two fields below, it is
    ''' one value shared by all threads.
    ''' </summary>
    Public VersionSIABUC9 As String
    ''' <summary>
    ''' ThreadStatic gives each thread its own copy, so these hold meaningful text only after
    ''' ObtenerFinesDSemana has run on the same thread.
    ''' </summary>
    <ThreadStatic()> Public Fijos_Sabados As String
    <ThreadStatic()> Public Fijos_Domingos As String


    ''' <summary>
    ''' Returns 1 when both the user key check and the network segment check pass, and 0 otherwise.
    ''' Both checks always run, so both warning boxes can appear in one call.
    ''' </summary>
    Public Function ValidarLicenciaLocal() As Byte

        Dim Lic As String = ObtineCVEUsuario()
        Dim LicFinal As String = ObtineLicFinal()
        Dim LaIP As String
        Dim LaIPLocal As String
        Dim SerialLic As String
        Dim IP As String
        Dim LicSons As Boolean
        ' Looks up the addresses of this host by name. When several IPv4 addresses are listed, the
        ' loop keeps the last one.
        Dim Empresa = Dns.GetHostName
        Dim info = Dns.GetHostEntry(Empresa)
        For Each Clse In info.AddressList
            If Clse.AddressFamily = System.Net.Sockets.AddressFamily.InterNetwork Then
                IP = Clse.ToString
            End If
        Next

        Lic = Trim(Lic)
        LicFinal = Trim(LicFinal)
        ' Keeps up to four characters after the last hyphen of the user key, e.g. "AB-CD-1234X"
        ' gives "1234". With no hyphen, InStrRev returns 0 and the first four characters are
        ' taken.
        Lic = Mid(Lic, InStrRev(Lic, "-") + 1, 4)
        ' The final licence is split at its first hyphen into a serial part and a network part. A
        ' value with no hyphen makes the Mid length -1 here, which Mid rejects with an exception.
        SerialLic = Mid(LicFinal, 1, InStr(1, LicFinal, "-") - 1)
        LaIP = Mid(LicFinal, InStr(1, LicFinal, "-") + 1, Len(LicFinal))
        ' Both halves are stored as hex pairs and decoded with the default seed of DesEncripta
        ' before comparison.
        SerialLic = DesEncripta(SerialLic, False)
        LaIP = DesEncripta(LaIP, False)
        ' Only the first four decoded characters are compared, matching the four kept from the
        ' user key above.
        SerialLic = Mid(SerialLic, 1, 4)

        If SerialLic = Lic Then
            LicSons = True
        Else
            LicSons = False
            MsgBox("Al parecer la clave de usuario es incorrecta, por favor, verifique lo anterior e inténtelo nuevamente", MsgBoxStyle.Critical)
        End If
        Dim LaIPsSon As Boolean

        ' A trailing "BS" on the decoded network part marks the basic edition and is stripped.
        ' Otherwise the first character is dropped and the professional edition is assumed.
        If Mid(LaIP, Len(LaIP) - 1) = "BS" Then
            LaIP = Mid(LaIP, 1, Len(LaIP) - 2)
            VersionSIABUC9 = "BASICO"
        Else
            LaIP = Mid(LaIP, 2, Len(LaIP))
            VersionSIABUC9 = "PROFESIONAL"
        End If

        LaIPLocal = IP
        IP = Replace(IP, ".", "")
        IP = Mid(IP, 1, Len(LaIP))

        If IP = LaIP Then
            LaIPsSon = True
        Else
            LaIPsSon = False
            MsgBox("Verifique que la dirección IP de esta computadora se encuentre dentro" & vbCrLf & _
                           "del segmento de red que se registro al activar su licencia de SIABUC," & vbCrLf & _
                           "ya que al parecer no conicide. Para mayor información consulte al" & vbCrLf & _
                           "departamento de soporte técnico de siabuc: soporte@biblioteca.example" & vbCrLf & vbCrLf & Space(35) & "Su ip es: " & LaIPLocal, MsgBoxStyle.Exclamation)
        End If

        ' Or is not short-circuit in VB, but both flags are already computed, so this only merges
        ' the two results into the 0/1 byte.
        If LicSons = False Or LaIPsSon = False Then
            Return 0
        End If
        Return 1
    End Function


    ''' <summary>
    ''' Passes only when both stored configuration values equal the fixed literals exactly. No
    ''' decoding or trimming beyond what the readers do is involved.
    ''' </summary>
    Public Function ValidarLicenciaPririvex() As Byte

        Dim Lic As String = ObtineCVEUsuario()
        Dim LicFinal As String = ObtineLicFinal()

        If LicFinal = "<LICENCIA_FINAL>" And Lic = "<CLAVE_USUARIO>" Then
            Return 1
        Else
            Return 0
        End If

    End Function

    ''' <summary>
    ''' Opens its own connection from the "PostgreSQLProvider" connection string. It returns the
    ''' trimmed CVEUSUARIO value, "" when the column is NULL, or Nothing when the row is absent.
    ''' </summary>
    Public Function ObtineCVEUsuario() As String
        Dim Comando As Npgsql.NpgsqlCommand
        Dim StrSql As String
        Dim ErrProc As ABCSISFault
        Dim ErrString As String
        Dim NumErr As Integer = 0
        Dim Lee As Npgsql.NpgsqlDataReader

        Try
            Using ConStral As New Npgsql.NpgsqlConnection(System.Configuration.ConfigurationManager.ConnectionStrings("PostgreSQLProvider").ConnectionString)
                ConStral.Open()
                Dim Valor As String

                StrSql = "select valor from config_siabuc.configuracion where descripcion='CVEUSUARIO'"
                Comando = New Npgsql.NpgsqlCommand(StrSql, ConStral)
                Lee = Comando.ExecuteReader

                ' Only the first matching row is read; any further rows with the same description
                ' are ignored.
                If Lee.HasRows Then
                    Lee.Read()

                    Valor = IIf(IsDBNull(Lee.Item("valor")), "", Lee.Item("valor").ToString().Trim())
                    Return Valor
                Else
                    ConStral.Close()
                    Return Nothing
                End If
            End Using

        Catch ex As Npgsql.NpgsqlException
            ' An error with code 25006 is swallowed, and the function then falls through and
            ' returns Nothing. Any other database error becomes a fault with code 4545, whose
            ' reason is Err.Description, which VB fills from the caught exception.
            If ex.Code <> 25006 Then
                ErrProc = New ABCSISFault()
                ErrProc.Operacion = "Operación ValidarLicenciaLocal"
                ErrProc.TipoProblema = ex.ToString
                Throw New FaultException(Of ABCSISFault) _
                  (ErrProc, New FaultReason(Err.Description), New FaultCode(4545))
            End If

        End Try
    End Function

    ''' <summary>
    ''' Same pattern and return rules as ObtineCVEUsuario, applied to the LICFINAL row. Its fault
    ''' also reports the operation as ValidarLicenciaLocal.
    ''' </summary>
    Public Function ObtineLicFinal() As String

        Dim Comando As Npgsql.NpgsqlCommand
        Dim StrSql As String
        Dim ErrProc As ABCSISFault
        Dim ErrString As String
        Dim NumErr As Integer = 0
        Dim Lee As Npgsql.NpgsqlDataReader

        Try
            Using ConStral As New Npgsql.NpgsqlConnection(System.Configuration.ConfigurationManager.ConnectionStrings("PostgreSQLProvider").ConnectionString)
                ConStral.Open()
                Dim Valor As String

                StrSql = "select valor from config_siabuc.configuracion where descripcion='LICFINAL'"
                Comando = New Npgsql.NpgsqlCommand(StrSql, ConStral)
                Lee = Comando.ExecuteReader

                If Lee.HasRows Then
                    Lee.Read()
                    Valor = IIf(IsDBNull(Lee.Item("valor")), "", Lee.Item("valor").ToString().Trim())
                    Return Valor
                Else
                    ConStral.Close()
                    Return Nothing
                End If
            End Using

        Catch ex As Npgsql.NpgsqlException
            If ex.Code <> 25006 Then
                ErrProc = New ABCSISFault()
                ErrProc.Operacion = "Operación ValidarLicenciaLocal"
                ErrProc.TipoProblema = ex.ToString
                Throw New FaultException(Of ABCSISFault) _
                  (ErrProc, New FaultReason(Err.Description), New FaultCode(4545))
            End If

        End Try
    End Function

    ''' <summary>
    ''' Reads Pass two characters at a time as a hex byte and XORs it with the next seed character,
    ''' cycling through the seed. The result has one character per hex pair.
    ''' </summary>
    Public Function DesEncripta(ByVal Pass As String, Optional CambioSemilla As Boolean = False) As String
        Dim sCadena As String, cSemilla As String
        Dim iSemilla As Integer = 1
        Dim cNumEncripto As String
        Dim sEncripto As String = ""
        Dim i As Integer
        Dim Ii As Integer
        Dim Iz As Integer

        ' CambioSemilla selects between two seeds that differ only in their last character. Every
        ' call in this module uses the default False.
        If CambioSemilla = True Then
            cSemilla = "%ü&/@#$A"
        Else
            cSemilla = "%ü&/@#$5"
        End If

        Ii = 1
        Iz = Len(Pass)
        ' A Pass of length 6 gives i = 1, 3, 5: three output characters, using seed positions 1, 2
        ' and 3. An odd length leaves a single trailing hex digit as the last pair.
        For i = Ii To Iz Step 2
            cNumEncripto = Mid(Pass, i, 2)
            ' The Mod keeps the seed index within 1..Len(cSemilla), so a Pass longer than twice
            ' the seed length wraps back to the first seed character.
            sCadena = Mid(cSemilla, (iSemilla - 1) Mod Len(cSemilla) + 1, 1)
            sEncripto = sEncripto & Chr(Asc(sCadena) Xor Val("&h" & cNumEncripto))
            iSemilla = iSemilla + 1
        Next
        DesEncripta = sEncripto
    End Function

    ''' <summary>
    ''' Runs on the caller's open connection and fills the thread-static weekend fields. Both the
    ''' SABADOS and DOMINGOS rows must exist, because each Read is followed by an unconditional Item
    ''' access.
    ''' </summary>
    Public Sub ObtenerFinesDSemana(ByVal ConServ As Npgsql.NpgsqlConnection)
        ' Descending order puts 'SABADOS' before 'DOMINGOS' ('S' sorts after 'D'), which is what
        ' the two reads below rely on.
        Dim LsSql As String = "SELECT valor FROM config_siabuc.configuracion WHERE descripcion = 'SABADOS' OR descripcion = 'DOMINGOS' ORDER BY descripcion DESC"
        Dim Comando As New Npgsql.NpgsqlCommand(LsSql, ConServ)
        Dim Lee As Npgsql.NpgsqlDataReader = Comando.ExecuteReader()

        Lee.Read()
        Fijos_Sabados = CStr(Lee.Item("valor"))
        Lee.Read()
        Fijos_Domingos = CStr(Lee.Item("valor"))

        Lee.Close()

    End Sub
    ''' <summary>
    ''' Doubles every apostrophe and backslash for embedding in a quoted SQL literal, e.g. O'Hara\x
    ''' becomes O''Hara\\x.
    ''' </summary>
    Public Function SQL_Sin_Apostrofe(ByVal cad As String) As String
        Dim CadSalida As String

        CadSalida = cad
        CadSalida = Replace(CadSalida, "'", "''")
        CadSalida = Replace(CadSalida, "\", "\\")
        SQL_Sin_Apostrofe = CadSalida
    End Function

    ''' <summary>
    ''' Deactivates one reservation, recording the reason and the cancelling analyst, then frees one
    ''' reservation slot for the account. True only when each UPDATE touches exactly one row.
    ''' </summary>
    Public Function CancelarLaReservacion(ByVal Quien As String, ByVal QueId As Int64, ByVal QueCta As String, ByVal LaRazon As String, ByVal ConPg As Npgsql.NpgsqlConnection) As Boolean
        Dim Comando As Npgsql.NpgsqlCommand
        Dim Resultado As Integer
        Dim Resultado2 As Integer
        Dim LsSql As String

        ' The id is concatenated as a number, while the free-text reason and analyst go in as
        ' parameters.
        LsSql = "UPDATE prestamo.reservaciones SET observaciones = @razon, activa='false', analista_consumo=@quien WHERE idreservacion = " & QueId
        Comando = New Npgsql.NpgsqlCommand(LsSql, ConPg)
        Comando.Parameters.AddWithValue("@razon", LaRazon)
        Comando.Parameters.AddWithValue("@quien", Quien)
        Resultado = Comando.ExecuteNonQuery()

        'Ahora, liberamos el espacio de hacer reservacion al usuario
        LsSql = "UPDATE catalogos.usuarios SET reserva_actuales = (reserva_actuales - 1) WHERE no_cuenta = @cta"
        Comando = New Npgsql.NpgsqlCommand(LsSql, ConPg)
        Comando.Parameters.AddWithValue("@cta", QueCta)
        Resultado2 = Comando.ExecuteNonQuery()


        ' The two updates run independently: if the second one matches no account, the first is
        ' not undone even though False is returned.
        If Resultado = 1 And Resultado2 = 1 Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Uses the database server's date rather than the web server's clock, formatted as yyyy-MM-dd
    ''' so it can be compared and embedded in SQL.
    ''' </summary>
    Public Function ObtenerFechaServer(ByVal ConPg As Npgsql.NpgsqlConnection) As String
        Dim Comando As New Npgsql.NpgsqlCommand("SELECT CURRENT_DATE", ConPg)
        ' ExecuteScalar returns an Object, which VB converts implicitly to Date here.
        Dim LaFecha As Date = Comando.ExecuteScalar()

        Comando = Nothing
        Return LaFecha.ToString("yyyy-MM-dd")
    End Function

    ''' <summary>
    ''' Advances FechaInicial by DiasAsumar working days and returns the result as yyyy-MM-dd. A day
    ''' does not count when it is listed in prestamo.no_laborables, or is a Saturday with Sabados
    ''' False, or is a Sunday with Domingos False. The start date itself is never tested.
    ''' </summary>
    Public Function CalcularFechaFinalDPrestamo(ByVal FechaInicial As String, ByVal DiasAsumar As Integer, ByVal Sabados As Boolean, ByVal Domingos As Boolean, ByVal ConPg As Npgsql.NpgsqlConnection) As String
        Dim LaFecha As Date
        Dim Comando As Npgsql.NpgsqlCommand
        Dim Lee As Npgsql.NpgsqlDataReader
        Dim i As Integer

        ' CDate parses FechaInicial using the current culture; callers pass yyyy-MM-dd strings.
        LaFecha = CDate(FechaInicial)

        ' This first reader is only opened so the loop below always has one to close; its result
        ' is never consulted.
        Comando = New Npgsql.NpgsqlCommand("SELECT dia FROM prestamo.no_laborables WHERE dia = '" & FechaInicial & "'", ConPg)
        Lee = Comando.ExecuteReader()


        ' With DiasAsumar 0 or less, the loop does not run and the start date is returned
        ' unchanged.
        For i = 1 To DiasAsumar
            ' Each counted day moves forward at least once, then keeps moving while the date is
            ' skipped. Weekday with Sunday first gives 1 for Sunday and 7 for Saturday. E.g.
            ' starting on a Friday with DiasAsumar 1, both flags False and no holidays: Saturday
            ' and Sunday are skipped and Monday is returned.
            Do
                LaFecha = LaFecha.AddDays(1)
                FechaInicial = LaFecha.ToString("yyyy-MM-dd")
                Comando = New Npgsql.NpgsqlCommand("SELECT dia FROM prestamo.no_laborables WHERE dia = '" & FechaInicial & "'", ConPg)
                If Not Lee.IsClosed Then
                    Lee.Close()
                End If
                Lee = Comando.ExecuteReader()
            Loop While Lee.HasRows Or (Weekday(LaFecha, FirstDayOfWeek.Sunday) = 7 And Not Sabados) Or (Weekday(LaFecha, FirstDayOfWeek.Sunday) = 1 And Not Domingos)
        Next

        ' The reader from the last probe is still open and must be closed before the caller reuses
        ' the connection.
        Lee.Close()
        Return LaFecha.ToString("yyyy-MM-dd")
    End Function

    ''' <summary>
    ''' Returns "OK" when the item has no active reservation, or when its reservation had already
    ''' expired and is cancelled here. Otherwise it returns a message explaining why the item cannot
    ''' be taken.
    ''' </summary>
    Public Function ChecaReservado(ByVal NumAdqui As String, ByVal PgCon As Npgsql.NpgsqlConnection) As String

        Dim StrSql As String = "SELECT idreservacion, no_adqui, fecha_fin, usuario, fecha_inicio, titulo, no_cuenta FROM prestamo.reservaciones WHERE no_adqui = @adqui AND activa = 'true'"
        Dim Comando As Npgsql.NpgsqlCommand = New Npgsql.NpgsqlCommand(StrSql, PgCon)
        Comando.Parameters.AddWithValue("@adqui", NumAdqui.Trim())
        Dim Lee As Npgsql.NpgsqlDataReader = Comando.ExecuteReader()
        Dim FechaI As Date
        Dim FechaF As Date
        Dim IniNum As Int64
        Dim IniTitulo As String
        Dim IniUsuario As String
        Dim IniExpli As String
        Dim YaNoSeReservo As Boolean
        Dim IniCta As String

        ' Only the first active reservation for the trimmed acquisition number is examined.
        If Lee.HasRows Then
            Lee.Read()
            FechaF = CType(Lee.Item("fecha_fin"), Date)
            IniNum = CType(Lee.Item("idreservacion"), Int64)
            IniUsuario = CType(Lee.Item("usuario"), String)
            IniCta = CType(Lee.Item("no_cuenta"), String)
            ' The title is trimmed, upper-cased and cut to 17 characters for the message, which
            ' then adds "...".
            IniTitulo = Left(Lee.Item("titulo").ToString().Trim().ToUpper(), 17)
            FechaI = CType(Lee.Item("fecha_inicio"), Date)
            Lee.Close()

            ' The end date goes through a yyyy-MM-dd round trip to drop any time part. The
            ' reservation counts as expired only when its last day is strictly before the server's
            ' current date.
            YaNoSeReservo = (CDate(FechaF.ToString("yyyy-MM-dd")) < CDate(ObtenerFechaServer(PgCon)))
            If YaNoSeReservo Then

                IniExpli = "La reservación del titulo " & IniTitulo & "... con No. de Adquisición " & NumAdqui.Trim() & ", se dió de baja automáticamente debido a que el usuario no efectuó el préstamo y las fechas correspondientes del " & FechaI.ToString("dd/MM/yyyy") & " al " & FechaF.ToString("dd/MM/yyyy") & " expiraron"
                ' An expired reservation is cancelled as "webusuario", with a generated reason;
                ' "OK" is returned only when both cancel updates succeed.
                YaNoSeReservo = CancelarLaReservacion("webusuario", IniNum, IniCta, IniExpli, PgCon)
                If YaNoSeReservo Then
                    Return "OK"
                Else
                    Return "Este ejemplar estaba reservado, pero no se logró cancelar la reservación automáticamente"
                End If

            Else
                ' FechaF is shown in the default Date format, not the dd/MM/yyyy used in the
                ' expiry message.
                Return "Este ejemplar esta actualmente reservado hasta el día " & FechaF & vbCrLf & "por el usuario: " & IniUsuario
            End If

        Else
            ' The reader must be closed on this path too, because the caller keeps using the same
            ' connection.
            Lee.Close()
            Return "OK"
        End If

    End Function

    ''' <summary>
    ''' Returns a DatosCuenta whose estado reports the result: "true" for valid, "3" for no such
    ''' user, "4" for a wrong NIP from the remote service, and "13" when the remote login succeeds
    ''' but the account is not in the local table.
    ''' </summary>
    Public Function ValidaUsuario(ByVal NoCta As String, ByVal NiP As String) As AutLogin.DatosCuenta
        Dim Comando As Npgsql.NpgsqlCommand
        Dim StrSql As String
        Dim SqlCta As String
        Dim ErrProc As ABCSISFault
        Dim ErrString As String
        Dim NumErr As Integer = 0
        Dim Lee As Npgsql.NpgsqlDataReader

        Try
            Using ConPg As New Npgsql.NpgsqlConnection(System.Configuration.ConfigurationManager.ConnectionStrings("PostgreSQLProvider").ConnectionString)
                ' Empty input throws here, and the outer Catch rewraps it using NumErr 4545 to
                ' select the missing-parameters message.
                If String.IsNullOrEmpty(NoCta) Or String.IsNullOrEmpty(NiP) Then
                    ErrProc = New ABCSISFault()
                    NumErr = 4545
                    Throw New FaultException(Of ABCSISFault)(ErrProc)

                End If
                'Agregando el autenticador de WebService
                Dim UrlSer As String = ""
                ' wss.txt in the application folder holds the login service URL, or "NO" for
                ' local-only checking.
                Dim RutaWss As String = AppDomain.CurrentDomain.BaseDirectory + "\wss.txt"
                Dim LectorWss = New System.IO.StreamReader(RutaWss)
                Dim Liner As String = ""
                ' Each line read overwrites UrlSer, so the last non-null line of the file wins; an
                ' empty file leaves "".
                Do

                    Liner = LectorWss.ReadLine

                    If Liner IsNot Nothing Then

                        UrlSer = Liner

                    End If
                Loop While Liner IsNot Nothing
                LectorWss.Close()

                ' In local mode, the account and NIP must match a row in catalogos.usuarios; this
                ' branch never produces "4" or "13".
                If UrlSer = "NO" Then
                    Dim Usuario = New AutLogin.DatosCuenta

                    ConPg.Open()
                    SqlCta = NoCta.Trim()
                    StrSql = "SELECT nip FROM catalogos.usuarios WHERE no_cuenta = @cta And nip= @nip"
                    Comando = New Npgsql.NpgsqlCommand(StrSql, ConPg)
                    Comando.Parameters.AddWithValue("@cta", SqlCta)
                    Comando.Parameters.AddWithValue("@nip", NiP)
                    Lee = Comando.ExecuteReader
                    If Lee.HasRows Then
                        Lee.Read()
                        Usuario.estado = "true"
                        Return Usuario
                    Else
                        Usuario.estado = "3"
                        Return Usuario
                    End If
                Else
                    ' In remote mode, the external login service decides first, using the URL from
                    ' the file.
                    Dim ProxyLogin = New AutLogin.ServicioLogin()
                    Dim Usuario = New AutLogin.DatosCuenta
                    ProxyLogin.Url = UrlSer
                    Usuario = ProxyLogin.autByLoginCorreo("siabuc", "<CLAVE_SERVICIO>", NoCta, NiP)

                    ' A successful remote login must still be backed by a local row with the same
                    ' account and NIP, or estado becomes "13".
                    If Usuario.estado = "true" Then
                        ConPg.Open()
                        SqlCta = NoCta.Trim()
                        StrSql = "SELECT nip FROM catalogos.usuarios WHERE no_cuenta = @cta And nip= @nip"
                        Comando = New Npgsql.NpgsqlCommand(StrSql, ConPg)
                        Comando.Parameters.AddWithValue("@cta", SqlCta)
                        Comando.Parameters.AddWithValue("@nip", NiP)
                        Lee = Comando.ExecuteReader
                        If Lee.HasRows Then

                            ConPg.Close()

                            Return Usuario
                        Else
                            ConPg.Close()
                            Usuario.estado = "13"
                            Return Usuario
                        End If
                    ElseIf Usuario.estado = "4" Then
                        Return Usuario
                    ElseIf Usuario.estado = "3" Then
                        Return Usuario
                    End If
                End If
            End Using
        Catch ex As Exception
            ' Every failure, including a missing wss.txt or an unreachable login service, leaves
            ' as a FaultException. Its code is 4545 only for empty input and 0 otherwise.
            ErrProc = New ABCSISFault()
            If NumErr = 4545 Then
                ErrString = "Faltan valores en los parámetros de la operación ValidaUsuario"
            Else
                ErrString = Err.Description
            End If
            ErrProc.Operacion = "Operación ValidaUsuario"
            ErrProc.TipoProblema = ex.ToString
            Throw New FaultException(Of ABCSISFault) _
              (ErrProc, New FaultReason(ErrString), New FaultCode(NumErr))
        End Try

    End Function
    ''' <summary>
    ''' Creates a web reservation for an item if the user is valid and under the group's limit. With
    ''' EsPrestamo True, the item must be on loan and the reservation period is counted from its due
    ''' date; otherwise it must exist in the catalogue and is counted from today. Returns a
    ''' user-facing message in every case.
    ''' </summary>
    Public Function SiSePuedeReservar(ByVal NumAdqui As String, ByVal NumCta As String, _
 ByVal ElNIP As String, ByVal EsPrestamo As Boolean, ByVal LaConexion As Npgsql.NpgsqlConnection, ByVal LaBiblio As Int64) As String

        Dim ValoresUsuario As AutLogin.DatosCuenta
        Dim StrSql As String
        Dim NumDias As Integer
        Dim FechaFinal As String
        Dim FechaInicial As Date
        Dim FechaFinal_FechaServidor As String
        Dim Comando As Npgsql.NpgsqlCommand
        Dim Lee As Npgsql.NpgsqlDataReader
        Dim TitEjem As String
        Dim AutorEjem As String
        Dim ClasifEjem As String
        Dim NomUsuario As String
        Dim Resultado As Integer
        Dim Resultado2 As Integer

        ' ValidaUsuario opens its own connection; everything after this runs on the caller's
        ' LaConexion.
        ValoresUsuario = ValidaUsuario(NumCta, ElNIP)

        If ValoresUsuario.estado = "4" Then
            Return "El NIP es incorrecto"
        End If
        If ValoresUsuario.estado = "3" Then
            Return "No existe ese usuario"
        End If
        If ValoresUsuario.estado = "13" Then
            Return "No esta el usuario en esa biblioteca"
        End If

        'Checando las reservas actuales del usuario vs las reservas permitidas
        StrSql = "SELECT usuario.nombre, usuario.reserva_actuales AS actuales, grupo.descripcion, grupo.reservaciones AS permitidas, grupo.dias_reservacion AS duracion_reservacion FROM catalogos.usuarios AS usuario, catalogos.grupos AS grupo WHERE usuario.no_grupo = grupo.no_grupo AND usuario.no_cuenta = @cta"
        ' Joins the user with its group to get the current and allowed reservation counts and the
        ' reservation length in days.
        Comando = New Npgsql.NpgsqlCommand(StrSql, LaConexion)
        Comando.Parameters.AddWithValue("@cta", NumCta)
        Lee = Comando.ExecuteReader

        If Lee.HasRows Then
            Lee.Read()
            ' A user at or above the limit is refused, e.g. a group allowing 3 with 3 current
            ' reservations.
            If Lee.Item("actuales") >= Lee.Item("permitidas") Then
                Return "Solamente estan permitidas " & Lee.Item("permitidas") & " reservaciones para el grupo: " & Lee.Item("descripcion")
            Else
                NomUsuario = CStr(Lee.Item("nombre"))
                NumDias = CType(Lee.Item("duracion_reservacion"), Integer)
                Lee.Close()

                ' For a loaned item the source is the active loan, whose f_entrega gives the start
                ' of the reservation period.
                If EsPrestamo Then
                    StrSql = "SELECT titulo, autor, clasificacion, no_adqui, f_entrega FROM prestamo.prestamos WHERE no_adqui = @adqui"
                Else
                    StrSql = "SELECT titulo, autor, clasificacion, no_adqui FROM analisis.fichas, analisis.ejemplares WHERE ejemplares.idficha = fichas.idficha AND ejemplares.no_adqui = @adqui"
                End If

                Comando = New Npgsql.NpgsqlCommand(StrSql, LaConexion)
                Comando.Parameters.AddWithValue("@adqui", NumAdqui)
                Lee = Comando.ExecuteReader

                If Lee.HasRows Then
                    Lee.Read()
                    TitEjem = IIf(IsDBNull(Lee.Item("titulo")), "", Lee.Item("titulo").ToString().Trim())
                    AutorEjem = IIf(IsDBNull(Lee.Item("autor")), "", Lee.Item("autor").ToString().Trim())
                    ClasifEjem = IIf(IsDBNull(Lee.Item("clasificacion")), "", Lee.Item("clasificacion").ToString().Trim())
                    If EsPrestamo Then
                        FechaInicial = CDate(Lee.Item("f_entrega").ToString())
                        ' The round trip through a short date string drops the time of day from
                        ' the due date.
                        FechaInicial = CDate(FormatDateTime(FechaInicial, DateFormat.ShortDate))
                        FechaFinal_FechaServidor = FechaInicial.ToString("yyyy-MM-dd")
                        Lee.Close()
                    Else
                        'FechaInicial para reservar y convertirlo en préstamo
                        Lee.Close()
                        FechaFinal_FechaServidor = ObtenerFechaServer(LaConexion)
                    End If

                    'Ahora obtendremos los fijos de fines de semana para sacar el calculo
                    ' precisamente de la FechaFinal y con ello poder proceder
                    'a la inserción de la reservación y un incremento de una unidad en las 
                    'reservaciones actuales del usuario que está reservando
                    Fijos_Domingos = ""
                    ' Cleared before reloading, because the fields are thread-static and could
                    ' still hold values from an earlier call on this thread.
                    Fijos_Sabados = ""
                    ObtenerFinesDSemana(LaConexion)
                Else
                    'No hay nada con ese número de adquisición
                    Lee.Close()
                    Return "No se encontró la información correspondiente al ejemplar " & NumAdqui
                End If
                ' The weekend strings are implicitly converted to the Boolean parameters, so the
                ' stored values must be text that VB can convert to Boolean. The group's day count
                ' sets the span.
                FechaFinal = CalcularFechaFinalDPrestamo(FechaFinal_FechaServidor, NumDias, Fijos_Sabados, Fijos_Domingos, LaConexion)
                'codigo insercion reservacion'
                StrSql = "INSERT INTO prestamo.reservaciones (no_adqui, no_cuenta, fecha_fin, fecha_inicio, analista_reservo, titulo, autor, clasificacion, usuario, web, idbiblioteca) VALUES (@adqui, @cta, '" & FechaFinal & "', '" & ObtenerFechaServer(LaConexion) & "', 'webusuario', @titulo, @autor, @clasif, @usuario, true," & LaBiblio & ")"
                ' The start date is the server date even for a loaned item; only the end date is
                ' derived from the loan's due date.
                Comando = New Npgsql.NpgsqlCommand(StrSql, LaConexion)
                Comando.Parameters.AddWithValue("@adqui", NumAdqui)
                Comando.Parameters.AddWithValue("@cta", NumCta)
                Comando.Parameters.AddWithValue("@titulo", TitEjem)
                Comando.Parameters.AddWithValue("@autor", AutorEjem)
                Comando.Parameters.AddWithValue("@clasif", ClasifEjem)
                Comando.Parameters.AddWithValue("@usuario", NomUsuario)

                Resultado = Comando.ExecuteNonQuery()

                ' The user's counter is recomputed from the active reservations instead of simply
                ' incremented, which also corrects any earlier drift.
                StrSql = "UPDATE catalogos.usuarios SET reserva_actuales = (select count(*) from prestamo.reservaciones where no_cuenta=@cta and activa=true) WHERE no_cuenta = @cta"
                Comando = New Npgsql.NpgsqlCommand(StrSql, LaConexion)
                Comando.Parameters.AddWithValue("@cta", NumCta)
                Resultado2 = Comando.ExecuteNonQuery()

                ' Success requires exactly one inserted row and exactly one updated user row.
                If Resultado = 1 And Resultado2 = 1 Then
                    Return "Reservación con Exito!!"

                Else
                    Return "No se hizo la reservación"

                    'Problemas para insertar la reservación
                End If

            End If

        Else
            ' This branch runs when the account has no user-and-group row, even though
            ' ValidaUsuario already accepted it.
            Lee.Close()
            Return "No se encontró el usuario en la base de datos ó el NIP es incorrecto."

            'el usuario no existe
        End If


    End Function


End Module
