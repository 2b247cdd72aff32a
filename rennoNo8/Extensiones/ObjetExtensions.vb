Imports Microsoft.EntityFrameworkCore
Imports Microsoft.EntityFrameworkCore.Infrastructure
Imports Newtonsoft.Json

Namespace Extensiones
''' <summary>
''' Métodos de extensión para objetos tipo <typeparamref name="Object"/>
''' </summary>
Public Module ObjetExtensions
    <System.Runtime.CompilerServices.Extension()>
    Public Function ObjetoNothingAVacio(Cadena As Object) As String
        If Cadena Is Nothing Then Return ""
        Return Cadena.ToString

    End Function

    ''' <summary>
    ''' Obtiene el contexto EF de un objeto EF
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Function GetDbContext(Of T As Class)(dbSet As DbSet(Of T)) As DbContext

        ' The DbSet service provider is scoped to its owning context, so ICurrentDbContext
        ' resolves to that context.
        Dim infrastructure = CType(dbSet, IInfrastructure(Of IServiceProvider))
        Dim serviceProvider As IServiceProvider = infrastructure.Instance

        Dim currentDbContext = TryCast(serviceProvider.GetService(GetType(ICurrentDbContext)), ICurrentDbContext)
        Return currentDbContext.Context

    End Function

    ''' <summary>
    ''' Clona un objeto serializable en otro objeto diferente (Requiere libreria Newtonsoft)
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Function Clonar(Of T)(self As T) As T
        ' Only members that Json.NET serializes are copied. With default settings a reference loop
        ' throws.
        Dim serialized As String = JsonConvert.SerializeObject(self)
        Return JsonConvert.DeserializeObject(Of T)(serialized)
    End Function

    ''' <summary>
    ''' Copia las propiedades de un objeto a otro
    ''' </summary>
    ''' <typeparam name="T">Tipo objetos a copiar</typeparam>
    ''' <param name="Destino">Objeto destino</param>
    ''' <param name="Origen">Objeto origen</param>
    <System.Runtime.CompilerServices.Extension()>
    Public Sub CopiarPropiedadesDe(Of T)(Destino As T, Origen As T)
        ' Only writable properties of the destination runtime type are copied. Values are
        ' assigned, not cloned.
        Dim todas = Destino.GetType.GetProperties.Where(Function(x) x.CanWrite).ToList
        For Each Propiedad In todas
            ' Origen must expose a property with each name, or GetProperty returns Nothing and
            ' GetValue throws.
            Propiedad.SetValue(Destino, Origen.GetType.GetProperty(Propiedad.Name).GetValue(Origen))
        Next

    End Sub

End Module
End Namespace
