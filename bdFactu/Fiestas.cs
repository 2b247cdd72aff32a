/*
 * Holds a described date entry and a static date list.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;

namespace bdFactu.db;

public partial class fiestas : INotifyPropertyChanged
{
    /// <summary>
    /// This is static and has no initial value: all instances share it, and it is null until
    /// assigned.
    /// </summary>
    public static List<DateOnly> ListadoFiestas;
    
    public int idFiesta { get; set; }

    public string Descripcion { get; set; } = null!;

    public DateOnly Fecha { get; set; }
    
}
