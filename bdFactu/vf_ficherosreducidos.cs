/*
 * Holds a reduced set of file fields as plain auto-properties; an unassigned Fecha defaults to
 * DateTime.MinValue.
 */
using System;
using System.ComponentModel;

namespace bdFactu.db;

public class vf_ficherosreducidos : INotifyPropertyChanged
{
    public event PropertyChangedEventHandler? PropertyChanged;

    public int idFichero { get; set; }

    public int? idTipo { get; set; }

    public DateTime Fecha { get; set; }

    public string? Descripcion { get; set; }

    public string? NombreFichero { get; set; }
}
