' Shared WPF and data helpers that are independent of each other and keep no state. They enable or
' disable the controls inside a layout tree, load a BitmapImage from bytes or a stream, and tell
' whether another process with this program's name is running. They also build text search filters
' for string-based LINQ Where calls, either with the searched words written into the text or as
' numbered @n placeholders with a matching parameter array. Finally, they export lists to
' ClosedXML workbooks, saved to a file or returned as bytes.
Imports DevExpress.Data
Imports DevExpress.XtraPrinting.Native
Imports System.IO
Imports System.Windows.Controls
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Grid
Imports System.Windows
Imports DevExpress.Xpf.LayoutControl
Imports DevExpress.Xpf.Utils.Extensions
Imports System.Windows.Media.Imaging
Imports System.CodeDom
Imports System.Runtime.CompilerServices
Imports System.Security.Policy
Imports System.Windows.Markup
Imports renveVik.Extensiones

Namespace Utilidades
Public Class Varias

	''' <summary>
	''' Walks the tree depth first: SoloLectura True disables every Control reached, and False
	''' re-enables it. Only isEnabled is changed.
	''' </summary>
	Public Shared Sub EstableceSoloLecturaRecursivo(Objeto As Object, SoloLectura As Boolean)

		' Objeto is late-bound and must expose Children. Cases test with TypeOf, so types derived
		' from Control, LayoutGroup or Grid also match; any other child is left as it is.
		For Each hijo As Object In Objeto.Children
			' The first matching case wins, so a child that is a Control is switched as a whole
			' and never descended into.
			Select Case True
				Case TypeOf hijo Is System.Windows.Controls.Control
					hijo.isEnabled = Not SoloLectura
				Case TypeOf hijo Is LayoutGroup
					EstableceSoloLecturaRecursivo(hijo, SoloLectura)
				Case TypeOf hijo Is Grid
					EstableceSoloLecturaRecursivo(hijo, SoloLectura)
			End Select
		Next

	End Sub


	''' <summary>
	''' The MemoryStream wraps the array and is left open, because it stays the image's
	''' StreamSource.
	''' </summary>
	Public Shared Function ByteArraytoBitmapImage(byteArray As Byte()) As BitmapImage

		Dim memStream As MemoryStream = New MemoryStream(byteArray)
		Dim imagen As BitmapImage = New BitmapImage()

		' StreamSource must be set between BeginInit and EndInit. EndInit starts decoding, so
		' bytes that are not a readable image fail there.
		imagen.BeginInit()
		imagen.StreamSource = memStream
		imagen.EndInit()

		Return imagen

	End Function

	''' <summary>
	''' Same as ByteArraytoBitmapImage, but on a stream the caller owns. It is not closed here.
	''' </summary>
	Public Shared Function StreamToBitmapImage(st As Stream) As BitmapImage

		Dim imagen As BitmapImage = New BitmapImage()

		imagen.BeginInit()
		imagen.StreamSource = st
		imagen.EndInit()

		Return imagen

	End Function


	Public Shared Function PrevInstance() As Boolean

		Try

			' The returned array includes the current process, so UBound > 0 means two or more,
			' for example two processes give UBound 1 and True.
			If UBound(Process.GetProcessesByName(Process.GetCurrentProcess.ProcessName)) > 0 Then

				Return True

			Else

				Return False

			End If

		Catch ex As Exception

			' Any failure while listing processes is reported as no other instance.
			Return False

		End Try

	End Function


	''' <summary>
	''' Genera una expression de busqueda con el formato necesario para las funciones Where o FindAll de LINQ, de una manera estándar para todos los campos numericos y alfabéticos por coincidencia.
	''' </summary>
	Public Shared Function GeneraExpresionBusqueda(TextoAbuscar As String, CamposBusquedaNumericos As String(), CamposBusquedaAlfabeticos As String(), CamposBusquedaAlfabeticosPorIgualdad As String(), Optional CamposBusquedaAlfabeticosPorComienzo As String() = Nothing, Optional TipoBusqueda As String = "and") As String

		' Each field group is joined with OrElse, so for text "ana 5", Nombre alphabetic and Id
		' numeric the result is Id=5 OrElse (Nombre.Contains("ana") and Nombre.Contains("5")).
		Dim expBusqueda As String = ""

		' Splitting on single spaces and dropping blank pieces turns runs of spaces into separate
		' words; blank text gives no words at all.
		Dim campos = TextoAbuscar.Trim.Split(" ").Where(Function(x) x.Trim <> "")

		If CamposBusquedaNumericos IsNot Nothing Then

			For Each texto In campos

				Dim textoNum As String
				textoNum = texto.Replace(",", ".")

				' Commas become dots before the check, and the parse uses the current culture.
				If CamposBusquedaNumericos.Count > 0 AndAlso Double.TryParse(textoNum, Nothing) Then
					For Each campo In CamposBusquedaNumericos

						' Trailing dots are dropped, so the word "7." is written as 7.
						expBusqueda += " OrElse " & campo & "=" & textoNum.TrimEnd(".")

					Next
				End If

			Next

		End If

		If CamposBusquedaAlfabeticos IsNot Nothing Then

			For Each campo In CamposBusquedaAlfabeticos

				Dim expCampo As String = ""
				For Each texto In campos
					' Embedded double quotes are doubled so the word stays inside its quoted
					' literal in the expression.
					texto = texto.Replace("""", """""")
					expCampo = expCampo & $" {TipoBusqueda} {campo}.Contains(""{texto}"")"
				Next

				' Strips the leading " and " (two spaces plus the operator, 5 chars for "and").
				' With no words in the search text, expCampo is empty and the group is skipped.
				If expCampo <> "" Then
					expCampo = "(" & expCampo.Substring(2 + TipoBusqueda.Length) & ")"

					expBusqueda += " OrElse " & expCampo
				End If

			Next

		End If

		If CamposBusquedaAlfabeticosPorIgualdad IsNot Nothing Then

			Dim expCampoIgualdad As String = ""

			For Each texto In campos
				If CamposBusquedaAlfabeticosPorIgualdad.Count > 0 Then
					For Each campo In CamposBusquedaAlfabeticosPorIgualdad

						expCampoIgualdad += " OrElse " & campo & "=""" & texto.Replace("""", """""") & """"

					Next
				End If
			Next

			' Requires at least one word and one field, since Substring(8) removes the first "
			' OrElse " and throws on an empty string.
			expCampoIgualdad = "(" & expCampoIgualdad.Substring(8) & ")"

			expBusqueda += " OrElse " & expCampoIgualdad

		End If

		If CamposBusquedaAlfabeticosPorComienzo IsNot Nothing Then

			Dim expCampoComienza As String = ""

			For Each texto In campos
				If CamposBusquedaAlfabeticosPorComienzo.Count > 0 Then
					For Each campo In CamposBusquedaAlfabeticosPorComienzo

						' Every field and word pair is joined with TipoBusqueda, not OrElse, so
						' with "and" all prefixes must match.
						expCampoComienza += $" {TipoBusqueda} {campo}.StartsWith(""{texto.Replace("""", """""")}"")"

					Next
				End If
			Next

			' Removes the leading " and" but keeps one space, giving for example "(
			' Codigo.StartsWith("ab"))". Empty input throws here as well.
			expCampoComienza = "(" & expCampoComienza.Substring(1 + TipoBusqueda.Length) & ")"

			expBusqueda = expBusqueda & " OrElse " & expCampoComienza

		End If

		If expBusqueda <> "" Then
			' " OrElse " is 8 characters, so this drops the separator before the first group.
			Return expBusqueda.Substring(8)
		Else
			Return ""
		End If

	End Function

	''' <summary>
	''' Genera una expression de busqueda con el formato necesario para las funciones Where de Linq, para reemplazar con parámetros seguros, los valores de los argumentos de Linq
	''' </summary>
	Public Shared Function GeneraExpresionBusqueda(TextoAbuscar As String, CamposBusquedaIntegers As String(), CamposBusquedaDoubles As String(), CamposBusquedaAlfabeticos As String(), CamposBusquedaAlfabeticosPorIgualdad As String(), ByRef Parametros As Object(), Optional CamposBusquedaAlfabeticosPorComienzo As String() = Nothing, Optional TipoBusqueda As String = "and") As String

		Dim expBusqueda As String = ""

		Dim campos = TextoAbuscar.Trim.Split(" ").Where(Function(x) x.Trim <> "")
		' numParametro is shared by all sections, so placeholders @0, @1 and so on follow the
		' order of Parametros across every group.
		Dim numParametro As Integer = 0
		If CamposBusquedaIntegers IsNot Nothing Then
			For Each texto In campos


				Dim textoNum As String
				textoNum = texto.Replace(",", ".")

				' Only words without a decimal separator count as integers.
				If Not textoNum.Contains(".") AndAlso CamposBusquedaIntegers.Count > 0 AndAlso Integer.TryParse(textoNum, Nothing) Then
					For Each campo In CamposBusquedaIntegers

						expBusqueda += " orelse " & campo & "=@" & numParametro.ToString
						' The array grows one slot per placeholder, so it ends with exactly
						' numParametro items. If no placeholder is made, the caller's array is
						' left as passed.
						ReDim Preserve Parametros(numParametro)
						Parametros(numParametro) = Integer.Parse(textoNum, System.Globalization.CultureInfo.InvariantCulture)
						numParametro += 1

					Next
				End If

			Next

		End If

		If CamposBusquedaDoubles IsNot Nothing Then
			For Each texto In campos


				Dim textoNum As String
				textoNum = texto.Replace(",", ".")

				' Parsed with the invariant culture after commas become dots, so "1,5" gives 1.5.
				' An integer word also matches here, so "12" with Id as integer and Precio as
				' double gives Id=@0 orelse Precio=@1 with {12, 12.0}.
				If CamposBusquedaDoubles.Count > 0 AndAlso Double.TryParse(textoNum, System.Globalization.NumberStyles.Float Or System.Globalization.NumberStyles.AllowThousands, System.Globalization.CultureInfo.InvariantCulture, Nothing) Then
					For Each campo In CamposBusquedaDoubles

						expBusqueda += " orelse " & campo & "=@" & numParametro.ToString
						ReDim Preserve Parametros(numParametro)
						Parametros(numParametro) = Double.Parse(textoNum, System.Globalization.CultureInfo.InvariantCulture)
						numParametro += 1

					Next
				End If

			Next

		End If

		If CamposBusquedaAlfabeticos IsNot Nothing Then

			For Each campo In CamposBusquedaAlfabeticos

				Dim expCampo As String = ""
				For Each texto In campos
					' Quotes are removed rather than doubled because the word travels as a
					' parameter value, not inside the expression text.
					texto = texto.Replace("""", "")
					expCampo = expCampo & $" {TipoBusqueda} {campo}.Contains(@{numParametro.ToString})"
					ReDim Preserve Parametros(numParametro)
					Parametros(numParametro) = texto
					numParametro += 1
				Next

				If expCampo <> "" Then
					expCampo = "(" & expCampo.Substring(2 + TipoBusqueda.Length) & ")"

					expBusqueda += " orelse " & expCampo
				End If

			Next

		End If

		If CamposBusquedaAlfabeticosPorIgualdad IsNot Nothing Then

			Dim expCampoIgualdad As String = ""

			For Each texto In campos
				If CamposBusquedaAlfabeticosPorIgualdad.Count > 0 Then
					For Each campo In CamposBusquedaAlfabeticosPorIgualdad

						expCampoIgualdad += " orelse " & campo & "=@" & numParametro.ToString
						ReDim Preserve Parametros(numParametro)
						Parametros(numParametro) = texto
						numParametro += 1

					Next
				End If
			Next

			' As in the other overload, this needs at least one word and one field, or
			' Substring(8) throws.
			expCampoIgualdad = "(" & expCampoIgualdad.Substring(8) & ")"

			expBusqueda += " orelse " & expCampoIgualdad

		End If

		If CamposBusquedaAlfabeticosPorComienzo IsNot Nothing Then

			Dim expCampoComienza As String = ""

			For Each texto In campos
				If CamposBusquedaAlfabeticosPorComienzo.Count > 0 Then
					For Each campo In CamposBusquedaAlfabeticosPorComienzo

						expCampoComienza += $" {TipoBusqueda} {campo}.StartsWith(@{numParametro.ToString})"
						ReDim Preserve Parametros(numParametro)
						Parametros(numParametro) = texto
						numParametro += 1

					Next
				End If
			Next

			expCampoComienza = "(" & expCampoComienza.Substring(1 + TipoBusqueda.Length) & ")"

			expBusqueda = expBusqueda & " orelse " & expCampoComienza

		End If

		If expBusqueda <> "" Then
			' " orelse " is also 8 characters long.
			Return expBusqueda.Substring(8)
		Else
			Return ""
		End If

	End Function


	Public Shared Sub IEnumerableAExcel(Of t)(Datos As IEnumerable(Of t), Fichero As String)

		Dim LibroExcel As New ClosedXML.Excel.XLWorkbook
		' Each call builds a new workbook with one worksheet made from the converted table, and
		' SaveAs writes it to the Fichero path.
		Dim datatable As DataTable = Datos.CopyToDataTable()
		LibroExcel.AddWorksheet(datatable)
		LibroExcel.SaveAs(Fichero)

	End Sub


	''' <summary>
	''' For a List argument, overload resolution picks this version over the IEnumerable one.
	''' </summary>
	Public Shared Sub IEnumerableAExcel(Of t)(Datos As List(Of t), Fichero As String)

		Dim LibroExcel As New ClosedXML.Excel.XLWorkbook
		Dim datatable As DataTable = Datos.CopyToDataTable()
		LibroExcel.AddWorksheet(datatable)
		LibroExcel.SaveAs(Fichero)

	End Sub


	''' <summary>
	''' Genera un array de bytes con el excel
	''' </summary>
	Public Shared Function IEnumerableAExcel(Of t)(Datos As List(Of t)) As Byte()

		Dim LibroExcel As New ClosedXML.Excel.XLWorkbook
		Dim datatable As DataTable = Datos.CopyToDataTable()
		LibroExcel.AddWorksheet(datatable)

		' The workbook is saved into memory, and ToArray returns the whole buffer as the file's
		' bytes.
		Dim stream = New MemoryStream()
		LibroExcel.SaveAs(stream)
		stream.Position = 0
		Return stream.ToArray

	End Function

	''' <summary>
	''' Adds one worksheet per inner list, named by the entry at the same index in NombreTablas,
	''' which must have at least Datos.Count entries.
	''' </summary>
	Public Shared Function ListaIEnumerableAExcel(Of t)(Datos As List(Of List(Of t)), NombreTablas As List(Of String)) As Byte()

		Dim LibroExcel As New ClosedXML.Excel.XLWorkbook

		For n As Integer = 0 To Datos.Count - 1 Step (1)

			Dim Tabla = Datos(n)
			Dim datatable As DataTable = Tabla.CopyToDataTable()
			LibroExcel.AddWorksheet(datatable, NombreTablas(n))

		Next

		Dim stream = New MemoryStream()
		LibroExcel.SaveAs(stream)
		stream.Position = 0
		Return stream.ToArray

	End Function

End Class
End Namespace
