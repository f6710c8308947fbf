''' <summary>
''' IAlumno called over HTTP through the hosted service, as the web catalogue calls it. Every
''' operation but ABCSIS_Version first checks the local licence, which this database does not hold.
''' </summary>
Public Class AlumnoTests
    ''' <summary>
    ''' Used only afterwards, to check that the refused registration wrote no row.
    ''' </summary>
    Private Const Conexion As String = "Server=127.0.0.1;Port=5433;Database=biblioteca;User Id=postgres;Password=x;"

    ''' <summary>
    ''' xUnit builds a new instance of the class for each test, so each test gets its own channel.
    ''' </summary>
    Private ReadOnly alumno As IAlumno = New ChannelFactory(Of IAlumno)(New BasicHttpBinding(), New EndpointAddress("http://127.0.0.1:8082/Alumno.svc")).CreateChannel()

    <Fact>
    Public Sub ABCSIS_Version_DevuelveLaVersion()
        Assert.Equal("ABCSIS Version: 1.38", alumno.ABCSIS_Version())
    End Sub

    <Fact>
    Public Sub SinLicencia_CadaOperacionSeRechaza()
        ' Each entry pairs an operation name with one call, so a failed assertion names the
        ' operation that was not refused.
        Dim operaciones As New Dictionary(Of String, Action) From {
            {"ValidaUsuario", Sub() alumno.ValidaUsuario("20260001", "1234")},
            {"ValidaUsuario2", Sub() alumno.ValidaUsuario2("20260001", "1234")},
            {"VAdeudo", Sub() alumno.VAdeudo("20260001")},
            {"VMulta", Sub() alumno.VMulta("20260001")},
            {"ListarReservados", Sub() alumno.ListarReservados("20260001")},
            {"PPendientes", Sub() alumno.PPendientes("20260001")},
            {"PHistoricos", Sub() alumno.PHistoricos("20260001", "2026-01-01", "2026-12-31")},
            {"RegUsuario", Sub() alumno.RegUsuario("20269999", "Nuevo Alumno", 1, "nuevo@example.org", "Calle 1", "Centro", "Colima", "28000", "3120000000", 1, "2026-01-01", "2026-12-31")},
            {"ListarEscuelas", Sub() alumno.ListarEscuelas(0)},
            {"Renovar", Sub() alumno.Renovar("20260001", "1234", "9100012", True, 1, False, "")},
            {"CancelarLaReservacion", Sub() alumno.CancelarLaReservacion("20260001", "1234", "9100011", 1)},
            {"CancelarReservVencidos", Sub() alumno.CancelarReservVencidos("20260001")},
            {"CancelarReservVencidosT", Sub() alumno.CancelarReservVencidosT()}}
        For Each operacion In operaciones
            ' Record.Exception gives Nothing when the call returns normally, which the message
            ' reports as data returned.
            Dim rechazo As Exception = Record.Exception(operacion.Value)
            ' The TypeOf check also accepts typed FaultException(Of T) faults.
            Assert.True(TypeOf rechazo Is FaultException, operacion.Key & " no se rechazó: " & If(rechazo Is Nothing, "devolvió datos", rechazo.ToString))
        Next
        Using con As New Npgsql.NpgsqlConnection(Conexion)
            con.Open()
            ' RegUsuario was refused, so the new account must not exist; count(*) arrives as Long,
            ' hence 0L.
            Assert.Equal(0L, New Npgsql.NpgsqlCommand("SELECT count(*) FROM catalogos.usuarios WHERE no_cuenta = '20269999'", con).ExecuteScalar())
        End Using
    End Sub
End Class
