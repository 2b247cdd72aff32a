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
	private int idPeticion_;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private byte[] Peticion_ = null;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private DateTime FechaHoraPeticion_;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private DateTime? FechaHoraRespuesta_;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private byte[] Respuesta_;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private string CSV_;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private int Estado_;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private ICollection<registrosverifactu> registrosverifactu_ = new List<registrosverifactu>();
	public int idPeticion
	{
		get
		{
			return idPeticion_;
		}
		set
		{
			if (idPeticion_ != value)
			{
				idPeticion_ = value;
				OnPropertyChanged("idPeticion");
			}
		}
	}

	public byte[] Peticion
	{
		get
		{
			return Peticion_;
		}
		set
		{
			if (!object.Equals(Peticion_, value))
			{
				Peticion_ = value;
				OnPropertyChanged("Peticion");
			}
		}
	}

	public DateTime FechaHoraPeticion
	{
		get
		{
			return FechaHoraPeticion_;
		}
		set
		{
			if (!DateTime.Equals(FechaHoraPeticion_, value))
			{
				FechaHoraPeticion_ = value;
				OnPropertyChanged("FechaHoraPeticion");
			}
		}
	}

	public DateTime? FechaHoraRespuesta
	{
		get
		{
			return FechaHoraRespuesta_;
		}
		set
		{
			if (!Nullable.Equals(FechaHoraRespuesta_, value))
			{
				FechaHoraRespuesta_ = value;
				OnPropertyChanged("FechaHoraRespuesta");
			}
		}
	}

	public byte[] Respuesta
	{
		get
		{
			return Respuesta_;
		}
		set
		{
			if (!object.Equals(Respuesta_, value))
			{
				Respuesta_ = value;
				OnPropertyChanged("Respuesta");
			}
		}
	}

	public string CSV
	{
		get
		{
			return CSV_;
		}
		set
		{
			if (!string.Equals(CSV_, value, StringComparison.Ordinal))
			{
				CSV_ = value;
				OnPropertyChanged("CSV");
			}
		}
	}

	public int Estado
	{
		get
		{
			return Estado_;
		}
		set
		{
			if (Estado_ != value)
			{
				Estado_ = value;
				OnPropertyChanged("DescripcionEstado");
				OnPropertyChanged("Estado");
			}
		}
	}

	public virtual ICollection<registrosverifactu> registrosverifactu
	{
		get
		{
			return registrosverifactu_;
		}
		set
		{
			if (!object.Equals(registrosverifactu_, value))
			{
				registrosverifactu_ = value;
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
