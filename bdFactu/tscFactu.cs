using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using bdFactu.db;
using bdFactu.dbcontext;
using Microsoft.EntityFrameworkCore;
using Microsoft.EntityFrameworkCore.Metadata;
using rennoNo8.Extensiones;
using renveVik;

namespace bdFactu;

/// <summary>
/// The program's context on the lanveDex database. dBfactuContext.cs holds its first sets; the
/// entities follow the scaffold naming (key first, FK X with navigation XNavigation, inverse
/// collections named after the dependent table), which OnModelCreating turns into the model.
/// </summary>
public partial class tscFactu : ItsContexto
{
    private static ServerVersion VersionServidor;
    private readonly string CadenaConexion;
    private readonly bool CargaDiferida;
    private string _ip;

    /// <summary>Logs written by GuardarCambios are marked as done by a superuser.</summary>
    public bool SuperUsuario { get; }

    /// <summary>GuardarCambios writes a change-log snapshot of each saved row of the table named by Aplicacion.</summary>
    public bool GeneraLogs { get; }

    /// <summary>Application that writes the logs (the upper-case table name, e.g. FACTURAS).</summary>
    public string Aplicacion { get; }

    /// <summary>Raised after GuardarCambios has saved.</summary>
    public event EventHandler GuardandoCambios;

    public tscFactu(string CadenaConexion, bool CargaDiferida = true, bool SuperUsuario = false, bool GeneraLogs = false, string Aplicacion = "")
    {
        this.CadenaConexion = CadenaConexion;
        this.CargaDiferida = CargaDiferida;
        this.SuperUsuario = SuperUsuario;
        this.GeneraLogs = GeneraLogs;
        this.Aplicacion = Aplicacion;
    }

    /// <summary>
    /// Opens a context on the named connection of Conexion.ListaConexiones ("" is the default), or
    /// on the connection string in LANVEDEX_CONEXION when that is set.
    /// </summary>
    public static tscFactu NuevoContexto(string NombreConexion = "", bool CargaDiferida = true, bool SuperUsuario = false, bool GeneraLogs = false, string Aplicacion = "")
    {
        string cadena = Environment.GetEnvironmentVariable("LANVEDEX_CONEXION");
        if (string.IsNullOrEmpty(cadena))
            cadena = NombreConexion == "" ? Conexion.ObtieneConexionDefecto() : Conexion.ObtieneConexionDefecto(NombreConexion);
        return new tscFactu(cadena, CargaDiferida, SuperUsuario, GeneraLogs, Aplicacion);
    }

    public virtual DbSet<almacenes> almacenes { get; set; }
    public virtual DbSet<autorizacionesgrupos> autorizacionesgrupos { get; set; }
    public virtual DbSet<cajas> cajas { get; set; }
    public virtual DbSet<certificados> certificados { get; set; }
    public virtual DbSet<codigospostales> codigospostales { get; set; }
    public virtual DbSet<cuentascorreo> cuentascorreo { get; set; }
    public virtual DbSet<detallesfacturas> detallesfacturas { get; set; }
    public virtual DbSet<empresas> empresas { get; set; }
    public virtual DbSet<extractosbancarios> extractosbancarios { get; set; }
    public virtual DbSet<ficheros> ficheros { get; set; }
    public virtual DbSet<ficherosconfiguracion> ficherosconfiguracion { get; set; }
    public virtual DbSet<fiestas> fiestas { get; set; }
    public virtual DbSet<logs> logs { get; set; }
    public virtual DbSet<menus> menus { get; set; }
    public virtual DbSet<movimientosbancarios> movimientosbancarios { get; set; }
    public virtual DbSet<municipios> municipios { get; set; }
    public virtual DbSet<permisos> permisos { get; set; }
    public virtual DbSet<peticionesverifactu> peticionesverifactu { get; set; }
    public virtual DbSet<plantillas> plantillas { get; set; }
    public virtual DbSet<procesos> procesos { get; set; }
    public virtual DbSet<provincias> provincias { get; set; }
    public virtual DbSet<registrosverifactu> registrosverifactu { get; set; }
    public virtual DbSet<seriesfacturas> seriesfacturas { get; set; }
    public virtual DbSet<stocks> stocks { get; set; }

    /// <summary>IP from which the database server sees this connection.</summary>
    public string ip => _ip ??= rennoNo8.DatabaseHelper.ObtieneIPMysql(this);

    protected override void OnConfiguring(DbContextOptionsBuilder optionsBuilder)
    {
        VersionServidor ??= ServerVersion.AutoDetect(CadenaConexion);
        optionsBuilder.UseLazyLoadingProxies(CargaDiferida).UseMySql(CadenaConexion, VersionServidor);
    }

    protected override void OnModelCreating(ModelBuilder modelBuilder)
    {
        var tipos = modelBuilder.Model.GetEntityTypes().Select(x => x.ClrType).ToList();
        foreach (var tipo in tipos)
        {
            var e = modelBuilder.Entity(tipo);
            if (tipo.Name is "vf_ficherosreducidos" or "vf_peticionesverifactureducidas") e.ToView(tipo.Name);
            else e.ToTable(tipo.Name);
            var propiedades = tipo.GetProperties(BindingFlags.Public | BindingFlags.Instance | BindingFlags.DeclaredOnly).OrderBy(x => x.MetadataToken).ToList();
            e.HasKey(propiedades[0].Name);
            foreach (var p in e.Metadata.GetProperties().Where(x => x.ClrType == typeof(string)).ToList())
                if (LongitudCampo(p.Name) is int l) p.SetMaxLength(l);
            // XNavigation goes by the key X; its inverse is <table>XNavigation, InverseXNavigation
            // or the collection named after this table.
            foreach (var p in propiedades.Where(x => x.Name.EndsWith("Navigation") && tipos.Contains(x.PropertyType)))
            {
                string fk = p.Name[..^"Navigation".Length];
                if (!propiedades.Any(x => x.Name == fk)) continue;
                var inversa = new[] { tipo.Name + fk + "Navigation", "Inverse" + fk + "Navigation", tipo.Name }
                    .Select(x => p.PropertyType.GetProperty(x)).FirstOrDefault(x => x != null && (x.PropertyType == tipo || x.PropertyType.IsAssignableTo(typeof(IEnumerable<>).MakeGenericType(tipo))));
                if (inversa?.PropertyType == tipo)
                    e.HasOne(p.PropertyType, p.Name).WithOne(inversa.Name).HasForeignKey(tipo, fk);
                else
                    e.HasOne(p.PropertyType, p.Name).WithMany(inversa?.Name).HasForeignKey(fk);
            }
        }
        // Lazy loading needs each navigation's field: the one its getter reads (ldfld, 0x7B).
        foreach (var n in modelBuilder.Model.GetEntityTypes().SelectMany(x => x.GetDeclaredNavigations()).Where(x => x.FieldInfo == null).ToList())
        {
            var il = n.PropertyInfo.GetMethod.GetMethodBody().GetILAsByteArray();
            n.FieldInfo = n.DeclaringType.ClrType.Module.ResolveField(BitConverter.ToInt32(il, Array.IndexOf(il, (byte)0x7B) + 1));
        }
    }

    /// <summary>Length of the text columns by name; null leaves a column unbounded (text).</summary>
    private static int? LongitudCampo(string campo) => campo switch
    {
        _ when campo.StartsWith("Observaciones") || campo is "Log" or "Detalle" or "Cuerpo" or "Accion" or "Ayuda" or "ValorAlfabeticoLargo" or "Huella" or "ErrorVerifactu" or "OtrosDatos" or "MensajeError" or "Destinatario" or "Copia" or "CopiaOculta" or "RutaFicheroAdjunto" => null,
        _ when campo.StartsWith("Telefono") || campo is "CIF" or "NIF" or "DocumentoIdentidad" or "FAX" or "DC" or "Serie" or "BIC" or "Tipo" => 20,
        _ when campo.StartsWith("Codigo") || campo.StartsWith("Email") || campo.StartsWith("ValorAlfabetico") || campo is "IBAN" or "Usuario" or "ip" or "Tabla" or "Aplicacion" or "VersionPrograma" or "CSV" or "SHA1Passwd" => 50,
        _ => 200,
    };

    /// <summary>
    /// Saves the pending changes. Each changed entity type's static GuardandoCambios hook runs
    /// first; with GeneraLogs, every saved row of the table named by Aplicacion gets a logs row
    /// whose Log is the serialized row (its mapped columns), which lanveDex reads back; an invoice's
    /// lines (DETALLESFACTURAS), a cash movement's file (FICHEROS) and a received invoice's lines,
    /// receipts, supplier and file get a logs row related to it.
    /// </summary>
    public int GuardarCambios()
    {
        var cambios = ChangeTracker.Entries().Where(x => x.State is EntityState.Added or EntityState.Modified or EntityState.Deleted)
            .Select(x => (x.Entity, x.Metadata, x.State)).ToList();
        foreach (var tipo in cambios.Select(x => x.Metadata.ClrType).Distinct())
            tipo.GetMethod("GuardandoCambios", BindingFlags.Public | BindingFlags.Static)?.Invoke(null, new object[] { this, Aplicacion, SuperUsuario });
        int n = SaveChanges();
        if (GeneraLogs)
            foreach (var c in cambios.Where(x => x.Metadata.GetTableName().ToUpper() == Aplicacion))
            {
                object id = c.Metadata.FindPrimaryKey().Properties[0].PropertyInfo.GetValue(c.Entity);
                int idLog = db.logs.GeneraLog(this, c.Metadata.GetTableName(), Aplicacion, id is int i ? i : 0, null, c.State.ToString(), renveVik.Utilidades.Serializar(Copia(c.Entity)), SuperUsuario);
                // lanveDex rebuilds an invoice's lines, a cash movement's file and a received invoice's lines, receipts,
                // supplier and file from the logs related to this one.
                void Relacionado(string Tabla, string AplicacionRelacionada, int idRelacionado, object Objeto) =>
                    db.logs.GeneraLog(this, Tabla, AplicacionRelacionada, idRelacionado, idLog, c.State.ToString(), renveVik.Utilidades.Serializar(Objeto), SuperUsuario);
                if (c.Entity is facturas f)
                    Relacionado("detallesfacturas", "DETALLESFACTURAS", f.idFactura, f.detallesfacturas.Select(Copia).Cast<detallesfacturas>().ToList());
                else if (c.Entity is facturasrecibidas r)
                {
                    Relacionado("detallesfacturasrecibidas", "DETALLESFACTURASRECIBIDAS", r.idFactura, r.detallesfacturasrecibidas.Select(Copia).Cast<detallesfacturasrecibidas>().ToList());
                    Relacionado("movimientoscaja", "MOVIMIENTOSCAJA_FR", r.idFactura, r.movimientoscaja.Select(Copia).Cast<movimientoscaja>().ToList());
                    if (r.idProveedorNavigation != null)
                        Relacionado("entidades", "ENTIDADES", r.idProveedorNavigation.idEntidad, Copia(r.idProveedorNavigation));
                }
                var fichero = (c.Entity as movimientoscaja)?.idFicheroNavigation ?? (c.Entity as facturasrecibidas)?.idFicheroNavigation;
                if (fichero != null)
                    Relacionado("ficheros", "FICHEROS", fichero.idFichero, Copia(fichero));
            }
        GuardandoCambios?.Invoke(this, EventArgs.Empty);
        return n;
    }

    /// <summary>A plain instance of the entity's type holding its mapped columns, as the change log serializes it.</summary>
    private object Copia(object Entidad)
    {
        var t = Entry(Entidad).Metadata;
        var copia = Activator.CreateInstance(t.ClrType);
        foreach (var p in t.GetProperties().Where(x => x.PropertyInfo != null))
            p.PropertyInfo.SetValue(copia, p.PropertyInfo.GetValue(Entidad));
        return copia;
    }

    public int ObtieneLongitudCampo(string NombreTabla, string NombreCampo) => this.ObtieneMaximaLongitudCampo("bdFactu.db", NombreTabla, NombreCampo);

    /// <summary>True when no other row of the table holds the value; a record being added is not excluded by its key.</summary>
    public bool CompruebaUnico(EstadosAplicacion Estado, string NombreCampo, object Valor, string NombreTablaBase, object Entidad) =>
        this.CompruebaRegistroUnico(Estado != EstadosAplicacion.Añadiendo, "bdFactu.db", NombreTablaBase, NombreCampo, Valor, Entidad);

    public void AñadeObjeto(object Objeto) => Add(Objeto);

    /// <summary>Deletes a tracked row; a row the context does not track yet, or null, has nothing to remove.</summary>
    public void EliminaObjeto(object Objeto)
    {
        if (Objeto != null && Entry(Objeto).State != EntityState.Detached) Remove(Objeto);
    }
}
