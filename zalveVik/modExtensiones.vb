' Gathers helpers shared across the program: depth-first searches down and up the WPF visual tree,
' collection of data-row handles from a DevExpress grid, reflection over a type's public
' properties to build grid columns, and rendering of a UI element to JPEG bytes. ObtieneCampos
' feeds AgregaTodosCampos, and GetDataRowHandles relies on GetDataRowHandlesInGroup for collapsed
' groups. The remaining helpers stand alone.
Imports System.IO
Imports System.Linq.Expressions
Imports System.Reflection
Imports System.Windows
Imports System.Windows.Media
Imports DevExpress.Xpf.Grid
Imports DevExpress.Spreadsheet

Public Module modExtensiones

    ''' <summary>
    ''' Searches descendants depth first, testing each child and then its whole subtree before the
    ''' next sibling, and returns the first match or Nothing. The starting object itself is never
    ''' tested.
    ''' </summary>
    Public Function ObtieneHijoDeTipo(Of T As DependencyObject)(ByVal depObj As DependencyObject) As T
        If depObj Is Nothing Then Return Nothing
        For i As Integer = 0 To VisualTreeHelper.GetChildrenCount(depObj) - 1
            Dim child As DependencyObject = VisualTreeHelper.GetChild(depObj, i)
            Dim result As T = TryCast(child, T)
            If result Is Nothing Then
                result = ObtieneHijoDeTipo(Of T)(child)
            End If
            If Not (result Is Nothing) Then
                Return result
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Adds every matching descendant to lista, creating the list if it is Nothing. The search does
    ''' not descend below a match, so a match nested inside another match is not added.
    ''' </summary>
    Public Sub ObtieneHijosDeTipo(Of T As DependencyObject)(ByVal depObj As DependencyObject, ByRef lista As List(Of T))
        If Not (depObj Is Nothing) Then
            If lista Is Nothing Then
                lista = New List(Of T)
            End If
            For i As Integer = 0 To VisualTreeHelper.GetChildrenCount(depObj) - 1
                Dim child As DependencyObject = VisualTreeHelper.GetChild(depObj, i)
                Dim result As T = TryCast(child, T)
                If Not (result Is Nothing) Then
                    lista.Add(result)
                Else
                    ObtieneHijosDeTipo(Of T)(child, lista)
                End If

            Next i
        End If

    End Sub

    ''' <summary>
    ''' Returns the nearest visual ancestor of type T, or Nothing at the root or for a null start.
    ''' Each level recurses once on its parent, and Exit Do ends the loop after that first parent.
    ''' </summary>
    Public Function ObtienePadreDeTipo(Of T As DependencyObject)(ByVal depObj As DependencyObject) As T
        If depObj Is Nothing Then : Return Nothing : End If

        Dim padre As DependencyObject
        Dim result As T
        Do
            padre = VisualTreeHelper.GetParent(depObj)
            If padre IsNot Nothing Then
                result = TryCast(padre, T)
                If result Is Nothing Then
                    result = ObtienePadreDeTipo(Of T)(padre)
                End If
                If Not (result Is Nothing) Then
                    Return result
                End If
                Exit Do
            End If
        Loop While padre IsNot Nothing

        Return Nothing
    End Function

    ''' <summary>
    ''' Lists data-row handles in visible order. Visible data rows are added directly. Expanded
    ''' group rows add nothing themselves because their children appear later among the visible
    ''' rows. Collapsed groups are searched recursively, so their hidden data rows are still
    ''' included.
    ''' </summary>
    Public Function GetDataRowHandles(ByVal grid As DevExpress.Xpf.Grid.GridControl) As List(Of Integer)
        Dim lista As New List(Of Integer)

        For i As Integer = 0 To grid.VisibleRowCount - 1
            Dim rowHandle As Integer = grid.GetRowHandleByVisibleIndex(i)
            If grid.IsGroupRowHandle(rowHandle) Then
                If Not grid.IsGroupRowExpanded(rowHandle) Then
                    lista.AddRange(GetDataRowHandlesInGroup(grid, rowHandle))
                End If
            Else
                lista.Add(rowHandle)
            End If
        Next
        Return lista
    End Function

    ''' <summary>
    ''' Returns every data-row handle under a group, descending into nested groups whether or not
    ''' they are expanded.
    ''' </summary>
    Private Function GetDataRowHandlesInGroup(ByVal grid As DevExpress.Xpf.Grid.GridControl, ByVal groupRowHandle As Integer) As List(Of Integer)
        Dim lista As New List(Of Integer)
        For i As Integer = 0 To grid.GetChildRowCount(groupRowHandle) - 1
            Dim childRowHandle As Integer = grid.GetChildRowHandle(groupRowHandle, i)
            If grid.IsGroupRowHandle(childRowHandle) Then
                lista.AddRange(GetDataRowHandlesInGroup(grid, childRowHandle))
            Else
                lista.Add(childRowHandle)
            End If
        Next
        Return lista
    End Function

    Public Function ObtieneCampos(T As Type) As List(Of String)
        Dim campos As New List(Of String)
        ' Keeps properties whose type name contains none of EntityReference, EntityCollection,
        ' EntityState or EntityKey, and whose type has a base type not named EntityObject. Types
        ' with no base type, such as Object and interfaces, are excluded too.
        Dim fields As IEnumerable(Of PropertyInfo) = T.GetProperties().Where(Function(x) (Not x.PropertyType.Name.Contains("EntityReference") AndAlso Not x.PropertyType.Name.Contains("EntityCollection") AndAlso Not x.PropertyType.Name.Contains("EntityState") AndAlso Not x.PropertyType.Name.Contains("EntityKey") AndAlso (x.PropertyType.BaseType IsNot Nothing AndAlso x.PropertyType.BaseType.Name <> "EntityObject")))
        For Each campo As PropertyInfo In fields
            campos.Add(campo.Name)
        Next
        Return campos
    End Function
    Public Sub AgregaTodosCampos(tsgrid As tsGridControl, T As Type, Visible As Boolean, Optional SoloLectura As Boolean = True)
        Try

            Dim campos As List(Of String) = ObtieneCampos(T)
            For Each CampoTS As String In campos
                ' A field gets a column only if no existing column is bound to it and its name is
                ' not "seleccionar" in any letter case. Because And does not short-circuit, both
                ' tests always run.
                If tsgrid.Columns.Any(Function(x) x.FieldName = CampoTS) = False And CampoTS.ToLower() <> "seleccionar" Then
                    Dim ncol As New tsGridColumn
                    ncol.FieldName = CampoTS
                    ncol.IsSmart = True
                    ncol.Visible = Visible
                    ncol.ReadOnly = SoloLectura
                    tsgrid.Columns.Add(ncol)
                End If

            Next

        Catch ex As Exception
            ' Rethrows any failure with the same message and keeps the original as the inner
            ' exception.
            Throw New Exception(ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Retorna una 'Screen Capture' de UIElement con los parametros dados
    ''' </summary>
    ''' <param name="source">Elemento</param>
    ''' <param name="scale">Factor de aumento\decremento, ejem. 1.5 = 150% del tamaño original</param>
    ''' <param name="quality">Calidad de la imagen (0 - 100)</param>
    ''' <returns>lista de bytes resultante</returns>
    Public Function ObtieneImagen(ByVal source As UIElement, ByVal scale As Double, ByVal quality As Integer) As Byte()
        Dim actualHeight As Double = source.RenderSize.Height
        Dim actualWidth As Double = source.RenderSize.Width
        ' The output pixel size is the rendered size times scale: 200×100 at 1.5 gives 300×150,
        ' and CInt rounds fractional sizes.
        Dim renderHeight As Double = actualHeight * scale
        Dim renderWidth As Double = actualWidth * scale

        Dim renderTarget As New System.Windows.Media.Imaging.RenderTargetBitmap(CInt(renderWidth), CInt(renderHeight), 96, 96,
                                               PixelFormats.Pbgra32)
        Dim sourceBrush As New VisualBrush(source)

        Dim drawingVisual As New DrawingVisual()
        Dim drawingContext As DrawingContext = drawingVisual.RenderOpen()

        Using drawingContext
            ' The transform scales drawing done in the element's own units up to fill the bitmap.
            ' The white rectangle goes under the element so transparent areas come out white in
            ' the JPEG, which has no alpha channel.
            drawingContext.PushTransform(New ScaleTransform(scale, scale))
            drawingContext.DrawRectangle(Brushes.White, Nothing,
                  New Rect(New Point(0, 0), New Point(actualWidth, _
                                                      actualHeight)))
            drawingContext.DrawRectangle(sourceBrush, Nothing,
                  New Rect(New Point(0, 0), New Point(actualWidth, _
                                                      actualHeight)))
        End Using
        renderTarget.Render(drawingVisual)
        Dim jpgEncoder As New System.Windows.Media.Imaging.JpegBitmapEncoder()
        jpgEncoder.QualityLevel = quality
        jpgEncoder.Frames.Add(System.Windows.Media.Imaging.BitmapFrame.Create(renderTarget))
        Dim _imageAsBytes As Byte()
        Using _imageInMemory As New System.IO.MemoryStream
            jpgEncoder.Save(_imageInMemory)
            _imageAsBytes = _imageInMemory.ToArray
        End Using
        Return _imageAsBytes
    End Function

End Module
