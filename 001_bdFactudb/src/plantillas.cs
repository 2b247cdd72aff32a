using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Collections.Generic;
using System.CodeDom.Compiler;
using System.ComponentModel.DataAnnotations;
using System.Runtime.CompilerServices;

namespace bdFactu.db;

public class plantillas : INotifyPropertyChanged
{
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private int aed;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private string aee;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private string aef = null;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private int? aeg;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private string aeh;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private int aei;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private bool aej;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private bool aek;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private int? ael;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private int? aem;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private bool? aen;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private int? aeo;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private int? aep;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private enumeraciones aes = null;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private empresas aeq;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private ficheros aer;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private permisos aet;
	public int idPlantilla
	{
		get
		{
			return aed;
		}
		set
		{
			if (aed != value)
			{
				aed = value;
				OnPropertyChanged("idPlantilla");
			}
		}
	}

	public string Codigo
	{
		get
		{
			return aee;
		}
		set
		{
			if (!string.Equals(aee, value, StringComparison.Ordinal))
			{
				aee = value;
				OnPropertyChanged("Codigo");
			}
		}
	}

	public string Descripcion
	{
		get
		{
			return aef;
		}
		set
		{
			if (!string.Equals(aef, value, StringComparison.Ordinal))
			{
				aef = value;
				OnPropertyChanged("Descripcion");
			}
		}
	}

	public int? idTipo
	{
		get
		{
			return aeg;
		}
		set
		{
			if (!(aeg == value))
			{
				aeg = value;
				OnPropertyChanged("idTipo");
			}
		}
	}

	public string Observaciones
	{
		get
		{
			return aeh;
		}
		set
		{
			if (!string.Equals(aeh, value, StringComparison.Ordinal))
			{
				aeh = value;
				OnPropertyChanged("Observaciones");
			}
		}
	}

	public int idGrupo
	{
		get
		{
			return aei;
		}
		set
		{
			if (aei != value)
			{
				aei = value;
				OnPropertyChanged("idGrupo");
			}
		}
	}

	public bool Oculta
	{
		get
		{
			return aej;
		}
		set
		{
			if (aej != value)
			{
				aej = value;
				OnPropertyChanged("Oculta");
			}
		}
	}

	public bool TipoListado
	{
		get
		{
			return aek;
		}
		set
		{
			if (aek != value)
			{
				aek = value;
				OnPropertyChanged("TipoListado");
			}
		}
	}

	public int? idPermiso
	{
		get
		{
			return ael;
		}
		set
		{
			if (!(ael == value))
			{
				ael = value;
				OnPropertyChanged("idPermiso");
			}
		}
	}

	public int? idFichero
	{
		get
		{
			return aem;
		}
		set
		{
			if (!(aem == value))
			{
				aem = value;
				OnPropertyChanged("idFichero");
			}
		}
	}

	public bool? Oculto
	{
		get
		{
			return aen;
		}
		set
		{
			bool? flag = aen;
			bool? flag2 = value;
			if (!(flag.GetValueOrDefault() == flag2.GetValueOrDefault() && flag.HasValue == flag2.HasValue))
			{
				aen = value;
				OnPropertyChanged("Oculto");
			}
		}
	}

	public int? Orden
	{
		get
		{
			return aeo;
		}
		set
		{
			if (!(aeo == value))
			{
				aeo = value;
				OnPropertyChanged("Orden");
			}
		}
	}

	public int? idEmpresa
	{
		get
		{
			return aep;
		}
		set
		{
			if (!(aep == value))
			{
				aep = value;
				OnPropertyChanged("idEmpresa");
			}
		}
	}

	public virtual empresas idEmpresaNavigation
	{
		get
		{
			return aeq;
		}
		set
		{
			if (!object.Equals(aeq, value))
			{
				aeq = value;
				OnPropertyChanged("idEmpresaNavigation");
			}
		}
	}

	public virtual ficheros idFicheroNavigation
	{
		get
		{
			return aer;
		}
		set
		{
			if (!object.Equals(aer, value))
			{
				aer = value;
				OnPropertyChanged("idFicheroNavigation");
			}
		}
	}

	public virtual enumeraciones idGrupoNavigation
	{
		get
		{
			return aes;
		}
		set
		{
			if (!object.Equals(aes, value))
			{
				aes = value;
				OnPropertyChanged("idGrupoNavigation");
			}
		}
	}

	public virtual permisos idPermisoNavigation
	{
		get
		{
			return aet;
		}
		set
		{
			if (!object.Equals(aet, value))
			{
				aet = value;
				OnPropertyChanged("idPermisoNavigation");
			}
		}
	}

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
