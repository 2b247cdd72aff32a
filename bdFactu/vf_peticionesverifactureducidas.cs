/*
 * Holds a reduced request record as plain auto-properties; FechaHoraRespuesta can stay null while
 * FechaHoraPeticion always holds a value.
 */
using System;
using System.ComponentModel;

namespace bdFactu.db;

public class vf_peticionesverifactureducidas : INotifyPropertyChanged
{
    public event PropertyChangedEventHandler? PropertyChanged;

    public int idPeticion { get; set; }

    public DateTime FechaHoraPeticion { get; set; }

    public DateTime? FechaHoraRespuesta { get; set; }

    public string? CSV { get; set; }

    public int Estado { get; set; }
}
