''' <summary>
''' Rows the tests work on, entered once per run as a librarian would: two libraries, a material
''' type, a school, two patron groups, three patrons, two web users and 13 records, each with one
''' copy and its MARC fields (12 in the central library, one in the north one). Three copies are
''' lent and another is reserved; 2030-01-10 is a holiday. A serial (material 16) in the north
''' library has one issue with one copy.
''' Rows of an earlier run are removed first. Also opens the client channel.
''' </summary>
Public Class DatosDePrueba
    ''' <summary>
    ''' Same database the hosted service reads, because the tests check its results with direct
    ''' queries through Ejecuta.
    ''' </summary>
    Public Const Conexion As String = "Server=127.0.0.1;Port=5433;Database=biblioteca;User Id=postgres;Password=x;"
    ''' <summary>
    ''' Endpoint the channel calls with a BasicHttpBinding, which has to match the binding the
    ''' service exposes there.
    ''' </summary>
    Public Const Direccion As String = "http://127.0.0.1:8081/Acervo.svc"

    ''' <summary>
    ''' Deletes come first, dependent rows before the rows they point to, and they cover every key
    ''' range and prefix the inserts use, so a rerun starts from the same rows. The holiday and
    ''' material 16 are never deleted, so their inserts use ON CONFLICT DO NOTHING. The CASE on i =
    ''' 13 puts only record 910013 and its copy in library 911. Loans end on the 3rd, 9th and 16th
    ''' so the Reservar tests can trace end dates across a weekend and the holiday.
    ''' </summary>
    Private Const Datos As String = "
DELETE FROM prestamo.reservaciones WHERE no_adqui LIKE '91000%' OR no_cuenta LIKE 'PRUEBA%';
DELETE FROM prestamo.prestamos WHERE no_adqui LIKE '91000%';
DELETE FROM analisis.etiquetasmarc WHERE idficha BETWEEN 910001 AND 910021;
DELETE FROM analisis.ejemplares WHERE idficha BETWEEN 910001 AND 910021;
DELETE FROM analisis.holdings WHERE idholding = 910020;
DELETE FROM analisis.fichas WHERE idficha BETWEEN 910001 AND 910021;
DELETE FROM catalogos.usuarios WHERE no_cuenta LIKE 'PRUEBA%';
DELETE FROM catalogos.usuariosweb WHERE usuario LIKE 'prueba%';
DELETE FROM catalogos.escuelas WHERE idescuela = 910;
DELETE FROM catalogos.grupos WHERE no_grupo IN (910, 911);
DELETE FROM catalogos.tiposmateriales WHERE idtipomaterial = 910;
DELETE FROM catalogos.bibliotecas WHERE idbiblioteca IN (910, 911);
INSERT INTO prestamo.no_laborables VALUES ('2030-01-10') ON CONFLICT DO NOTHING;
INSERT INTO catalogos.bibliotecas VALUES (910, 'Biblioteca Central de Prueba', 'Central'), (911, 'Biblioteca Norte de Prueba', 'Norte');
INSERT INTO catalogos.tiposmateriales VALUES (910, 'Libro de prueba'), (16, 'Publicación seriada') ON CONFLICT DO NOTHING;
INSERT INTO catalogos.escuelas VALUES (910, 'Escuela de Prueba', 910);
INSERT INTO catalogos.grupos (no_grupo, descripcion, reservaciones, dias_reservacion) VALUES (910, 'Alumnos de prueba', 5, 3), (911, 'Sin reservaciones', 0, 3);
INSERT INTO catalogos.usuarios (no_cuenta, nombre, nip, no_grupo, idescuela, correo) VALUES
  ('PRUEBA01', 'Ana Prueba', '1234', 910, 910, 'ana@example.org'),
  ('PRUEBA02', 'Beto Prueba', '1234', 911, 910, NULL),
  ('PRUEBA03', 'Carla Prueba', '1234', 910, 910, NULL);
INSERT INTO catalogos.usuariosweb VALUES ('prueba', 'clave', 'sal'), ('prueba2', 'vieja', 'sal');
INSERT INTO analisis.fichas (idficha, ficha_no, tipoficha, titulo, autor, clasificacion, isbn, idbiblioteca, idtipomaterial)
  SELECT 910000 + i, 910000 + i, 'M', 'Zorzalejo del monte ' || i, 'Perez Quiroga', 'QL' || i, '97860' || i,
         CASE WHEN i = 13 THEN 911 ELSE 910 END, 910 FROM generate_series(1, 13) i;
INSERT INTO analisis.ejemplares (idficha, ficha_no, no_adqui, idbiblioteca, accesible, ejemplar, volumen, tomo, idtipomaterial)
  SELECT 910000 + i, 910000 + i, (9100000 + i)::text, CASE WHEN i = 13 THEN 911 ELSE 910 END, 2, 1, 1, 1, 910
  FROM generate_series(1, 13) i;
INSERT INTO analisis.etiquetasmarc (idficha, numetiqueta, subcampo, jerarquia, posicion, contenido, tipo)
  SELECT 910000 + i, 245, 'a', 1, 1, 'Zorzalejo del monte ' || i, 1 FROM generate_series(1, 13) i
  UNION ALL SELECT 910000 + i, 100, 'a', 1, 1, 'Perez Quiroga', 2 FROM generate_series(1, 13) i
  UNION ALL SELECT 910000 + i, 650, 'a', 1, 1, 'Aves canoras', 3 FROM generate_series(1, 13) i
  UNION ALL SELECT 910001, 856, 'u', 1, 1, 'http://127.0.0.1/zorzalejo', 0;
INSERT INTO analisis.fichas (idficha, ficha_no, tipoficha, titulo, idbiblioteca, idtipomaterial, idholding)
  VALUES (910020, 910020, 'M', 'Boletin del cenzontle', 911, 16, NULL), (910021, 910021, 'M', 'Boletin del cenzontle 2030', 911, 16, 910020);
INSERT INTO analisis.holdings VALUES (910020, 910020, 2030, 1, 1);
INSERT INTO analisis.ejemplares (idficha, ficha_no, no_adqui, idbiblioteca, accesible, ejemplar, idtipomaterial, idholding)
  VALUES (910021, 910021, '9100021', 911, 2, 1, 16, 910020);
INSERT INTO analisis.etiquetasmarc (idficha, numetiqueta, subcampo, jerarquia, posicion, contenido, tipo)
  VALUES (910021, 245, 'a', 1, 1, 'Boletin del cenzontle 2030', 1);
INSERT INTO prestamo.prestamos (no_adqui, no_cuenta, idbiblioteca, titulo, autor, clasificacion, tipo_material, tipo_prestamo, f_prestamo, f_entrega)
  VALUES ('9100012', 'PRUEBA02', 910, 'Zorzalejo del monte 12', 'Perez Quiroga', 'QL12', 910, 'PD', '2029-12-27', '2030-01-03'),
         ('9100010', 'PRUEBA02', 910, 'Zorzalejo del monte 10', 'Perez Quiroga', 'QL10', 910, 'PD', '2030-01-02', '2030-01-09'),
         ('9100009', 'PRUEBA02', 910, 'Zorzalejo del monte 9', 'Perez Quiroga', 'QL9', 910, 'PD', '2030-01-09', '2030-01-16');
INSERT INTO prestamo.reservaciones (no_adqui, no_cuenta, idbiblioteca, fecha_inicio, fecha_fin, titulo, usuario)
  VALUES ('9100011', 'PRUEBA03', 910, CURRENT_DATE, '2030-01-01', 'Zorzalejo del monte 11', 'Carla Prueba');
"

    ''' <summary>
    ''' Set once in the constructor and shared by all of AcervoTests.
    ''' </summary>
    Public ReadOnly Servicio As IAcervo

    ''' <summary>
    ''' The seed script runs before the channel is made, and xUnit builds this fixture once for
    ''' AcervoTests.
    ''' </summary>
    Public Sub New()
        Ejecuta(Datos)
        Servicio = New ChannelFactory(Of IAcervo)(New BasicHttpBinding(), New EndpointAddress(Direccion)).CreateChannel()
    End Sub

    ''' <summary>
    ''' Opens a fresh connection for each call and closes it when the Using ends, so callers share
    ''' nothing but the database; it returns the first column of the first row, with counts arriving
    ''' as Long.
    ''' </summary>
    Public Shared Function Ejecuta(ByVal sql As String) As Object
        Using con As New Npgsql.NpgsqlConnection(Conexion)
            con.Open()
            Return New Npgsql.NpgsqlCommand(sql, con).ExecuteScalar()
        End Using
    End Function
End Class
