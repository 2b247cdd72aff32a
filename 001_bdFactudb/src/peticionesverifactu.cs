using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Collections.Generic;
using System.CodeDom.Compiler;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;
using System.Runtime.CompilerServices;

namespace bdFactu.db;

public class peticionesverifactu : INotifyPropertyChanged
{
	public enum EstadoEnum
	{
		PENDIENTE_RESPUESTA,
		CORRECTO,
		PARCIALMENTE_CORRECTO,
		INCORRECTO = 10,
		ENVIO_RECHAZADO_O_CON_ERRORES
	}

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private int adv;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private byte[] adw = null;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private DateTime adx;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private DateTime? ady;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private byte[] adz;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private string aea;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private int aeb;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private ICollection<registrosverifactu> aec = new List<registrosverifactu>();
	public int idPeticion
	{
		get
		{
			return adv;
		}
		set
		{
			if (adv != value)
			{
				adv = value;
				OnPropertyChanged("idPeticion");
			}
		}
	}

	public byte[] Peticion
	{
		get
		{
			return adw;
		}
		set
		{
			if (!object.Equals(adw, value))
			{
				adw = value;
				OnPropertyChanged("Peticion");
			}
		}
	}

	public DateTime FechaHoraPeticion
	{
		get
		{
			return adx;
		}
		set
		{
			if (!DateTime.Equals(adx, value))
			{
				adx = value;
				OnPropertyChanged("FechaHoraPeticion");
			}
		}
	}

	public DateTime? FechaHoraRespuesta
	{
		get
		{
			return ady;
		}
		set
		{
			if (!Nullable.Equals(ady, value))
			{
				ady = value;
				OnPropertyChanged("FechaHoraRespuesta");
			}
		}
	}

	public byte[] Respuesta
	{
		get
		{
			return adz;
		}
		set
		{
			if (!object.Equals(adz, value))
			{
				adz = value;
				OnPropertyChanged("Respuesta");
			}
		}
	}

	public string CSV
	{
		get
		{
			return aea;
		}
		set
		{
			if (!string.Equals(aea, value, StringComparison.Ordinal))
			{
				aea = value;
				OnPropertyChanged("CSV");
			}
		}
	}

	public int Estado
	{
		get
		{
			return aeb;
		}
		set
		{
			if (aeb != value)
			{
				aeb = value;
				OnPropertyChanged("DescripcionEstado");
				OnPropertyChanged("Estado");
			}
		}
	}

	public virtual ICollection<registrosverifactu> registrosverifactu
	{
		get
		{
			return aec;
		}
		set
		{
			if (!object.Equals(aec, value))
			{
				aec = value;
				OnPropertyChanged("registrosverifactu");
			}
		}
	}

	[NotMapped]
	public string DescripcionEstado => ((EstadoEnum)Estado).ToString().Replace("_", " ");

	[GeneratedCode("PropertyChanged.Fody", "4.1.0.0")]
	public event PropertyChangedEventHandler PropertyChanged;

	[GeneratedCode("PropertyChanged.Fody", "4.1.0.0")]
	[DebuggerNonUserCode]
	protected void OnPropertyChanged([CallerMemberName] string propertyName = null)
	{
		OnPropertyChanged(new PropertyChangedEventArgs(propertyName));
	}

	[GeneratedCode("PropertyChanged.Fody", "4.1.0.0")]
	[DebuggerNonUserCode]
	protected virtual void OnPropertyChanged(PropertyChangedEventArgs eventArgs)
	{
		this.PropertyChanged?.Invoke(this, eventArgs);
	}
}
