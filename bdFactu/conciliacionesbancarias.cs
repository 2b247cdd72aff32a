/*
 * Bank reconciliation entity for one cash box over a FechaInicio–FechaFin range, holding the bank
 * and cash movements it matched. Unmapped totals sum the Importe of each linked collection. Anno
 * and Mes are unmapped period pickers: until set they echo FechaInicio, and once both hold values
 * either setter rewrites the range to cover that whole month.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using PropertyChanged;
using MySqlConnector;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;
using rennoNo8;

namespace bdFactu.db;



[AddINotifyPropertyChangedInterface]
public partial class conciliacionesbancarias
{
	public int idConciliacion { get; set; }

	public DateTime FechaConciliacion { get; set; }
	public int? idUsuario { get; set; }

	public double TotalMovimientosCaja { get; set; }
	
	public double TotalMovimientosBancarios { get; set; }

	public DateOnly FechaInicio { get; set; }
	public DateOnly FechaFin { get; set; }

	public int idCaja { get; set; }

	public virtual cajas? idCajaNavigation { get; set; } = null;

	public virtual usuarios? idUsuarioNavigation { get; set; }




	public virtual ICollection<movimientosbancarios> movimientosbancarios { get; set; } = new List<movimientosbancarios>();

	public virtual ICollection<movimientoscaja> movimientoscaja { get; set; } = new List<movimientoscaja>();

	/// <summary>
	/// An empty collection sums to 0.
	/// </summary>
	[NotMapped]
	public double ImporteExtractosConciliados => movimientosbancarios.Sum(x => x.Importe);
	
	[NotMapped]
	public double ImporteApuntesConciliados => movimientoscaja.Sum(x => x.Importe);

	/// <summary>
	/// A stored value wins; otherwise the year comes from FechaInicio, or null while FechaInicio is
	/// still DateOnly.MinValue. DoNotNotify leaves notification to the explicit call in the setter.
	/// </summary>
	[NotMapped]
	[DoNotNotify]
	public int? Anno
	{
		get
		{
			if (_Anno.HasValue)
			{
				return _Anno;
			}
			else
			{
				if (FechaInicio == DateOnly.MinValue)
					return null;

				return FechaInicio.Year;
			}
		}
		set
		{
			if (_Anno == value)
				return;

			_Anno = value;
			OnPropertyChanged(nameof(Anno));

			// The check reads the backing fields, so a year only inferred from FechaInicio does
			// not count. For example, February of a leap year gives days 1 to 29 through
			// DaysInMonth.
			if (_Anno.HasValue && _Mes.HasValue)
			{
				FechaInicio = new DateOnly(_Anno.Value, _Mes.Value, 1);
				FechaFin = new DateOnly(_Anno.Value, _Mes.Value, DateTime.DaysInMonth(_Anno.Value, _Mes.Value));

			}
		}
	}
	private int? _Anno;


	/// <summary>
	/// Mirrors Anno, with the same fallback to FechaInicio and the same range rewrite.
	/// </summary>
	[NotMapped]
	[DoNotNotify]
	public int? Mes
	{
		get
		{
			if (_Mes.HasValue)
			{
				return _Mes;
			}
			else
			{
				if (FechaInicio == DateOnly.MinValue)
					return null;

				return FechaInicio.Month;
			}
		}
		set
		{
			if (_Mes == value)
				return;

			_Mes = value;
			OnPropertyChanged(nameof(Mes));

			if (_Anno.HasValue && _Mes.HasValue)
			{
				FechaInicio = new DateOnly(_Anno.Value, _Mes.Value, 1);
				FechaFin = new DateOnly(_Anno.Value, _Mes.Value, DateTime.DaysInMonth(_Anno.Value, _Mes.Value));
			}
		}
	}
	private int? _Mes;
}
