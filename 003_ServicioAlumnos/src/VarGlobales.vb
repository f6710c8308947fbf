Imports System.ServiceModel
Imports Npgsql
Imports System.Configuration
Imports System.Net

Module VarGlobales
    Public VersionSIABUC9 As String
    <ThreadStatic()> Public Fijos_Sabados As String
    <ThreadStatic()> Public Fijos_Domingos As String

    Public Function ValidarLicenciaLocal() As Byte
        Dim cvu As String
        Dim Lic As String
        Dim iplocal As String
        Dim ModuloPSRV As String
        Dim ModuloPS As String
        Dim IpEquipo As String

        Dim GoodCVU As Boolean
        Dim GoodIP As Boolean

        Dim myip As String

        cvu = VarGlobales.ObtineCVEUsuario
        Lic = VarGlobales.ObtineLicFinal
        iplocal = System.Net.Dns.GetHostName()
        Dim PersonalIP As IPHostEntry = System.Net.Dns.GetHostEntry(iplocal)
        Dim addr As IPAddress
        For Each addr In PersonalIP.AddressList
            If addr.AddressFamily = System.Net.Sockets.AddressFamily.InterNetwork Then
                myip = addr.ToString
            End If
        Next addr

        cvu = Microsoft.VisualBasic.Trim(cvu)
        Lic = Microsoft.VisualBasic.Trim(Lic)

        'El CVE de la licencia esta compuesto por 4 partes:
        'CVEUsuario-ModuloPublicoServ-ModuloPublicos-IPLocal
        cvu = Microsoft.VisualBasic.Mid(cvu, InStrRev(cvu, "-") + 1, 4)
        ModuloPSRV = Microsoft.VisualBasic.Mid(Lic, 1, InStr(1, Lic, "-") - 1)
        ModuloPS = Microsoft.VisualBasic.Mid(Lic, InStr(1, Lic, "-") + 1, Microsoft.VisualBasic.Len(Lic))

        ModuloPSRV = VarGlobales.DesEncripta(ModuloPSRV)
        ModuloPS = VarGlobales.DesEncripta(ModuloPS)
        ModuloPSRV = Microsoft.VisualBasic.Mid(ModuloPSRV, 1, 4)

        If ModuloPSRV = cvu Then
            GoodCVU = True
        Else
            GoodCVU = False
            MsgBox("Al parecer la clave de usuario es incorrecta, por favor, verifique lo anterior e inténtelo nuevamente", MsgBoxStyle.Critical)
        End If

        'Aquí solo se aplica un mid para comprobar la verzion del SIABUC
        If Mid(ModuloPS, Len(ModuloPS) - 1) = "BS" Then
            ModuloPS = Microsoft.VisualBasic.Mid(ModuloPS, 1, Microsoft.VisualBasic.Len(ModuloPS) - 2)
            VersionSIABUC9 = "BASICO"
        Else
            ModuloPS = Microsoft.VisualBasic.Mid(ModuloPS, 2, Microsoft.VisualBasic.Len(ModuloPS))
            VersionSIABUC9 = "PROFESIONAL"
        End If

        IpEquipo = myip
        myip = Replace(myip, ".", "")
        myip = Microsoft.VisualBasic.Mid(myip, 1, Microsoft.VisualBasic.Len(ModuloPS))

        If myip = ModuloPS Then  ' si la licencia de la IP es la misma que la de la ip registrada en el archivo de configuración,
            GoodIP = True      ' entonces puedo continuar con la validación para asegurar que se encuentar dentro del mismo segmento de red.
        Else
            GoodIP = False
            MsgBox("Verifique que la dirección IP de esta computadora se encuentre dentro" & vbCrLf & _
                   "del segmento de red que se registro al activar su licencia de SIABUC," & vbCrLf & _
                   "ya que al parecer no conicide. Para mayor información consulte al" & vbCrLf & _
                   "departamento de soporte técnico de siabuc: soporte@biblioteca.example" & vbCrLf & vbCrLf & Space(35) & "Su ip es: " & IpEquipo, MsgBoxStyle.Exclamation)
        End If

        If Not GoodCVU Or Not GoodIP Then
            Return 0 'Si su licencia no es válida
        Else
            Return 1 'Su licencia es válida
        End If

    End Function

    Public Function ObtineCVEUsuario() As String
        Dim cvu As String
        Dim Dr As NpgsqlDataReader
        Dim Cmd As NpgsqlCommand
        Dim Sql As String
        Dim VerSIABUC As Integer = 0

        Try
            Using Cn As New NpgsqlConnection(ConfigurationManager.ConnectionStrings("PostgreSQLProvider").ConnectionString)
                Cn.Open()
                Sql = "select valor from config_siabuc.configuracion where descripcion='CVEUSUARIO'"
                Cmd = New NpgsqlCommand(Sql, Cn)
                Dr = Cmd.ExecuteReader()
                If Dr.HasRows Then
                    Dr.Read()
                    cvu = IIf(IsDBNull(Dr("valor")), "", Dr("valor").ToString.Trim)
                    Return cvu
                End If
                Cn.Close()
                Return Nothing
            End Using
        Catch x As NpgsqlException
            If x.Code <> "25006" Then
                Dim myfault As New ABCSISFault
                myfault.Operacion = "Operación ValidarLicenciaLocal"
                myfault.TipoProblema = x.ToString
                Throw New FaultException(Of ABCSISFault)(myfault, New FaultReason(Err.Description), New FaultCode(4545))
                'There was a problem executing the query...
            End If
        End Try
    End Function

    Public Function ObtineLicFinal() As String
        Dim lic As String
        Dim Dr As NpgsqlDataReader
        Dim Cmd As NpgsqlCommand
        Dim Sql As String
        Dim VerSIABUC As Integer = 0

        Try
            Using Cn As New NpgsqlConnection(ConfigurationManager.ConnectionStrings("PostgreSQLProvider").ConnectionString)
                Cn.Open()
                Sql = "select valor from config_siabuc.configuracion where descripcion='LICFINAL'"
                Cmd = New NpgsqlCommand(Sql, Cn)
                Dr = Cmd.ExecuteReader()
                If Dr.HasRows Then
                    Dr.Read()
                    lic = IIf(IsDBNull(Dr("valor")), "", Dr("valor").ToString.Trim)
                    Return lic
                End If
                Cn.Close()
                Return Nothing
            End Using
        Catch x As NpgsqlException
            If x.Code <> "25006" Then
                Dim myfault As New ABCSISFault
                myfault.Operacion = "Operación ValidarLicenciaLocal"
                myfault.TipoProblema = x.ToString
                Throw New FaultException(Of ABCSISFault)(myfault, New FaultReason(Err.Description), New FaultCode(4545))
                'There was a problem executing the query...
            End If
        End Try
    End Function

    Public Function DesEncripta(ByVal Pass As String, Optional ByVal CambioSemilla As Boolean = False) As String
        Dim Semilla As String
        Dim Salida As String
        Dim CadTemp As String
        Dim CadTemp1 As String
        Dim i As Integer
        Dim NumLetra As Integer

        If CambioSemilla Then
            Semilla = "<SEMILLA_ALTERNA>"
        Else
            Semilla = "<SEMILLA>"
        End If

        Salida = ""
        NumLetra = 1
        'Codificación de la clave (Palabra)
        For i = 1 To Len(Pass) Step 2
            CadTemp = Mid(Pass, i, 2)
            CadTemp1 = Mid(Semilla, ((NumLetra - 1) Mod Len(Semilla)) + 1, 1)
            Salida = Salida & Chr(Asc(CadTemp1) Xor Val("&h" & CadTemp))

            NumLetra = NumLetra + 1
        Next
        DesEncripta = Salida
    End Function

    Public Sub ObtenerFinesDSemana(ByVal ConServ As NpgsqlConnection)
        Dim Cmd As NpgsqlCommand
        Dim Dr As NpgsqlDataReader
        Dim Sql As String

        Sql = "SELECT valor FROM config_siabuc.configuracion WHERE descripcion = 'SABADOS' OR descripcion = 'DOMINGOS' ORDER BY descripcion DESC"
        Cmd = New NpgsqlCommand(Sql, ConServ)
        Dr = Cmd.ExecuteReader

        'El query ordena la descripción de mayor a menor, así que
        'siempre manda primero el sábado y luego el domingo
        Fijos_Sabados = ""
        Fijos_Domingos = ""

        While Dr.Read
            If Fijos_Sabados = "" Then
                Fijos_Sabados = Dr("valor")
            ElseIf Fijos_Domingos = "" Then
                Fijos_Domingos = Dr("valor")
            End If
        End While
        Dr.Close()
    End Sub

    Public Function SQL_Sin_Apostrofe(ByVal cad As String) As String
        Dim cadtmp As String
        cadtmp = cad

        'Duplicar apostrofes
        cadtmp = Replace(cadtmp, "'", "''")

        'Duplicar cada diagonal invertida para que no de error al introducirlo en la SQL
        cadtmp = Replace(cadtmp, "\", "\\")

        SQL_Sin_Apostrofe = cadtmp
    End Function

    Public Function CancelarLaReservacion(ByVal Quien As String, ByVal QueId As Long, ByVal QueCta As String, ByVal LaRazon As String, ByVal ConPg As NpgsqlConnection) As Boolean
        'Esta función maneja dos objetos tipo SQL
        Dim CmdPg As NpgsqlCommand
        Dim LaSQL As String
        Dim Valor1 As Integer
        Dim Valor2 As Integer

        'Define SQL *******************************************************
        LaSQL = "UPDATE prestamo.reservaciones SET observaciones = @razon, activa='false', analista_consumo=@quien WHERE idreservacion = @idreserva"
        CmdPg = New NpgsqlCommand(LaSQL, ConPg)
        CmdPg.Parameters.AddWithValue("@razon", If(LaRazon, ""))
        CmdPg.Parameters.AddWithValue("@quien", If(Quien, ""))
        CmdPg.Parameters.AddWithValue("@idreserva", QueId)
        Valor1 = CmdPg.ExecuteNonQuery

        'Define SQL *********************************************************
        LaSQL = "UPDATE catalogos.usuarios SET reserva_actuales = (reserva_actuales - 1) WHERE no_cuenta = @cuenta"
        CmdPg = New NpgsqlCommand(LaSQL, ConPg)
        CmdPg.Parameters.AddWithValue("@cuenta", If(QueCta, ""))
        Valor2 = CmdPg.ExecuteNonQuery

        If Valor1 = 1 And Valor2 = 1 Then
            Return True
        Else
            Return False
        End If

    End Function
    Public Function CancelarLaReservacion2(ByVal Quien As String, ByVal QueAdqui As String, ByVal QueCta As String, ByVal LaRazon As String, ByVal ConPg As NpgsqlConnection, ByVal biblio As Integer) As Boolean
        'Esta función maneja dos objetos tipo SQL
        Dim CmdPg As NpgsqlCommand
        Dim LaSQL As String
        Dim Valor1 As Integer
        Dim Valor2 As Integer

        '-----------Nuevo sólo cancela una reserva cuya siguiente condición se cumpla -------------
        LaSQL = "UPDATE prestamo.reservaciones SET observaciones = @razon, activa='false', analista_consumo=@quien WHERE no_cuenta = @cuenta AND no_adqui=@adqui AND activa='true' AND idbiblioteca=@biblio"
        CmdPg = New NpgsqlCommand(LaSQL, ConPg)
        CmdPg.Parameters.AddWithValue("@razon", If(LaRazon, ""))
        CmdPg.Parameters.AddWithValue("@quien", If(Quien, ""))
        CmdPg.Parameters.AddWithValue("@cuenta", If(QueCta, ""))
        CmdPg.Parameters.AddWithValue("@adqui", If(QueAdqui, ""))
        CmdPg.Parameters.AddWithValue("@biblio", biblio)
        Valor1 = CmdPg.ExecuteNonQuery

        'Define SQL *********************************************************
        LaSQL = "UPDATE catalogos.usuarios SET reserva_actuales = (reserva_actuales - 1) WHERE no_cuenta = @cuenta"
        CmdPg = New NpgsqlCommand(LaSQL, ConPg)
        CmdPg.Parameters.AddWithValue("@cuenta", If(QueCta, ""))
        If Valor1 = 1 Then Valor2 = CmdPg.ExecuteNonQuery

        If Valor1 = 1 And Valor2 = 1 Then
            Return True
        Else
            Return False
        End If

    End Function

    Public Function ChecaReservado(ByVal NumAdqui As String, ByVal PgCon As NpgsqlConnection) As String
        Dim OrdenSQL As String
        OrdenSQL = "SELECT "
        OrdenSQL += "idreservacion, "
        OrdenSQL += "no_adqui, "
        OrdenSQL += "fecha_fin, "
        OrdenSQL += "usuario, "
        OrdenSQL += "fecha_inicio, "
        OrdenSQL += "titulo, "
        OrdenSQL += "no_cuenta "
        OrdenSQL += "FROM prestamo.reservaciones "
        OrdenSQL += "WHERE no_adqui = @adqui AND activa = 'true'"
        Dim Cmd As New NpgsqlCommand(OrdenSQL, PgCon)
        Cmd.Parameters.AddWithValue("@adqui", NumAdqui.Trim)
        Dim DrReservacion As NpgsqlDataReader = Cmd.ExecuteReader
        Dim FechaFinal As Date
        Dim FechaInicio As Date
        Dim LaCuenta As String
        Dim QuePersona As String
        Dim PorQue As String
        Dim ParaWhere As Long

        If DrReservacion.HasRows Then
            'Aquí hay info, capturela y cierre el cursor
            DrReservacion.Read()
            FechaFinal = DrReservacion("fecha_fin")
            ParaWhere = DrReservacion("idreservacion")
            QuePersona = DrReservacion("usuario")
            LaCuenta = DrReservacion("no_cuenta")
            PorQue = Microsoft.VisualBasic.Left(DrReservacion("titulo").ToString.Trim.ToUpper, 17)
            FechaInicio = DrReservacion("fecha_inicio")
            DrReservacion.Close()

            'Ahora compara
            'Reservaciones futuras no serán molestadas Nota: Solamente compara, no hay asignación
            If CDate(FechaFinal.ToString("yyyy-MM-dd")) >= CDate(ObtenerFechaServer(PgCon)) Then
                'Hay reservación para el material y la fecha es válida, inserte el mensaje de reservación
                'a exhibir
                Return "Este ejemplar esta actualmente reservado hasta el día " & FechaFinal & vbNewLine & "por el usuario: " & QuePersona
            Else
                'Se hizo una reservación al libro pero la fecha debe dar de baja, esto debido a que la 
                'fecha final de reservacion ya expiró y el usuario no efectúo el préstamo del libro en ese
                'periodo

                Dim Razon As String
                Dim Resultado2 As Boolean
                'Hay reservación pero la fecha de préstamo ha caducado, por tanto puede ser borrado el 
                'apartado y avisar al usuario
                Razon = "La reservación del titulo " & PorQue & "... con No. de Adquisición " & NumAdqui.Trim & ", se dió de baja automáticamente debido a que el usuario no efectuó el préstamo y las fechas correspondientes del " & FechaInicio.ToString("dd/MM/yyyy") & " al " & FechaFinal.ToString("dd/MM/yyyy") & " expiraron"

                Resultado2 = CancelarLaReservacion("webusuario", ParaWhere, LaCuenta, Razon, PgCon)

                If Resultado2 Then
                    Return "OK"
                Else
                    Return "Este ejemplar estaba reservado, pero no se logró cancelar la reservación automáticamente"
                End If
            End If

        Else
            'Nadie ha reservado el material, cierre el cursor
            DrReservacion.Close()
            Return "OK"
        End If
    End Function

    Public Function ObtenerFechaServer(ByVal ConPg As NpgsqlConnection) As String
        Dim ValorServer As Date
        Dim CmdFecha As New NpgsqlCommand("SELECT CURRENT_DATE", ConPg)
        ValorServer = CmdFecha.ExecuteScalar
        CmdFecha = Nothing
        Return ValorServer.ToString("yyyy-MM-dd")
    End Function

    Public Function CalcularFechaFinalDPrestamo(ByVal FechaInicial As String, ByVal DiasAsumar As Integer, ByVal Sabados As Boolean, ByVal Domingos As Boolean, ByVal ConPg As NpgsqlConnection) As String
        'Variables utilizadas
        Dim LaFechaInicial As Date
        Dim CorFech As NpgsqlCommand
        Dim DrFech As NpgsqlDataReader
        Dim Contador As Integer

        LaFechaInicial = FechaInicial

        CorFech = New NpgsqlCommand("SELECT dia FROM prestamo.no_laborables WHERE dia = CAST(@dia AS date)", ConPg)
        CorFech.Parameters.AddWithValue("@dia", If(FechaInicial, ""))

        DrFech = CorFech.ExecuteReader
        Contador = 1

        While Contador <= DiasAsumar

            'Necesitamos asumir 1 día
            LaFechaInicial = LaFechaInicial.AddDays(1)
            FechaInicial = LaFechaInicial.ToString("yyyy-MM-dd")

            'Necesitamos validar ahora la próxima fecha
            CorFech = New NpgsqlCommand("SELECT dia FROM prestamo.no_laborables WHERE dia = CAST(@dia AS date)", ConPg)
            CorFech.Parameters.AddWithValue("@dia", FechaInicial)

            If Not DrFech.IsClosed Then DrFech.Close()

            DrFech = CorFech.ExecuteReader

            If DrFech.HasRows OrElse ((Microsoft.VisualBasic.Weekday(LaFechaInicial, Microsoft.VisualBasic.FirstDayOfWeek.Sunday) = 7 And Sabados = 0) Or (Microsoft.VisualBasic.Weekday(LaFechaInicial, Microsoft.VisualBasic.FirstDayOfWeek.Sunday) = 1 And Domingos = 0)) Then
                'Se encuentra en la tabla de no laborables, entonces
                'vuelva a brincar días
            Else
                Contador = Contador + 1
            End If
        End While

        CorFech = Nothing
        If Not DrFech.IsClosed Then DrFech.Close()

        'Devolverá la fecha de próximo préstamo
        Return LaFechaInicial.ToString("yyyy-MM-dd")

    End Function

    Public Function CalcularDiasMultados(ByVal FechaInicial As String, ByVal DiasDiferencia As Integer, ByVal Sabados As Boolean, ByVal Domingos As Boolean, ByVal ConPg As NpgsqlConnection) As Integer
        'Variables utilizadas
        Dim Sumatoria As Integer = 0
        Dim LaFechaInicial As Date
        Dim CorFech As NpgsqlCommand
        Dim DrFech As NpgsqlDataReader
        Dim Contador As Integer

        LaFechaInicial = FechaInicial

        CorFech = New NpgsqlCommand("SELECT dia FROM prestamo.no_laborables WHERE dia = CAST(@dia AS date)", ConPg)
        CorFech.Parameters.AddWithValue("@dia", If(FechaInicial, ""))
        DrFech = CorFech.ExecuteReader
        Contador = 1

        While Contador <= DiasDiferencia

            'Necesitamos asumir 1 día
            LaFechaInicial = LaFechaInicial.AddDays(1)
            FechaInicial = LaFechaInicial.ToString("yyyy-MM-dd")

            'Necesitamos validar ahora la próxima fecha
            CorFech = New NpgsqlCommand("SELECT dia FROM prestamo.no_laborables WHERE dia = CAST(@dia AS date)", ConPg)
            CorFech.Parameters.AddWithValue("@dia", FechaInicial)

            If Not DrFech.IsClosed Then DrFech.Close()

            DrFech = CorFech.ExecuteReader

            If Not DrFech.HasRows Then
                If Microsoft.VisualBasic.Weekday(LaFechaInicial, Microsoft.VisualBasic.FirstDayOfWeek.Sunday) <> 7 And Microsoft.VisualBasic.Weekday(LaFechaInicial, Microsoft.VisualBasic.FirstDayOfWeek.Sunday) <> 1 Then
                    Sumatoria = Sumatoria + 1
                End If
                If (Microsoft.VisualBasic.Weekday(LaFechaInicial, Microsoft.VisualBasic.FirstDayOfWeek.Sunday) = 7 And Sabados = True) Or (Microsoft.VisualBasic.Weekday(LaFechaInicial, Microsoft.VisualBasic.FirstDayOfWeek.Sunday) = 1 And Domingos = True) Then Sumatoria = Sumatoria + 1
            End If

            Contador = Contador + 1
        End While

        'Cerrar liberar recursos
        CorFech = Nothing
        If Not DrFech.IsClosed Then DrFech.Close()

        Return Sumatoria

    End Function

    Public Function RenovarEjemplar(ByVal NoAdq As String, ByVal NvaFecha As String, ByVal Id_Prestamo As Long, ByVal ConServidor As NpgsqlConnection) As Boolean
        'Con la información del numero de adquisición, se hará un UPDATE en la 
        'tabla de prestamos actuales para cambiar la fecha de entrega con respecto
        'a la nueva fecha recibida.

        'Actualización logica de web

        'Requerimientos:
        'No se debe cambiar el estado de pendiente puesto la renovación también 
        'será visible en el futuro para el SIABUC de escritorio.
        'El usuario debe contar con su tarjeta de renovaciones libre
        'El usuario debe estar activo o pendiente
        'Actualiza la fecha
        'Ingresa registro en la tabla histórica de renovaciones

        '**********************************************
        Dim Valor As Integer = 0
        Dim CmdServ As NpgsqlCommand
        Dim LaSQL As String

        LaSQL = "INSERT INTO prestamo.renovaciones " & _
                "(analista, fecha, idprestamo) VALUES (" & _
                "'webusuario', CAST(@fecha AS timestamp), @idprestamo)"

        CmdServ = New NpgsqlCommand(LaSQL, ConServidor)
        CmdServ.Parameters.AddWithValue("@fecha", ObtenerFechaServer(ConServidor) & " " & ObtenerHrServer(ConServidor))
        CmdServ.Parameters.AddWithValue("@idprestamo", Id_Prestamo)
        Valor = CmdServ.ExecuteNonQuery

        '**********************************************
        Dim Valor2 As Integer = 0
        Dim UltFolio As Long = ObtieneUltimoFolio("prestamo.renovaciones_idrenovacion_seq", ConServidor)

        LaSQL = "UPDATE prestamo.prestamos SET renovaciones = renovaciones + 1, f_entrega = CAST(@fecha AS timestamp), folio_renovacion = @folio, analista_renovo = 'webusuario' WHERE no_adqui = @adqui"

        CmdServ = New NpgsqlCommand(LaSQL, ConServidor)
        CmdServ.Parameters.AddWithValue("@fecha", If(NvaFecha, ""))
        CmdServ.Parameters.AddWithValue("@folio", UltFolio)
        CmdServ.Parameters.AddWithValue("@adqui", If(NoAdq, ""))
        Valor2 = CmdServ.ExecuteNonQuery

        '**********************************************
        If Valor = 1 And Valor2 = 1 Then
            Return True
        Else
            Return False
        End If
    End Function


    Public Function ObtieneUltimoFolio(ByVal LaSecuencia As String, ByVal ConServ As NpgsqlConnection) As Long
        Dim Ult As Long
        Dim Sql As String
        Dim Cmd As NpgsqlCommand
        Dim Dr As NpgsqlDataReader
        Sql = "SELECT currval('" & LaSecuencia & "') AS last_value"
        Cmd = New NpgsqlCommand(Sql, ConServ)
        Dr = Cmd.ExecuteReader
        If Dr.HasRows Then
            Dr.Read()
            Ult = IIf(IsDBNull(Dr("last_value")), 1, Dr("last_value"))
        Else
            Ult = 0
        End If
        Dr.Close()
        Return Ult
    End Function

    Public Function ObtenerHrServer(ByVal ConexionPg As NpgsqlConnection) As String
        'Esta función utiliza formato original

        'Variables utilizadas para ubicar fecha del servidor
        Dim HoraServidor As Date
        Dim CmdHora As New NpgsqlCommand("SELECT to_char(CURRENT_TIMESTAMP,'HH24:MI:SS') AS hora", ConexionPg)

        'Poblando valor de fecha de servidor
        Dim DrHora As NpgsqlDataReader
        DrHora = CmdHora.ExecuteReader

        If DrHora.HasRows Then
            DrHora.Read()
            HoraServidor = DrHora("hora")
            DrHora.Close()
            Return HoraServidor.ToString("HH:mm:ss")
        Else
            DrHora.Close()
            Return TimeOfDay
        End If

    End Function

End Module
