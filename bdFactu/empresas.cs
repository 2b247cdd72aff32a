/*
 * Holds one company record as a bindable object. Each property keeps its value in a private
 * backing field. Its setter returns early when the new value equals the stored one; otherwise it
 * stores the value and raises a change notification through OnPropertyChanged with the matching
 * entry from PropertyChangedArgs. Scalar properties carry the record's own values, the two int?
 * logo ids have companion ficheros references, and the virtual collections hold related almacenes,
 * cajas, cuentascorreo, entidades, plantillas, productos and seriesfacturas. Listeners hear only
 * about real changes, and only when a property is reassigned.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using PropertyChanged;
using System.Diagnostics;
using bdfactu;

namespace bdFactu.db;

[AddINotifyPropertyChangedInterface]
public partial class empresas : INotifyPropertyChanged
{
    /// <summary>
    /// Backing fields are hidden from debugger variable windows so only the notifying properties
    /// appear there; every field below follows the same pattern.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private int idEmpresa_;
    public int idEmpresa
    {
        get => idEmpresa_; 
        set
        {
            // The early return keeps a same-value assignment silent: setting 5 when 5 is already
            // stored fires no notification.
            if (idEmpresa_ == value)
                return;
            idEmpresa_ = value;
            OnPropertyChanged(PropertyChangedArgs.idEmpresa);
        }
    }
        
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private string RazonSocial_ = null!;
    public string RazonSocial
    {
        get => RazonSocial_; 
        set
        {
            // Ordinal comparison is case-sensitive, so changing "Acme" to "ACME" counts as a
            // change and notifies.
            if (string.Equals(RazonSocial_, value, StringComparison.Ordinal))
                return;
            RazonSocial_ = value;
            OnPropertyChanged(PropertyChangedArgs.RazonSocial);
        }
    }
        
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private DateOnly? FechaBaja_;
    public DateOnly? FechaBaja
    {
        get => FechaBaja_; 
        set
        {
            // Nullable.Equals treats two nulls as equal and a null against a date as different, so
            // clearing a set date notifies while clearing an already empty one does not.
            if (System.Nullable.Equals(FechaBaja_, value))
                return;
            FechaBaja_ = value;
            OnPropertyChanged(PropertyChangedArgs.FechaBaja);
        }
    }
        
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private int? idLogo1_;
    /// <summary>
    /// This id and idLogo1Navigation live in separate fields, and neither setter updates the other,
    /// so assigning one leaves the other as it was.
    /// </summary>
    public int? idLogo1
    {
        get => idLogo1_; 
        set
        {
            if (System.Nullable.Equals(idLogo1_, value))
                return;
            idLogo1_ = value;
            OnPropertyChanged(PropertyChangedArgs.idLogo1);
        }
    }
        
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private int? idLogo2_;
    public int? idLogo2
    {
        get => idLogo2_; 
        set
        {
            if (System.Nullable.Equals(idLogo2_, value))
                return;
            idLogo2_ = value;
            OnPropertyChanged(PropertyChangedArgs.idLogo2);
        }
    }
        
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private string? Domicilio_;
    public string? Domicilio
    {
        get => Domicilio_; 
        set
        {
            if (string.Equals(Domicilio_, value, StringComparison.Ordinal))
                return;
            Domicilio_ = value;
            OnPropertyChanged(PropertyChangedArgs.Domicilio);
        }
    }
        
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private string? Poblacion_;
    public string? Poblacion
    {
        get => Poblacion_; 
        set
        {
            if (string.Equals(Poblacion_, value, StringComparison.Ordinal))
                return;
            Poblacion_ = value;
            OnPropertyChanged(PropertyChangedArgs.Poblacion);
        }
    }
        
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private string? CIF_;
    public string? CIF
    {
        get => CIF_; 
        set
        {
            // Like the other strings, a CIF that differs only in letter case or surrounding spaces
            // is treated as a new value and notifies.
            if (string.Equals(CIF_, value, StringComparison.Ordinal))
                return;
            CIF_ = value;
            OnPropertyChanged(PropertyChangedArgs.CIF);
        }
    }
        
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private bool DescAmpliadaEnFE_;
    /// <summary>
    /// Si está a verdadero, se pondrán las lineas personalizadas en la factura electrónica
    /// </summary>
    public bool DescAmpliadaEnFE
    {
        get => DescAmpliadaEnFE_; 
        set
        {
            if (DescAmpliadaEnFE_ == value)
                return;
            DescAmpliadaEnFE_ = value;
            OnPropertyChanged(PropertyChangedArgs.DescAmpliadaEnFE);
        }
    }
        
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private System.Collections.Generic.ICollection<almacenes> almacenes_ = new System.Collections.Generic.List<almacenes>();
    public virtual System.Collections.Generic.ICollection<almacenes> almacenes
    {
        get => almacenes_; 
        set
        {
            // Equals compares the collection objects, not their items. Replacing the list with a
            // new one holding the same items still notifies, while Add or Remove on the current
            // list raise no notification from this class.
            if (Equals(almacenes_, value))
                return;
            almacenes_ = value;
            OnPropertyChanged(PropertyChangedArgs.almacenes);
        }
    }

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private System.Collections.Generic.ICollection<cajas> cajas_ = new System.Collections.Generic.List<cajas>();
    public virtual System.Collections.Generic.ICollection<cajas> cajas
    {
        get => cajas_; 
        set
        {
            if (Equals(cajas_, value))
                return;
            cajas_ = value;
            OnPropertyChanged(PropertyChangedArgs.cajas);
        }
    }

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private System.Collections.Generic.ICollection<cuentascorreo> cuentascorreo_ = new System.Collections.Generic.List<cuentascorreo>();
    public virtual System.Collections.Generic.ICollection<cuentascorreo> cuentascorreo
    {
        get => cuentascorreo_; 
        set
        {
            if (Equals(cuentascorreo_, value))
                return;
            cuentascorreo_ = value;
            OnPropertyChanged(PropertyChangedArgs.cuentascorreo);
        }
    }

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private System.Collections.Generic.ICollection<entidades> entidades_ = new System.Collections.Generic.List<entidades>();
    public virtual System.Collections.Generic.ICollection<entidades> entidades
    {
        get => entidades_; 
        set
        {
            if (Equals(entidades_, value))
                return;
            entidades_ = value;
            OnPropertyChanged(PropertyChangedArgs.entidades);
        }
    }
        
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private ficheros? idLogo1Navigation_;
    public virtual ficheros? idLogo1Navigation
    {
        get => idLogo1Navigation_; 
        set
        {
            // object.Equals checks reference identity and null first, then defers to the Equals of
            // ficheros. Whether two distinct instances count as equal therefore depends on that
            // type.
            if (Equals(idLogo1Navigation_, value))
                return;
            idLogo1Navigation_ = value;
            OnPropertyChanged(PropertyChangedArgs.idLogo1Navigation);
        }
    }
        
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private ficheros? idLogo2Navigation_;
    public virtual ficheros? idLogo2Navigation
    {
        get => idLogo2Navigation_; 
        set
        {
            // Follows the same rule as idLogo1Navigation and is paired with idLogo2 in the same
            // way, with no syncing between the two.
            if (Equals(idLogo2Navigation_, value))
                return;
            idLogo2Navigation_ = value;
            OnPropertyChanged(PropertyChangedArgs.idLogo2Navigation);
        }
    }

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private System.Collections.Generic.ICollection<plantillas> plantillas_ = new System.Collections.Generic.List<plantillas>();
    public virtual System.Collections.Generic.ICollection<plantillas> plantillas
    {
        get => plantillas_; 
        set
        {
            if (Equals(plantillas_, value))
                return;
            plantillas_ = value;
            OnPropertyChanged(PropertyChangedArgs.plantillas);
        }
    }

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private System.Collections.Generic.ICollection<productos> productos_ = new System.Collections.Generic.List<productos>();
    public virtual System.Collections.Generic.ICollection<productos> productos
    {
        get => productos_; 
        set
        {
            if (Equals(productos_, value))
                return;
            productos_ = value;
            OnPropertyChanged(PropertyChangedArgs.productos);
        }
    }

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private System.Collections.Generic.ICollection<seriesfacturas> seriesfacturas_ = new System.Collections.Generic.List<seriesfacturas>();
    public virtual System.Collections.Generic.ICollection<seriesfacturas> seriesfacturas
    {
        get => seriesfacturas_; 
        set
        {
            // Assigning null passes this check against a non-null list, so it is stored and
            // notified, and later reads of seriesfacturas return null instead of an empty
            // collection.
            if (Equals(seriesfacturas_, value))
                return;
            seriesfacturas_ = value;
            OnPropertyChanged(PropertyChangedArgs.seriesfacturas);
        }
    }
}
