Imports MySqlConnector

Public Class BbddTests
    ''' <summary>SQL as the callers send it: hex of its HP Roman-8 bytes (ñ is &amp;HB7).</summary>
    Private Shared Function Hex(sql As String) As String
        ' Each character becomes its code in at least two hex digits, so 'a' gives 61. Only ñ is
        ' mapped to B7 instead of its own code.
        Return String.Concat(sql.Select(Function(c) If(c = "ñ"c, "B7", AscW(c).ToString("X2"))))
    End Function

    <Fact>
    Public Sub EjeMySqlHexYLeeMysql_EnMariaDB()
        ' A live MySQL or MariaDB server is needed. The table is dropped first so that a table
        ' left over from an earlier failed run does no harm.
        Using con As New MySqlConnection(Environment.GetEnvironmentVariable("LANVEDEX_CONEXION"))
            renveVik.bbdd.EjeMySqlHex(con, Hex("DROP TABLE IF EXISTS prueba_bbdd"))
            renveVik.bbdd.EjeMySqlHex(con, Hex("CREATE TABLE prueba_bbdd (id INT PRIMARY KEY, nombre VARCHAR(10), importe DOUBLE, fecha DATETIME)"))
            Assert.Equal("Nº Registros afectados: 2", renveVik.bbdd.EjeMySqlHex(con, Hex("INSERT INTO prueba_bbdd VALUES (1, 'Peña', 2.5, '2026-01-02 03:04:05'), (2, NULL, NULL, NULL)")))

            Dim texto = renveVik.bbdd.LeeMysql(con, Hex("SELECT * FROM prueba_bbdd ORDER BY id"))

            ' The header gives each column a type letter, a start position and a width. id starts
            ' at 1 with width 20, nombre at 21 (1 + 20) with width 10, importe at 31 (21 + 10) and
            ' fecha at 51. Rows are padded to those widths. A null text column is blank, while
            ' other nulls print as null. The last empty item comes from the final newline.
            Assert.Equal({"NUMREG=2|id(N1;20)|nombre(X21;10)|importe(N31;20)|fecha(F51;20)|",
                          "1".PadRight(20) & "Peña".PadRight(10) & "2.5".PadRight(20) & "2026-01-02 03:04:05".PadRight(20),
                          "2".PadRight(20) & "".PadRight(10) & "null".PadRight(20) & "null".PadRight(20), ""}, texto.Split(Environment.NewLine))
            ' The byte version must hold the same text, encoded as UTF-8.
            Assert.Equal(texto, Text.Encoding.UTF8.GetString(renveVik.bbdd.LeeMysqlByteArray(con, Hex("SELECT * FROM prueba_bbdd ORDER BY id"))))
            ' Long text and binary columns are left out of the header and of every row alike.
            renveVik.bbdd.EjeMySqlHex(con, Hex("ALTER TABLE prueba_bbdd ADD notas LONGTEXT, ADD foto BLOB"))
            Assert.Equal(texto, renveVik.bbdd.LeeMysql(con, Hex("SELECT * FROM prueba_bbdd ORDER BY id")))
            Assert.Equal(texto, Text.Encoding.UTF8.GetString(renveVik.bbdd.LeeMysqlByteArray(con, Hex("SELECT * FROM prueba_bbdd ORDER BY id"))))
            renveVik.bbdd.EjeMySqlHex(con, Hex("DROP TABLE prueba_bbdd"))
        End Using
    End Sub
End Class
