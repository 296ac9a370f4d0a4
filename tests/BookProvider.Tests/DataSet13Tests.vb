''' <summary>
''' Tests the typed DataSet13 from outside: adding rows through the generated Add methods, finding
''' them by their numbered keys, null columns, row change events, round trips through an XML file,
''' XmlSerializer and BinaryFormatter, cloning and copying, and column rules. Lleno fills each of
''' the four tables with one row, and TieneLasFilas checks one field of each row found by key 0.
''' Each round-trip test chains the two steps: fill, write, read into a new object, then check.
''' Every test builds its own data set, so no rows are shared between tests.
''' </summary>
Public Class DataSet13Tests

    ' A data set with one student, one book, one loan and one return.
    Private Shared Function Lleno() As DataSet13
        Dim datos As New DataSet13()
        datos.T_Alumnos.AddT_AlumnosRow("2026", "Ana Torres", "RNE-1001", "Bachillerato", "1ro", "A", "Secretaria", "2026-03-02")
        datos.T_Inventario.AddT_InventarioRow("2026", "Algebra", "M. Ruiz", "Norma", "12", "Matematica", "MAT-01", "Bachillerato", "1ro", "A", "Biblioteca", "2026-02-20")
        datos.T_Prestamos.AddT_PrestamosRow("2026", "Ana Torres", "RNE-1001", "Bachillerato", "1ro", "A", "MAT-01", "Algebra", "M. Ruiz", "Norma", "Matematica", "Biblioteca", "2026-03-10")
        datos.T_Entregas.AddT_EntregasRow("2026", "Ana Torres", "Bachillerato", "1ro", "A", "RNE-1001", "MAT-01", "Algebra", "M. Ruiz", "Norma", "Matematica", "Portero", "2026-06-30")
        Return datos
    End Function

    ''' <summary>
    ''' Each lookup uses key 0, so this only holds for tables filled from empty, as Lleno does. A
    ''' missing row makes Find return Nothing, and the property read then throws instead of failing
    ''' an assertion.
    ''' </summary>
    Private Shared Sub TieneLasFilas(datos As DataSet13)
        Assert.Equal("RNE-1001", datos.T_Alumnos.FindByNo_Registro(0).RNE_del_Alumno)
        Assert.Equal("12", datos.T_Inventario.FindByNo_Registro(0).Cantidad)
        Assert.Equal("2026-03-10", datos.T_Prestamos.FindByNo_Prestamo(0).Fecha_de_Prestamo)
        Assert.Equal("Portero", datos.T_Entregas.FindByNo_Entrega(0).Recibido_por)
    End Sub

    <Fact>
    Public Sub RegistraBuscaYQuitaAlumnos()
        Dim alumnos = New DataSet13().T_Alumnos
        Dim primero = alumnos.AddT_AlumnosRow("2026", "Ana Torres", "RNE-1001", "Bachillerato", "1ro", "A", "Secretaria", "2026-03-02")
        ' Passing Nothing for Registrado_por leaves that column null, which the Is...Null check
        ' and the throwing getter below rely on.
        Dim segundo = alumnos.AddT_AlumnosRow("2026", "Luis Mena", "RNE-1002", "Tecnico", "2do", "B", Nothing, "2026-03-03")
        Assert.Equal(0, primero.No_Registro)
        Assert.Equal(1, segundo.No_Registro)

        Dim hallado = alumnos.FindByNo_Registro(1)
        Assert.Same(segundo, hallado)
        ' The other seven fields are compared together to check that each Add argument lands in
        ' its own column. Registrado_por is left out because it is null.
        Assert.Equal({"2026", "Luis Mena", "RNE-1002", "Tecnico", "2do", "B", "2026-03-03"},
                     {hallado.Anio_Electivo, hallado.Nombre_del_Alumno, hallado.RNE_del_Alumno, hallado.Modalidad, hallado.Curso, hallado.Seccion, hallado.Fecha_de_Registro})
        Assert.True(hallado.IsRegistrado_porNull())
        Assert.False(hallado.IsCursoNull())
        ' Reading a null column through its typed property throws StrongTypingException rather
        ' than returning Nothing, so callers must test IsRegistrado_porNull first.
        Assert.Throws(Of StrongTypingException)(Function() hallado.Registrado_por)

        ' Once the row is removed, key 0 no longer resolves and only one row is left.
        alumnos.RemoveT_AlumnosRow(primero)
        Assert.Null(alumnos.FindByNo_Registro(0))
        Assert.Equal(1, alumnos.Count)
    End Sub

    <Fact>
    Public Sub RegistraLibrosEnElInventario()
        Dim inventario = New DataSet13().T_Inventario
        Dim libro = inventario.AddT_InventarioRow("2026", "Algebra", "M. Ruiz", "Norma", "12", "Matematica", "MAT-01", "Bachillerato", "1ro", "A", "Biblioteca", "2026-02-20")
        ' Cantidad is a string column, so the count is stored and compared as the text "12".
        Assert.Equal({"12", "Matematica", "MAT-01", "Biblioteca"}, {libro.Cantidad, libro.Materia, libro.Codigo_del_Libro, libro.Registrado_por})
        Assert.Equal({"Algebra", "M. Ruiz", "Norma"}, {libro.Nombre_del_Libro, libro.Nombre_del_Autor, libro.Editorial})

        ' Find returns the stored row itself, so a value set through it is what a second lookup
        ' reads back.
        inventario.FindByNo_Registro(libro.No_Registro).Cantidad = "11"
        Assert.Equal("11", inventario.FindByNo_Registro(0).Cantidad)
    End Sub

    <Fact>
    Public Sub RegistraPrestamos()
        Dim prestamos = New DataSet13().T_Prestamos
        Dim prestamo = prestamos.AddT_PrestamosRow("2026", "Ana Torres", "RNE-1001", "Bachillerato", "1ro", "A", "MAT-01", "Algebra", "M. Ruiz", "Norma", "Matematica", "Biblioteca", "2026-03-10")
        Assert.Same(prestamo, prestamos.FindByNo_Prestamo(0))
        Assert.Equal({"RNE-1001", "MAT-01", "Biblioteca", "2026-03-10"}, {prestamo.RNE_del_Alumno, prestamo.Codigo_del_Libro, prestamo.Entregado_por, prestamo.Fecha_de_Prestamo})
        Assert.Equal({"Ana Torres", "Bachillerato", "1ro", "A", "Matematica"}, {prestamo.Nombre_del_Alumno, prestamo.Modalidad, prestamo.Curso, prestamo.Seccion, prestamo.Materia})
    End Sub

    <Fact>
    Public Sub RegistraEntregas()
        Dim entregas = New DataSet13().T_Entregas
        Dim entrega = entregas.AddT_EntregasRow("2026", "Ana Torres", "Bachillerato", "1ro", "A", "RNE-1001", "MAT-01", "Algebra", "M. Ruiz", "Norma", "Matematica", "Portero", "2026-06-30")
        Assert.Same(entrega, entregas.FindByNo_Entrega(0))
        Assert.Equal({"RNE-1001", "MAT-01", "Portero", "2026-06-30"}, {entrega.RNE_del_Alumno, entrega.Codigo_del_Libro, entrega.Recibido_por, entrega.Fecha_de_Entrega})
        Assert.Equal({"Ana Torres", "Bachillerato", "1ro", "A", "Matematica"}, {entrega.Nombre_del_Alumno, entrega.Modalidad, entrega.Curso, entrega.Seccion, entrega.Materia})
    End Sub

    <Fact>
    Public Sub AvisaLosCambiosDeFilas()
        Dim prestamos = New DataSet13().T_Prestamos
        Dim vistos As New List(Of String)
        Dim filas As New List(Of DataSet13.T_PrestamosRow)
        ' anota records both the event name with its action and the row, so the test can check the
        ' order of events and that each one carried the same row.
        Dim anota = Sub(nombre As String, e As DataSet13.T_PrestamosRowChangeEvent)
                        vistos.Add(nombre & " " & e.Action.ToString())
                        filas.Add(e.Row)
                    End Sub
        AddHandler prestamos.T_PrestamosRowChanging, Sub(s, e) anota("Changing", e)
        AddHandler prestamos.T_PrestamosRowChanged, Sub(s, e) anota("Changed", e)
        AddHandler prestamos.T_PrestamosRowDeleting, Sub(s, e) anota("Deleting", e)
        AddHandler prestamos.T_PrestamosRowDeleted, Sub(s, e) anota("Deleted", e)

        Dim prestamo = prestamos.AddT_PrestamosRow("2026", "Ana Torres", "RNE-1001", "Bachillerato", "1ro", "A", "MAT-01", "Algebra", "M. Ruiz", "Norma", "Matematica", "Biblioteca", "2026-03-10")
        prestamo.Entregado_por = "Director"
        prestamo.Delete()

        ' Each operation raises a before and an after event: the add gives Changing and Changed
        ' with Add, the property set gives them with Change, and Delete gives Deleting and
        ' Deleted, six entries in all.
        Assert.Equal({"Changing Add", "Changed Add", "Changing Change", "Changed Change", "Deleting Delete", "Deleted Delete"}, vistos)
        Assert.All(filas, Sub(f) Assert.Same(prestamo, f))
    End Sub

    <Fact>
    Public Sub GuardaYLeeUnArchivoXml()
        ' GetTempFileName creates an empty file, which WriteXml overwrites. Finally deletes it
        ' even when an assertion fails.
        Dim archivo = Path.GetTempFileName()
        Try
            Lleno().WriteXml(archivo, XmlWriteMode.WriteSchema)
            Dim leidos As New DataSet13()
            leidos.ReadXml(archivo)
            TieneLasFilas(leidos)
        Finally
            File.Delete(archivo)
        End Try
    End Sub

    <Fact>
    Public Sub PasaPorXmlSerializer()
        Dim serializador As New XmlSerializer(GetType(DataSet13))
        Dim texto As New StringWriter()
        serializador.Serialize(texto, Lleno())
        TieneLasFilas(CType(serializador.Deserialize(New StringReader(texto.ToString())), DataSet13))

        ' The second round trip serializes one table standing alone, outside any data set, and
        ' still finds its row by key 0.
        Dim entregas As New DataSet13.T_EntregasDataTable()
        entregas.AddT_EntregasRow("2026", "Ana Torres", "Bachillerato", "1ro", "A", "RNE-1001", "MAT-01", "Algebra", "M. Ruiz", "Norma", "Matematica", "Portero", "2026-06-30")
        Dim deTabla As New XmlSerializer(GetType(DataSet13.T_EntregasDataTable))
        texto = New StringWriter()
        deTabla.Serialize(texto, entregas)
        Dim leida = CType(deTabla.Deserialize(New StringReader(texto.ToString())), DataSet13.T_EntregasDataTable)
        Assert.Equal("Portero", leida.FindByNo_Entrega(0).Recibido_por)
    End Sub

    <Fact>
    Public Sub PasaPorBinaryFormatter()
        Dim formato As New BinaryFormatter()
        Dim flujo As New MemoryStream()
        formato.Serialize(flujo, Lleno())
        ' The stream must be rewound after writing, or Deserialize would start reading at its end.
        flujo.Position = 0
        TieneLasFilas(CType(formato.Deserialize(flujo), DataSet13))
    End Sub

    <Fact>
    Public Sub CopiaYClona()
        Dim datos = Lleno()
        ' Clone copies the schema but no rows. The clone gets its own table objects, and both
        ' lookup by name and the typed property return them.
        Dim clon = CType(datos.Clone(), DataSet13)
        Assert.NotSame(datos.T_Alumnos, clon.T_Alumnos)
        Assert.Same(clon.Tables("T_Alumnos"), clon.T_Alumnos)
        Assert.Same(clon.Tables("T_Entregas"), clon.T_Entregas)
        Assert.Equal(0, clon.T_Prestamos.Count)
        ' Adding a book to the clone leaves the original inventory as it was. Copy, below, brings
        ' the rows as well.
        clon.T_Inventario.AddT_InventarioRow("2026", "Fisica", "L. Paz", "Norma", "3", "Fisica", "FIS-01", "Bachillerato", "2do", "B", "Biblioteca", "2026-02-21")
        Assert.Equal("MAT-01", datos.T_Inventario.FindByNo_Registro(0).Codigo_del_Libro)

        TieneLasFilas(CType(datos.Copy(), DataSet13))
    End Sub

    <Fact>
    Public Sub RespetaLasReglasDeLasTablas()
        Dim alumnos = Lleno().T_Alumnos
        Dim ana = alumnos.FindByNo_Registro(0)
        ' The key column cannot be changed on a row already in the table.
        Assert.Throws(Of ReadOnlyException)(Sub() ana.No_Registro = 7)

        ' A detached row accepts key 0, but adding it next to the existing row with key 0 breaks
        ' the unique key and throws ConstraintException.
        Dim repetido = alumnos.NewT_AlumnosRow()
        repetido.No_Registro = 0
        Assert.Throws(Of ConstraintException)(Sub() alumnos.AddT_AlumnosRow(repetido))

        ' Nombre_del_Alumno holds at most 255 characters: 256 throws ArgumentException, while 255
        ' is stored.
        Assert.Throws(Of ArgumentException)(Sub() ana.Nombre_del_Alumno = New String("x"c, 256))
        ana.Nombre_del_Alumno = New String("x"c, 255)
    End Sub

End Class
