' Layout item that carries a PropiedadesTS object, exposes its field name as NombreCampo, and on
' load points a hosted lookup editor at the configured display and value fields.
Imports DevExpress.Xpf.LayoutControl

Public Class tsLayoutItem
    Inherits LayoutItem

    Public Property PropiedadesTS As PropiedadesTS
    ''' <summary>
    ''' Creates the PropiedadesTS instance that NombreCampo reads and writes through.
    ''' </summary>
    Public Sub New()
        Me.PropiedadesTS = New PropiedadesTS
    End Sub

    Public Event cargado()

    ''' <summary>
    ''' Field the item edits (PropiedadesTS.NombreCampo).
    ''' </summary>
    Public Property NombreCampo As String
        Get
            Return PropiedadesTS.NombreCampo
        End Get
        Set(value As String)
            PropiedadesTS.NombreCampo = value
        End Set
    End Property
    ''' <summary>
    ''' Fields a list editor shows and stores (DisplayMember and ValueMember).
    ''' </summary>
    Public Property CampoTexto As String
    Public Property CampoValor As String

    Private Sub tsLayoutItem_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Only lookup-based editors are configured; other content is left alone, and an empty
        ' field name keeps the editor's existing member.
        Dim Lista = TryCast(Content, DevExpress.Xpf.Editors.LookUpEditBase)
        If Lista IsNot Nothing Then
            If Not String.IsNullOrEmpty(CampoTexto) Then Lista.DisplayMember = CampoTexto
            If Not String.IsNullOrEmpty(CampoValor) Then Lista.ValueMember = CampoValor
        End If
    End Sub
End Class
