' Turns saved report layouts into printed output: a layout given as bytes is decoded as UTF-8
' text, written into a memory stream and loaded as an XtraReport before the same-named overload
' that takes a report does the work. ExcelAInforme asks the user for a spreadsheet file and a row
' range, reads columns A to Z of those rows from the first worksheet into FilaExcel objects, and
' passes that list on as the data source. MuestraImpresos fills report parameters, binds the data,
' and then either exports to a file chosen by its extension or opens a preview panel in the given
' document group.
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraReports.Parameters
Imports DevExpress.Mvvm.Xpf.XtraDocumentBroker
Imports System.IO
Imports System.Reflection
Imports DevExpress.XtraPrinting.Native
Imports DevExpress.Utils
Imports DevExpress.Spreadsheet
Imports DevExpress.Xpf.Ribbon.Customization
Imports System.Text.RegularExpressions

Public Class InformesGenerico
    Public Shared Sub ExcelAInforme(Titulo As String, Fichero As Byte(), GrupoDocumentos As DevExpress.Xpf.Docking.DocumentGroup, dc As DevExpress.Xpf.Docking.DockController, Optional ByVal FicheroDestino As String = Nothing, Optional Parametros As Hashtable = Nothing, Optional ByVal MostrarPanelParametros As Boolean = False)
        Dim xrText = System.Text.Encoding.UTF8.GetString(Fichero)
        Using tr As New StreamWriter(New MemoryStream())
            tr.Write(xrText)
            tr.Flush()
            tr.BaseStream.Position = 0
            Try
                Dim x As XtraReport = XtraReport.FromStream(tr.BaseStream, True)
                ExcelAInforme(Titulo, x, GrupoDocumentos, dc, FicheroDestino, Parametros, MostrarPanelParametros)
            Catch rex As ReflectionTypeLoadException
                Dim msg As String = ""
                For Each Item In rex.LoaderExceptions
                    msg += Item.Message + Chr(13) + Chr(10)
                    If Item.InnerException IsNot Nothing Then msg += Item.InnerException.Message + Chr(13) + Chr(10)
                Next
                MsgBox(msg)
            End Try
        End Using
    End Sub
    Public Shared Sub ExcelAInforme(Titulo As String, xr As XtraReport, GrupoDocumentos As DevExpress.Xpf.Docking.DocumentGroup, dc As DevExpress.Xpf.Docking.DockController, Optional ByVal FicheroDestino As String = Nothing, Optional Parametros As Hashtable = Nothing, Optional ByVal MostrarPanelParametros As Boolean = False)
        Dim op As New Microsoft.Win32.OpenFileDialog
        op.Filter = "Fichero Excel (*.xls, *.xlsx, *.csv)|*.xls;*.xlsx;*.csv"
        op.DefaultExt = ".xls"
        ' ShowDialog returns a nullable Boolean, so a cancelled or dismissed dialog ends the
        ' method without asking for a range.
        If op.ShowDialog() Then
            Dim Rango As String
            Dim Desde As Integer
            Dim Hasta As Integer
            ' Repeats until the range is accepted or the input is empty (InputBox also returns an
            ' empty string on Cancel), in which case nothing is loaded below.
            Do
                Try
                    Rango = InputBox("Introduzca Rango de filas", "Rango de Filas", "2-10")
                    If Rango = "" Then Exit Do
                    If Rango <> "" Then
                        Dim r = Rango.Split("-")
                        If r.Length <> 2 Then Throw New Exception("Rango Incorrecto")
                        ' Both ends must pass IsValid, so "2-10" is accepted but "2-150" and
                        ' "02-10" are rejected and the prompt is shown again.
                        If IsValid(r(0)) = False Then Throw New Exception("Rango Incorrecto")
                        If IsValid(r(1)) = False Then Throw New Exception("Rango Incorrecto")
                        Desde = Integer.Parse(Rango.Split("-")(0))
                        Hasta = Integer.Parse(Rango.Split("-")(1))
                        ' Rows are 1-based and the range must ascend: "7-3" and "0-5" are
                        ' rejected, while "3-3" reads a single row.
                        If Desde < 1 OrElse Desde > Hasta Then Throw New Exception("Rango Incorrecto")
                    End If
                    Exit Do
                Catch ex As Exception
                    DevExpress.Xpf.Core.DXMessageBox.Show("Rango incorrecto", "Error")
                End Try
            Loop
            If Rango <> "" Then
                Dim wb As New DevExpress.Spreadsheet.Workbook
                Dim lista As New System.Collections.Generic.List(Of FilaExcel)
                ' The extension is compared in lower case, so "Datos.XLSX" loads as Xlsx; any
                ' other extension leaves the workbook empty.
                Select Case op.FileName.Split(".").Last.ToLower
                    Case "xls"
                        wb.LoadDocument(op.FileName, DevExpress.Spreadsheet.DocumentFormat.Xls)
                    Case "xlsx"
                        wb.LoadDocument(op.FileName, DevExpress.Spreadsheet.DocumentFormat.Xlsx)
                    Case "csv"
                        wb.LoadDocument(op.FileName, DevExpress.Spreadsheet.DocumentFormat.Csv)
                End Select
                ' Both ends are inclusive: for range 3-7 five FilaExcel objects are added, in row
                ' order.
                For Fila As Integer = Desde To Hasta
                    Dim fi As New FilaExcel
                    ' Columna 65 to 90 are the character codes of A to Z, so for row 3 and Columna
                    ' 67 the cell "C3" is read and its text goes into property C. The property
                    ' names of FilaExcel must match these letters, because GetProperty looks them
                    ' up by name.
                    For Columna As Integer = 65 To 90
                        Dim valor As String = wb.Worksheets(0).Cells.Item(Chr(Columna) & Fila.ToString).Value.ToString
                        fi.GetType.GetProperty(Chr(Columna)).SetValue(fi, valor)
                    Next
                    lista.Add(fi)
                Next
                MuestraImpresos(Titulo, xr, lista, GrupoDocumentos, dc, FicheroDestino, Parametros, MostrarPanelParametros)
            End If
        End If
    End Sub
    Public Shared Function IsValid(inputString As String) As Boolean
        Dim regex As Regex
        ' Accepts one digit, two digits without a leading zero, or exactly 100000, so 0 to 99 pass
        ' and 100 does not.
        regex = New Regex("^[1-9]?[0-9]{1}$|^100000$")
        Return regex.IsMatch(inputString)
    End Function
    Public Shared Sub MuestraImpresos(Titulo As String, Fichero As Byte(), Datasource As Object, GrupoDocumentos As DevExpress.Xpf.Docking.DocumentGroup, dc As DevExpress.Xpf.Docking.DockController, Optional ByVal FicheroDestino As String = Nothing, Optional Parametros As Hashtable = Nothing, Optional ByVal MostrarPanelParametros As Boolean = False)
        Dim xrText = System.Text.Encoding.UTF8.GetString(Fichero)
        Using tr As New StreamWriter(New MemoryStream())
            tr.Write(xrText)
            tr.Flush()
            tr.BaseStream.Position = 0
            Try
                Dim x As XtraReport = XtraReport.FromStream(tr.BaseStream, True)
                MuestraImpresos(Titulo, x, Datasource, GrupoDocumentos, dc, FicheroDestino, Parametros, MostrarPanelParametros)
            Catch rex As ReflectionTypeLoadException
                Dim msg As String = ""
                For Each Item In rex.LoaderExceptions
                    msg += Item.Message + Chr(13) + Chr(10)
                    If Item.InnerException IsNot Nothing Then msg += Item.InnerException.Message + Chr(13) + Chr(10)
                Next
                MsgBox(msg)
            End Try
        End Using
    End Sub
    Public Shared Sub MuestraImpresos(Titulo As String, xr As XtraReport, Datasource As Object, GrupoDocumentos As DevExpress.Xpf.Docking.DocumentGroup, dc As DevExpress.Xpf.Docking.DockController, Optional FicheroDestino As String = Nothing, Optional Parametros As Hashtable = Nothing, Optional ByVal MostrarPanelParametros As Boolean = False)
        Try
            ' If the report has a parameter named "Fecha" it is set to the current time and
            ' hidden; First throws when it is missing, and the empty Catch lets reports without it
            ' go on.
            Try
                Dim pFecha = (From p As Parameter In xr.Parameters Where p.Name = "Fecha").First
                pFecha.Value = DateAndTime.Now
                pFecha.Visible = False
            Catch ex As Exception

            End Try
            ' Each Hashtable key is matched against the parameter names; a key with no matching
            ' parameter throws inside First, which is written to debug output and skipped so the
            ' rest are still applied.
            If Parametros IsNot Nothing Then
                Dim i As IDictionaryEnumerator = Parametros.GetEnumerator
                Do While (i.MoveNext())
                    Dim Entrada As DictionaryEntry = CType(i.Current, DictionaryEntry)
                    Try
                        Dim pr = (From p As Parameter In xr.Parameters Where p.Name = Entrada.Key).First
                        pr.Value = Entrada.Value
                    Catch ex As Exception
                        Debug.Write(ex.Message)
                    End Try
                Loop
            End If
            ' Set after the parameters so that the export or preview below works on both the
            ' parameter values and the data.
            xr.DataSource = Datasource

            ' A Nothing destination compares equal to "" in Visual Basic, so omitting the argument
            ' goes to the preview branch.
            If FicheroDestino <> "" Then
                ' The last dot-separated part, in lower case, picks the format: "salida.PDF"
                ' exports as PDF, and an unlisted extension writes nothing.
                Select Case FicheroDestino.Split(".").Last.ToLower
                    Case "pdf"
                        xr.ExportToPdf(FicheroDestino)
                    Case "xls"
                        xr.ExportToXls(FicheroDestino)
                    Case "xlsx"
                        xr.ExportToXlsx(FicheroDestino)
                    Case "csv"
                        xr.ExportToCsv(FicheroDestino)
                End Select
            Else
                ' Without a destination file the report opens in a preview tab of the group.
                Dim Visor As New ucVisualizadorInformes
                Visor.Visualizador.DocumentSource = xr
                ' The pages are built here, after the viewer has been given the report as its
                ' source.
                xr.CreateDocument()
                ' ImmediatelyRemove drops the panel from the group when its tab is closed, so each
                ' call adds a new tab.
                Dim Panel As New DevExpress.Xpf.Docking.DocumentPanel With {.Caption = Titulo, .Content = Visor, .ClosingBehavior = DevExpress.Xpf.Docking.ClosingBehavior.ImmediatelyRemove}
                GrupoDocumentos.Items.Add(Panel)
                dc.Activate(Panel)
            End If
        Catch ex As Exception
            ' Any failure while preparing, exporting or showing the report is reported here with
            ' its message, full text and stack trace instead of reaching the caller.
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message & Chr(13) & Chr(10) & ex.ToString & Chr(13) & Chr(10) & ex.StackTrace, "Atención", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Stop)
        Finally

        End Try
    End Sub
End Class
''' <summary>
''' Holds one spreadsheet row as text, one property per column letter A to Z; ExcelAInforme sets the
''' properties by name, so renaming or removing one makes its GetProperty lookup fail.
''' </summary>
Public Class FilaExcel
    Public Property A As String
    Public Property B As String
    Public Property C As String
    Public Property D As String
    Public Property E As String
    Public Property F As String
    Public Property G As String
    Public Property H As String
    Public Property I As String
    Public Property J As String
    Public Property K As String
    Public Property L As String
    Public Property M As String
    Public Property N As String
    Public Property O As String
    Public Property P As String
    Public Property Q As String
    Public Property R As String
    Public Property S As String
    Public Property T As String
    Public Property U As String
    Public Property V As String
    Public Property W As String
    Public Property X As String
    Public Property Y As String
    Public Property Z As String

End Class
