' Registers two students and a book, lends the book, takes it back,
' writes the records with their schema to the XML file named by the
' first argument, reads that file back and prints each table's rows.
Module Program

    ''' <summary>
    ''' With no argument it prints the usage line to standard error and returns exit code 1 before
    ''' any data set or file is created.
    ''' </summary>
    Function Main(args As String()) As Integer
        If args.Length = 0 Then
            Console.Error.WriteLine("uso: dotnet run --project example -- prestamos.xml")
            Return 1
        End If

        ' The table numbers each row as it is added, starting at 0, so the first student gets 0
        ' and the second, kept in alumno, gets 1.
        Dim datos As New DataSet13()
        datos.T_Alumnos.AddT_AlumnosRow("2026", "Ana Torres", "RNE-1001", "Bachillerato", "1ro", "A", "Secretaria", "2026-03-02")
        Dim alumno As DataSet13.T_AlumnosRow = datos.T_Alumnos.AddT_AlumnosRow("2026", "Luis Mena", "RNE-1002", "Bachillerato", "2do", "B", "Secretaria", "2026-03-02")
        Dim libro As DataSet13.T_InventarioRow = datos.T_Inventario.AddT_InventarioRow("2026", "Cien problemas de algebra", "M. Ruiz", "Norma", "12", "Matematica", "MAT-01", "Bachillerato", "2do", "B", "Biblioteca", "2026-02-20")
        ' The loan takes copies of the values read from the student and book rows just added, so a
        ' later edit to those rows is not reflected in the loan row.
        datos.T_Prestamos.AddT_PrestamosRow("2026", alumno.Nombre_del_Alumno, alumno.RNE_del_Alumno, alumno.Modalidad, alumno.Curso, alumno.Seccion, libro.Codigo_del_Libro, libro.Nombre_del_Libro, libro.Nombre_del_Autor, libro.Editorial, libro.Materia, "Biblioteca", "2026-03-10")
        ' AddT_EntregasRow takes the student's RNE after Modalidad, Curso and Seccion, while
        ' AddT_PrestamosRow takes it right after the name, so the argument order must follow each
        ' method.
        datos.T_Entregas.AddT_EntregasRow("2026", alumno.Nombre_del_Alumno, alumno.Modalidad, alumno.Curso, alumno.Seccion, alumno.RNE_del_Alumno, libro.Codigo_del_Libro, libro.Nombre_del_Libro, libro.Nombre_del_Autor, libro.Editorial, libro.Materia, "Biblioteca", "2026-06-30")
        ' WriteSchema puts the schema in the file next to the rows, so the file describes its own
        ' columns when it is read back.
        datos.WriteXml(args(0), XmlWriteMode.WriteSchema)

        ' Reading into a new, empty instance means the loops below print only what came back from
        ' the file, not the rows built above.
        Dim leidos As New DataSet13()
        leidos.ReadXml(args(0))
        For Each a As DataSet13.T_AlumnosRow In leidos.T_Alumnos
            Console.WriteLine("Alumno {0}: {1} ({2}), {3} {4}", a.No_Registro, a.Nombre_del_Alumno, a.RNE_del_Alumno, a.Curso, a.Seccion)
        Next
        For Each i As DataSet13.T_InventarioRow In leidos.T_Inventario
            Console.WriteLine("Libro {0}: {1} [{2}] de {3}, {4} ejemplares", i.No_Registro, i.Nombre_del_Libro, i.Codigo_del_Libro, i.Nombre_del_Autor, i.Cantidad)
        Next
        For Each p As DataSet13.T_PrestamosRow In leidos.T_Prestamos
            Console.WriteLine("Prestamo {0}: {1} a {2} ({3}) el {4}, entregado por {5}", p.No_Prestamo, p.Codigo_del_Libro, p.Nombre_del_Alumno, p.RNE_del_Alumno, p.Fecha_de_Prestamo, p.Entregado_por)
        Next
        For Each e As DataSet13.T_EntregasRow In leidos.T_Entregas
            Console.WriteLine("Entrega {0}: {1} de {2} ({3}) el {4}, recibido por {5}", e.No_Entrega, e.Codigo_del_Libro, e.Nombre_del_Alumno, e.RNE_del_Alumno, e.Fecha_de_Entrega, e.Recibido_por)
        Next
        Return 0
    End Function

End Module
