Imports System.Data
Imports System.Data.SqlClient
Imports renveVik.Extensiones
Public Class bbdd
    Public Shared Function EjeMySqlHex(ByVal BD As Common.DbConnection, ByVal sqlh As String) As String
        Try
            Dim resto As Object = sqlh.HexToString().ConvierteDeRoman8AWindows()
            BD.Open()
            Dim comm = BD.CreateCommand()
            comm.CommandText = CStr(resto)
            Dim count As Integer = comm.ExecuteNonQuery
            EjeMySqlHex = "Nº Registros afectados: " & count.ToString
        Catch ex As Exception
            Throw New Exception(ex.Message(), ex)

        Finally
            Try
                BD.Close()
            Catch
            End Try

        End Try
    End Function

    Public Shared Function ObtieneDataTable(ByVal dbConnection As Common.DbConnection, ByVal sqlQuery As String) As DataTable
        Dim dataSet As New DataSet

        Try
            '*** Crea la orden de SQL utilizando la consulta especificada para agregar los datos a la tabla.
            Using DBComm As Common.DbCommand = dbConnection.CreateCommand()
                DBComm.CommandText = sqlQuery
                If dbConnection.State <> ConnectionState.Open Then dbConnection.Open()
                Using DBAdapt As Common.DbDataAdapter = DbProviderFactories.GetFactory(dbConnection).CreateDataAdapter
                    DBAdapt.SelectCommand = DBComm

                    ''Devolución de datos
                    DBAdapt.FillSchema(dataSet, SchemaType.Mapped, "TABLA")
                    DBAdapt.Fill(dataSet, "TABLA")
                End Using

            End Using


        Catch ex As Exception
            '*** Si ocurrió algún problema, lo mostramos por consola
            Console.WriteLine("Error: " & ex.Message)
            Throw
        Finally
            If dbConnection.State = ConnectionState.Open Then dbConnection.Close()

        End Try
        Return dataSet.Tables("TABLA")
    End Function


    Public Shared Function LeeMysql(ByVal bd As Common.DbConnection, ByVal sqlQuery As String) As String
        Dim myOut As New System.Text.StringBuilder
        Dim query As String = ""
        Try

            query = sqlQuery.HexToString.ConvierteDeRoman8AWindows

            Dim dt As DataTable = ObtieneDataTable(bd, query)


            Dim posicion As Integer = 1
            Dim filaString As String = "NUMREG=" & dt.Rows.Count & "|"


            '*** Antes de comenzar, calculamos el tamaño de cada columna
            '*** Esto es importante porque tenemos que saber el tamaño de cada columna


            For Each col As DataColumn In dt.Columns


                '*** Definimos el tamaño del contenido que tiene cada campo del registro de base de datos
                '*** Por ser Longbinary, no vamos a poder definirlo, porque esta mecánica trata de cambiar cualquier campo binario
                '*** Por uno que se pueda editar (y cualquier programador pueda conocer de antemano).
                '*** El resto, lo hacemos en función del tipo de dato.
                Dim tipo As Type = col.DataType

                Dim tipoString As String
                Dim tamC As Integer
                Select Case tipo
                    Case GetType(System.String)
                        tipoString = "X"
                        tamC = col.MaxLength
                    Case GetType(System.DateTime), GetType(Date)
                        tipoString = "F"
                        tamC = 20

                    Case GetType(Byte())
                        Continue For
                    Case Else
                        tipoString = "N"
                        tamC = 20

                End Select


                If tamC > 1024 OrElse tamC < 0 Then
                    '*** Si la representación del campo excede de un registro.
                    '*** no lo convertiremos.
                Else
                    filaString = filaString & col.ColumnName & "(" & tipoString & posicion.ToString & ";" & tamC.ToString & ")|"
                    posicion += tamC
                End If

                '*** en este instante, disponemos de todos los datos para construir
                '*** la línea de definición de la tabla (nombre de campos, tamaño y posición

            Next
            myOut.AppendLine(filaString)

            For Each fila As DataRow In dt.Rows
                filaString = ""
                For Each col As DataColumn In dt.Columns
                    Dim tipo As Type = col.DataType
                    Select Case tipo
                        Case GetType(System.String)
                            If col.MaxLength > 1024 OrElse col.MaxLength < 0 Then Continue For
                            If fila.Item(col) IsNot DBNull.Value Then
                                filaString = filaString & fila.Item(col).ToString().PadRight(col.MaxLength, " ")
                            Else
                                filaString = filaString & "".PadRight(col.MaxLength, " ")
                            End If

                        Case GetType(System.DateTime), GetType(Date)
                            Dim x As String = "null"
                            If fila.Item(col) IsNot DBNull.Value Then
                                If DirectCast(fila.Item(col), DateTime) <> DateTime.MinValue Then
                                    x = CDate(fila.Item(col)).ToString("yyyy-MM-dd HH:mm:ss")
                                End If
                            End If
                            filaString = filaString & x.PadRight(20, " ")

                        Case GetType(Byte())
                            Continue For
                        Case GetType(Double)
                            If fila.Item(col) IsNot DBNull.Value Then
                                Dim x As Double = CDbl(fila.Item(col))
                                filaString = filaString + (x.ToString(Globalization.CultureInfo.InvariantCulture)).PadRight(20, " ")
                            Else
                                filaString = filaString & "null".PadRight(20, " ")
                            End If
                        Case Else
                            If fila.Item(col) IsNot DBNull.Value Then
                                filaString = filaString & fila.Item(col).ToString().PadRight(20, " ")
                            Else
                                filaString = filaString & "null".PadRight(20, " ")
                            End If
                    End Select
                Next
                myOut.AppendLine(filaString)

            Next

            Return myOut.ToString

        Catch ex As Exception
            Throw New Exception(ex.Message, ex)
        End Try

    End Function
    Public Shared Function LeeMysqlByteArray(ByVal bd As Common.DbConnection, ByVal sqlQuery As String) As Byte()
        Dim ms As New IO.MemoryStream
        Dim sw As New IO.StreamWriter(ms)
        Dim query As String = ""
        Try

            query = sqlQuery.HexToString.ConvierteDeRoman8AWindows

            Dim dt As DataTable = ObtieneDataTable(bd, query)


            Dim posicion As Integer = 1
            Dim filaString As String = "NUMREG=" & dt.Rows.Count & "|"


            '*** Antes de comenzar, calculamos el tamaño de cada columna
            '*** Esto es importante porque tenemos que saber el tamaño de cada columna


            For Each col As DataColumn In dt.Columns


                '*** Definimos el tamaño del contenido que tiene cada campo del registro de base de datos
                '*** Por ser Longbinary, no vamos a poder definirlo, porque esta mecánica trata de cambiar cualquier campo binario
                '*** Por uno que se pueda editar (y cualquier programador pueda conocer de antemano).
                '*** El resto, lo hacemos en función del tipo de dato.
                Dim tipo As Type = col.DataType

                Dim tipoString As String
                Dim tamC As Integer
                Select Case tipo
                    Case GetType(System.String)
                        tipoString = "X"
                        tamC = col.MaxLength
                    Case GetType(System.DateTime), GetType(Date)
                        tipoString = "F"
                        tamC = 20

                    Case GetType(Byte())
                        Continue For
                    Case Else
                        tipoString = "N"
                        tamC = 20

                End Select


                If tamC > 1024 OrElse tamC < 0 Then
                    '*** Si la representación del campo excede de un registro.
                    '*** no lo convertiremos.
                Else
                    filaString = filaString & col.ColumnName & "(" & tipoString & posicion.ToString & ";" & tamC.ToString & ")|"
                    posicion += tamC
                End If

                '*** en este instante, disponemos de todos los datos para construir
                '*** la línea de definición de la tabla (nombre de campos, tamaño y posición

            Next
            sw.WriteLine(filaString)

            For Each fila As DataRow In dt.Rows
                filaString = ""
                For Each col As DataColumn In dt.Columns
                    Dim tipo As Type = col.DataType
                    Select Case tipo
                        Case GetType(System.String)
                            If col.MaxLength > 1024 OrElse col.MaxLength < 0 Then Continue For
                            If fila.Item(col) IsNot DBNull.Value Then
                                filaString = filaString & fila.Item(col).ToString().PadRight(col.MaxLength, " ")
                            Else
                                filaString = filaString & "".PadRight(col.MaxLength, " ")
                            End If

                        Case GetType(System.DateTime), GetType(Date)
                            Dim x As String = "null"
                            If fila.Item(col) IsNot DBNull.Value Then
                                If DirectCast(fila.Item(col), DateTime) <> DateTime.MinValue Then
                                    x = CDate(fila.Item(col)).ToString("yyyy-MM-dd HH:mm:ss")
                                End If
                            End If
                            filaString = filaString & x.PadRight(20, " ")

                        Case GetType(Byte())
                            Continue For
                        Case GetType(Double)
                            If fila.Item(col) IsNot DBNull.Value Then
                                Dim x As Double = CDbl(fila.Item(col))
                                filaString = filaString + (x.ToString(Globalization.CultureInfo.InvariantCulture)).PadRight(20, " ")
                            Else
                                filaString = filaString & "null".PadRight(20, " ")
                            End If
                        Case Else
                            If fila.Item(col) IsNot DBNull.Value Then
                                filaString = filaString & fila.Item(col).ToString().PadRight(20, " ")
                            Else
                                filaString = filaString & "null".PadRight(20, " ")
                            End If
                    End Select
                Next
                sw.WriteLine(filaString)

            Next
            sw.Close()
            Return ms.ToArray
        Catch ex As Exception
            Throw New Exception(ex.Message, ex)
        End Try

    End Function
End Class
