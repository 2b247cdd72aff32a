/*
 * Stores a certificate record with holder CIF, type, title, identifier, validity, creation and
 * expiry dates, notes and a key container.
 */
using PropertyChanged;
using System;

namespace bdFactu.db;

[global::PropertyChanged.AddINotifyPropertyChangedInterface]
public partial class certificados
{
    public int idCertificado { get; set; }

    public string? Codigo { get; set; }

    public string CIF { get; set; } = null!;

    public string Tipo { get; set; } = null!;

    public string Titulo { get; set; } = null!;

    public string CERT_ID { get; set; } = null!;

    public DateTime? FechaValidez { get; set; }

    public DateTime? FechaCreacion { get; set; }

    public DateTime? FechaCaducidad { get; set; }

    public string? Observaciones { get; set; }

    /// <summary>
    /// Raw bytes; like the other null! members, it stays null until assigned.
    /// </summary>
    public byte[] ContenedorClaves { get; set; } = null!;







}
