/*
 * Bank record with a required code, optional name and BIC, and a nullable obsolete flag.
 */
using PropertyChanged;
using System;

namespace bdFactu.db;

[global::PropertyChanged.AddINotifyPropertyChangedInterface]
public partial class bancos
{
    public string Codigo { get; set; } = null!;

    public string? Nombre { get; set; }

    public string? BIC { get; set; }

    public Boolean? Obsoleto { get; set; }

}
