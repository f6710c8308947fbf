''' <summary>
''' Each operation of IAcervo called as the web catalogue calls it, over HTTP through the hosted
''' service, on the rows of DatosDePrueba; then the rules its jobs rest on.
''' </summary>
Public Class AcervoTests
    Implements IClassFixture(Of DatosDePrueba)

    ''' <summary>
    ''' Fixture channel shared by every test here; each call goes over HTTP, so the hosted service
    ''' must be running at the fixture's address.
    ''' </summary>
    Private ReadOnly acervo As IAcervo

    ''' <summary>
    ''' xUnit passes the one DatosDePrueba built for this class, so all tests share the seeded rows
    ''' and the channel, and rows one test writes are visible to the others.
    ''' </summary>
    Public Sub New(ByVal datos As DatosDePrueba)
        acervo = datos.Servicio
    End Sub

    <Fact>
    Public Sub Reservar_ReservaElEjemplarYCuentaLaReservacion()
        Assert.Equal("Reservación con Exito!!", acervo.Reservar("PRUEBA01", "1234", "9100001", 910))
        ' Read straight from the database; it is 1 here because the other tests that call as
        ' PRUEBA01 are all refused and leave no reservation.
        Assert.Equal(1, DatosDePrueba.Ejecuta("SELECT reserva_actuales FROM catalogos.usuarios WHERE no_cuenta = 'PRUEBA01'"))
        ' The reservation row keeps the patron's name taken from catalogos.usuarios and is flagged
        ' both active and made from the web.
        Assert.Equal("Ana Prueba", DatosDePrueba.Ejecuta("SELECT usuario FROM prestamo.reservaciones WHERE no_adqui = '9100001' AND activa AND web"))
    End Sub

    <Fact>
    Public Sub BuscaAlumno_DiceSiLaCuentaExiste()
        Assert.True(acervo.BuscaAlumno("PRUEBA01"))
        ' An unknown account gives False, not a fault.
        Assert.False(acervo.BuscaAlumno("NO-EXISTE"))
    End Sub

    <Fact>
    Public Sub BuscaUsuario_DevuelveLaClaveDelUsuarioWeb()
        ' The stored password and salt come back unchanged, exactly as seeded.
        Dim usuario As registroUsuario = acervo.BuscaUsuario("prueba")
        Assert.Equal("clave", usuario.contrasenia)
        Assert.Equal("sal", usuario.salt)
    End Sub

    <Fact>
    Public Sub GrabaUsuario_CambiaLaClave()
        ' Arguments run password, user, salt; the second web user is changed so the first keeps
        ' its seeded password for BuscaUsuario.
        Assert.True(acervo.GrabaUsuario("nueva", "prueba2", "sal2"))
        Assert.Equal("nueva", DatosDePrueba.Ejecuta("SELECT contrasenia FROM catalogos.usuariosweb WHERE usuario = 'prueba2'"))
    End Sub

    <Fact>
    Public Sub ObtieneDatosUsuario_DevuelveNombreYEscuela()
        ' escuela comes back as the school's name, resolved from the patron's school number 910.
        Dim datos As datosusuario = acervo.ObtieneDatosUsuario("PRUEBA01")
        Assert.Equal("Ana Prueba", datos.nombre)
        Assert.Equal("Escuela de Prueba", datos.escuela)
        Assert.Equal("ana@example.org", datos.correo)
    End Sub

    <Fact>
    Public Sub BusquedaSimpleFicha_EncuentraLasFichasDelTermino()
        ' A lower-case term matches capitalised titles, so matching ignores case; page 0 holds the
        ' first ten of 13 matches, and TotalReg on each row counts all pages and both libraries.
        Dim fichas As RegistroABCSISFicha() = acervo.BusquedaSimpleFicha("zorzalejo", 0)
        Assert.Equal(10, fichas.Length)
        Assert.Equal(13, fichas(0).TotalReg)
        Assert.Equal("Zorzalejo del monte 1", fichas(0).ElTitulo)
    End Sub

    <Fact>
    Public Sub BusquedaAvanzadaFicha_BuscaElTerminoEnElCampo()
        ' Term in t1, field "1", tipomat 0 and idbib 910: only the central library is searched, so
        ' TotalReg is 12 rather than 13.
        Dim fichas As RegistroABCSISFicha() = acervo.BusquedaAvanzadaFicha("zorzalejo", "", "", "1", "", "", "", "", 0, 910, 0)
        Assert.Equal(12, fichas(0).TotalReg)
        Assert.Equal("Biblioteca Central de Prueba", fichas(0).Biblioteca)
        ' No seeded record holds this word in field "2", and a search with no match returns
        ' Nothing rather than an empty array.
        Assert.Null(acervo.BusquedaAvanzadaFicha("zorzalejo", "", "", "2", "", "", "", "", 0, 910, 0))
    End Sub

    <Fact>
    Public Sub BusquedaAvanzadaFicha_EncuentraElNumeroDeLaSeriadaEnTodasLasBibliotecas()
        ' tipomat 16 with idbib -1 searches serial issues in every library; issue 910021 is found,
        ' and TitRev carries the title of record 910020, which its holding points to.
        Dim numero As RegistroABCSISFicha = acervo.BusquedaAvanzadaFicha("cenzontle", "", "", "1", "", "", "", "", 16, -1, 0).Single()
        Assert.Equal(1, numero.TotalReg)
        Assert.Equal("Boletin del cenzontle 2030", numero.ElTitulo)
        Assert.Equal("Boletin del cenzontle", numero.TitRev)
    End Sub

    <Fact>
    Public Sub BusquedaSimpleBibliotecas_CuentaFichasPorBiblioteca()
        Dim bibliotecas As RegistroBiblio() = acervo.BusquedaSimpleBibliotecas("zorzalejo")
        ' Compared in order, so the counts must come sorted by library number: 12 central records,
        ' then 1 north.
        Assert.Equal({"910:12", "911:1"}, bibliotecas.Select(Function(b) b.IdBiblioteca & ":" & b.Fichas))
    End Sub

    <Fact>
    Public Sub BusquedaAvanzadaBibliotecas_CuentaFichasPorBiblioteca()
        ' Field "2" with "quiroga" matches the author seeded on all 13 records, giving the same
        ' split as the title search.
        Dim bibliotecas As RegistroBiblio() = acervo.BusquedaAvanzadaBibliotecas("quiroga", "", "", "2", "", "", "", "", 0, -1)
        Assert.Equal({"910:12", "911:1"}, bibliotecas.Select(Function(b) b.IdBiblioteca & ":" & b.Fichas))
    End Sub

    <Fact>
    Public Sub Disponibilidad2_DiceElEstadoDeCadaEjemplar()
        ' Second argument is the material type and third the library; copy 9100002 is neither lent
        ' nor reserved, so it reads Disponible.
        Assert.Equal("Disponible", acervo.Disponibilidad2(910002, 910, 0, 0).Single().Estado)
        ' Copy 9100011 carries the seeded reservation row, so it reads Reservado.
        Dim reservado As RegistroABCSISEjemplares = acervo.Disponibilidad2(910011, 910, 910, 0).Single()
        Assert.Equal("Reservado", reservado.Estado)
        ' NombreBib is the library's short name with a leading slash.
        Assert.Equal("/Central", reservado.NombreBib)
    End Sub

    <Fact>
    Public Sub CuentaEjemplares_CuentaLosDeLaBiblioteca()
        ' Record 910013's only copy is in library 911, so counting it in 910 gives 0; with the
        ' third argument 16 the serial issue's copy, also in 911, is counted the same way.
        Assert.Equal(1, acervo.CuentaEjemplares(910013, 911))
        Assert.Equal(0, acervo.CuentaEjemplares(910013, 910))
        Assert.Equal(1, acervo.CuentaEjemplares(910021, 911, 16))
        Assert.Equal(0, acervo.CuentaEjemplares(910021, 910, 16))
    End Sub

    <Fact>
    Public Sub CargarEjemplaresFicha_GuardaCuantosHayYLiberaLaConexion()
        ' Calls the service class in process rather than through the channel, on a connection the
        ' test owns; the last query on that same connection shows the method left it open and
        ' usable.
        Using con As New Npgsql.NpgsqlConnection(DatosDePrueba.Conexion)
            con.Open()
            Dim ficha As New Acervo.FichaLibros
            ' The copy count is returned and is also written into the FichaLibros passed in.
            Assert.Equal(1L, New Acervo().CargarEjemplaresFicha(910001, ficha, con, ""))
            Assert.Equal(1L, ficha.NumEjemplares)
            Assert.Equal("9100001", New Npgsql.NpgsqlCommand("SELECT no_adqui FROM analisis.ejemplares WHERE idficha = 910001", con).ExecuteScalar())
        End Using
    End Sub

    <Fact>
    Public Sub CuentaElAcervo_CuentaFichasYEjemplares()
        Dim cuenta As cuentaAcervo = acervo.CuentaElAcervo()
        ' count(*) arrives as Long, so the Integer total is widened to compare; it must match
        ' every copy in the table, not only the seeded ones.
        Assert.Equal(DatosDePrueba.Ejecuta("SELECT count(*) FROM analisis.ejemplares"), CLng(cuenta.totalEjemplares))
        ' At least 13, because the database may hold records beyond the seeded ones.
        Assert.True(cuenta.fichasEfectivas >= 13)
    End Sub

    <Fact>
    Public Sub CuentaIdFichasFichaNo_CuentaLasFichasDelNumero()
        ' Each seeded record has ficha_no equal to its idficha, so number 910005 maps to exactly
        ' one record.
        Assert.Equal(1, acervo.CuentaIdFichasFichaNo(910005))
    End Sub

    <Fact>
    Public Sub VerFichaCampos2_DevuelveLosCamposMarc()
        ' Tag 245 was inserted first, yet the compared sequence is in ascending tag order, so the
        ' service returns the fields sorted by tag.
        Assert.Equal({100, 245, 650, 856}, acervo.VerFichaCampos2(910001).Select(Function(c) c.numetiqueta))
    End Sub

    <Fact>
    Public Sub CargaMarc856_DevuelveElEnlace()
        ' Only record 910001 was given a tag-856 field.
        Assert.Equal("http://127.0.0.1/zorzalejo", acervo.CargaMarc856(910001).Single().contenido)
    End Sub

    <Fact>
    Public Sub CargaTemas_DevuelveLosTemas()
        ' Each seeded record has a single tag-650 subject field.
        Assert.Equal("Aves canoras", acervo.CargaTemas(910001).Single().contenido)
    End Sub

    <Fact>
    Public Sub IdFichasDeFichaNo_DevuelveLaFicha()
        ' Page 0 of the records sharing ficha number 910004, of which there is one.
        Dim ficha As FichaNo2 = acervo.IdFichasDeFichaNo(910004, 0).Single()
        Assert.Equal(910004, ficha.idficha)
        Assert.Equal("Zorzalejo del monte 4", ficha.titulo)
    End Sub

    <Fact>
    Public Sub IdFichasDeNumAdqui_DevuelveLaFichaDelEjemplar()
        Dim ficha As FichaNo2 = acervo.IdFichasDeNumAdqui("9100004")
        Assert.Equal(910004, ficha.fichano)
        Assert.Equal(910, ficha.idbiblioteca)
        ' An accession number that no copy has returns Nothing rather than a fault.
        Assert.Null(acervo.IdFichasDeNumAdqui("A9100004"))
    End Sub

    <Fact>
    Public Sub LogIn_AceptaSoloElNipDeLaCuenta()
        Assert.Equal("Ana Prueba", acervo.LogIn("PRUEBA01", "1234").nombre)
        ' A wrong NIP returns Nothing; only a blank argument faults.
        Assert.Null(acervo.LogIn("PRUEBA01", "9999"))
    End Sub

    <Fact>
    Public Sub ABCSIS_Version_DiceLaVersion()
        Assert.Equal("ABCSIS Version: 2", acervo.ABCSIS_Version())
    End Sub

    <Fact>
    Public Sub ListarBibliotecas_ListaLasBibliotecas()
        ' Contains, because the table may hold libraries other than the two seeded.
        Assert.Contains(acervo.ListarBibliotecas(), Function(b) b.IdBiblioteca = 911 AndAlso b.Nombre = "Biblioteca Norte de Prueba")
    End Sub

    <Fact>
    Public Sub ListarMateriales_ListaLosTiposDeMaterial()
        Assert.Contains(acervo.ListarMateriales(), Function(m) m.IdMaterial = 910 AndAlso m.Material = "Libro de prueba")
    End Sub

    <Fact>
    Public Sub VerBiblioteca_DevuelveElNombre()
        Assert.Equal("Biblioteca Central de Prueba", acervo.VerBiblioteca(910))
    End Sub

    <Fact>
    Public Sub ParametrosVacios_DevuelvenLaFallaConSuRazon()
        Dim falla As FaultException(Of ABCSISFault)
        ' A blank account faults before any reservation work; Reason holds the message and
        ' Detail.Operacion names the operation.
        falla = Assert.Throws(Of FaultException(Of ABCSISFault))(Sub() acervo.Reservar("", "1234", "9100002", 910))
        Assert.Equal("Faltan valores en los parámetros de la operación Reservar", falla.Reason.ToString())
        Assert.Equal("Operación Reservar", falla.Detail.Operacion)
        falla = Assert.Throws(Of FaultException(Of ABCSISFault))(Sub() acervo.IdFichasDeNumAdqui(""))
        Assert.StartsWith("Faltan valores en los parámetros", falla.Reason.ToString())
        ' LogIn's fault text names ValidaUsuario, not LogIn.
        falla = Assert.Throws(Of FaultException(Of ABCSISFault))(Sub() acervo.LogIn("PRUEBA01", ""))
        Assert.Equal("Faltan valores en los parámetros de la operación ValidaUsuario", falla.Reason.ToString())
        ' For Disponibilidad2 a record number of 0 counts as a missing value.
        falla = Assert.Throws(Of FaultException(Of ABCSISFault))(Sub() acervo.Disponibilidad2(0, 910, 0, 0))
        Assert.Equal("Faltan valores en los parámetros de la operación Disponibilidad2", falla.Reason.ToString())
    End Sub

    <Fact>
    Public Sub Reservar_RechazaLoQueNoSePuedeReservar()
        ' Copy 9100011 already carries another patron's reservation.
        Assert.StartsWith("Este ejemplar esta actualmente reservado hasta el día", acervo.Reservar("PRUEBA01", "1234", "9100011", 910))
        ' A wrong NIP comes back as a returned message, not as a fault.
        Assert.Equal("No existe ese usuario", acervo.Reservar("PRUEBA01", "9999", "9100002", 910))
        ' PRUEBA02's group 911 allows 0 reservations, and the message embeds that limit and the
        ' group's description.
        Assert.Equal("Solamente estan permitidas 0 reservaciones para el grupo: Sin reservaciones", acervo.Reservar("PRUEBA02", "1234", "9100002", 910))
        ' 9100013 exists but in library 911, so asking for it in 910 is reported as missing.
        Assert.Equal("El ejemplar que intenta reservar no existe", acervo.Reservar("PRUEBA01", "1234", "9100013", 910))
        ' None of the refused requests left a reservation row.
        Assert.Equal(0, DatosDePrueba.Ejecuta("SELECT count(*) FROM prestamo.reservaciones WHERE no_adqui IN ('9100002', '9100013')"))
    End Sub

    <Fact>
    Public Sub Reservar_EjemplarPrestadoVenceTresDiasHabilesDespuesDeLaEntrega()
        ' Copy 9100012 is lent until Thursday the 3rd and group 910 holds reservations for 3
        ' working days: Friday the 4th, then Monday the 7th and Tuesday the 8th after the weekend.
        Assert.Equal("Reservación con Exito!!", acervo.Reservar("PRUEBA03", "1234", "9100012", 910))
        Assert.Equal(New Date(2030, 1, 8), DatosDePrueba.Ejecuta("SELECT fecha_fin FROM prestamo.reservaciones WHERE no_adqui = '9100012'"))
    End Sub

    <Fact>
    Public Sub Reservar_FechaFinalSaltaLosFestivosYLosFinesDeSemanaQueNoCuentan()
        ' Due on Wednesday the 9th, with Thursday the 10th a holiday: Friday, Monday and Tuesday.
        Assert.Equal("Reservación con Exito!!", acervo.Reservar("PRUEBA03", "1234", "9100010", 910))
        Assert.Equal(New Date(2030, 1, 15), DatosDePrueba.Ejecuta("SELECT fecha_fin FROM prestamo.reservaciones WHERE no_adqui = '9100010'"))
        ' With Saturdays counted (the update leaves the SABADOS row after DOMINGOS): Thursday, Friday, Saturday.
        DatosDePrueba.Ejecuta("UPDATE config_siabuc.configuracion SET valor = 'true' WHERE descripcion = 'SABADOS'")
        ' Finally restores the setting even if the call fails, because every other test shares
        ' this configuration row.
        Try
            Assert.Equal("Reservación con Exito!!", acervo.Reservar("PRUEBA03", "1234", "9100009", 910))
        Finally
            DatosDePrueba.Ejecuta("UPDATE config_siabuc.configuracion SET valor = 'false' WHERE descripcion = 'SABADOS'")
        End Try
        ' Checked after the restore, since the end date was fixed when the reservation was stored.
        Assert.Equal(New Date(2030, 1, 19), DatosDePrueba.Ejecuta("SELECT fecha_fin FROM prestamo.reservaciones WHERE no_adqui = '9100009'"))
    End Sub

    <Fact>
    Public Sub Busquedas_PaginanDeDiezYFiltranPorBiblioteca()
        ' Page 1 is the second page of ten: the last 3 of the 13 matches, in record-number order.
        Dim segunda As RegistroABCSISFicha() = acervo.BusquedaSimpleFicha("zorzalejo", 1)
        Assert.Equal({910011L, 910012L, 910013L}, segunda.Select(Function(f) f.IdFicha))
        Assert.Equal(910013, acervo.BusquedaSimpleFicha("zorzalejo", 0, 911).Single().IdFicha)
        ' With the central-library filter there are 12 matches, so page 1 holds only 2.
        segunda = acervo.BusquedaAvanzadaFicha("zorzalejo", "", "", "1", "", "", "", "", 0, 910, 1)
        Assert.Equal({910011L, 910012L}, segunda.Select(Function(f) f.IdFicha))
        Assert.Equal(910013, acervo.BusquedaAvanzadaFicha("zorzalejo", "", "", "1", "", "", "", "", 0, 911, 0).Single().IdFicha)
    End Sub
End Class
