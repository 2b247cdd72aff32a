/*
 * Postal code entity tied to a municipality row; Provincia and Poblacion are unmapped read-only
 * values taken through the loaded municipality navigation and its province navigation.
 */
using PropertyChanged;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;
using rennoNo8;


namespace bdFactu.db;


[AddINotifyPropertyChangedInterface]
public partial class codigospostales
{
	public int idCodigoPostal { get; set; }

	public string? CodigoPostal { get; set; } = null;

	public string? CodigoMunicipio { get; set; } = null;

	public string? DescripcionAdicional { get; set; }

	public virtual municipios? CodigoMunicipioNavigation { get; set; } = null;


	/// <summary>
	/// Not stored; it reads the province name two navigation levels down.
	/// </summary>
	[NotMapped]
	public virtual string? Provincia => CodigoMunicipioNavigation.CodigoProvinciaNavigation.Nombre;

	[NotMapped]
	public virtual string? Poblacion => CodigoMunicipioNavigation.Nombre;
}
