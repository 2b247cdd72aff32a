using System;
using System.CodeDom.Compiler;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Runtime.CompilerServices;

namespace bdFactu.db;

public class provincias : INotifyPropertyChanged
{
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private string _codigoProvincia = null;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private string _nombre;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private ICollection<municipios> _municipios = new List<municipios>();

    public string CodigoProvincia
    {
        get => _codigoProvincia;
        set
        {
            if (string.Equals(_codigoProvincia, value, StringComparison.Ordinal))
                return;

            _codigoProvincia = value;
            OnPropertyChanged(nameof(CodigoProvincia));
        }
    }

    public string Nombre
    {
        get => _nombre;
        set
        {
            if (string.Equals(_nombre, value, StringComparison.Ordinal))
                return;

            _nombre = value;
            OnPropertyChanged(nameof(Nombre));
        }
    }

    public virtual ICollection<municipios> municipios
    {
        get => _municipios;
        set
        {
            if (Equals(_municipios, value))
                return;

            _municipios = value;
            OnPropertyChanged(nameof(municipios));
        }
    }

    #region INotifyPropertyChanged implementation

    [GeneratedCode("PropertyChanged.Fody", "4.1.0.0")]
    public event PropertyChangedEventHandler PropertyChanged;

    [DebuggerNonUserCode]
    [GeneratedCode("PropertyChanged.Fody", "4.1.0.0")]
    protected void OnPropertyChanged([CallerMemberName] string propertyName = null)
    {
        OnPropertyChanged(new PropertyChangedEventArgs(propertyName));
    }

    [DebuggerNonUserCode]
    [GeneratedCode("PropertyChanged.Fody", "4.1.0.0")]
    protected virtual void OnPropertyChanged(PropertyChangedEventArgs eventArgs)
    {
        PropertyChanged?.Invoke(this, eventArgs);
    }

    #endregion
}
