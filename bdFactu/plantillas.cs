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
	private int idPlantilla_;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private string Codigo_;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private string Descripcion_ = null;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private int? idTipo_;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private string Observaciones_;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private int idGrupo_;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private bool Oculta_;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private bool TipoListado_;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private int? idPermiso_;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private int? idFichero_;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private bool? Oculto_;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private int? Orden_;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private int? idEmpresa_;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private enumeraciones idGrupoNavigation_ = null;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private empresas idEmpresaNavigation_;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private ficheros idFicheroNavigation_;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private permisos idPermisoNavigation_;
	public int idPlantilla
	{
		get
		{
			return idPlantilla_;
		}
		set
		{
			if (idPlantilla_ != value)
			{
				idPlantilla_ = value;
				OnPropertyChanged("idPlantilla");
			}
		}
	}

	public string Codigo
	{
		get
		{
			return Codigo_;
		}
		set
		{
			if (!string.Equals(Codigo_, value, StringComparison.Ordinal))
			{
				Codigo_ = value;
				OnPropertyChanged("Codigo");
			}
		}
	}

	public string Descripcion
	{
		get
		{
			return Descripcion_;
		}
		set
		{
			if (!string.Equals(Descripcion_, value, StringComparison.Ordinal))
			{
				Descripcion_ = value;
				OnPropertyChanged("Descripcion");
			}
		}
	}

	public int? idTipo
	{
		get
		{
			return idTipo_;
		}
		set
		{
			if (!(idTipo_ == value))
			{
				idTipo_ = value;
				OnPropertyChanged("idTipo");
			}
		}
	}

	public string Observaciones
	{
		get
		{
			return Observaciones_;
		}
		set
		{
			if (!string.Equals(Observaciones_, value, StringComparison.Ordinal))
			{
				Observaciones_ = value;
				OnPropertyChanged("Observaciones");
			}
		}
	}

	public int idGrupo
	{
		get
		{
			return idGrupo_;
		}
		set
		{
			if (idGrupo_ != value)
			{
				idGrupo_ = value;
				OnPropertyChanged("idGrupo");
			}
		}
	}

	public bool Oculta
	{
		get
		{
			return Oculta_;
		}
		set
		{
			if (Oculta_ != value)
			{
				Oculta_ = value;
				OnPropertyChanged("Oculta");
			}
		}
	}

	public bool TipoListado
	{
		get
		{
			return TipoListado_;
		}
		set
		{
			if (TipoListado_ != value)
			{
				TipoListado_ = value;
				OnPropertyChanged("TipoListado");
			}
		}
	}

	public int? idPermiso
	{
		get
		{
			return idPermiso_;
		}
		set
		{
			if (!(idPermiso_ == value))
			{
				idPermiso_ = value;
				OnPropertyChanged("idPermiso");
			}
		}
	}

	public int? idFichero
	{
		get
		{
			return idFichero_;
		}
		set
		{
			if (!(idFichero_ == value))
			{
				idFichero_ = value;
				OnPropertyChanged("idFichero");
			}
		}
	}

	public bool? Oculto
	{
		get
		{
			return Oculto_;
		}
		set
		{
			if (!Nullable.Equals(Oculto_, value))
			{
				Oculto_ = value;
				OnPropertyChanged("Oculto");
			}
		}
	}

	public int? Orden
	{
		get
		{
			return Orden_;
		}
		set
		{
			if (!(Orden_ == value))
			{
				Orden_ = value;
				OnPropertyChanged("Orden");
			}
		}
	}

	public int? idEmpresa
	{
		get
		{
			return idEmpresa_;
		}
		set
		{
			if (!(idEmpresa_ == value))
			{
				idEmpresa_ = value;
				OnPropertyChanged("idEmpresa");
			}
		}
	}

	public virtual empresas idEmpresaNavigation
	{
		get
		{
			return idEmpresaNavigation_;
		}
		set
		{
			if (!object.Equals(idEmpresaNavigation_, value))
			{
				idEmpresaNavigation_ = value;
				OnPropertyChanged("idEmpresaNavigation");
			}
		}
	}

	public virtual ficheros idFicheroNavigation
	{
		get
		{
			return idFicheroNavigation_;
		}
		set
		{
			if (!object.Equals(idFicheroNavigation_, value))
			{
				idFicheroNavigation_ = value;
				OnPropertyChanged("idFicheroNavigation");
			}
		}
	}

	public virtual enumeraciones idGrupoNavigation
	{
		get
		{
			return idGrupoNavigation_;
		}
		set
		{
			if (!object.Equals(idGrupoNavigation_, value))
			{
				idGrupoNavigation_ = value;
				OnPropertyChanged("idGrupoNavigation");
			}
		}
	}

	public virtual permisos idPermisoNavigation
	{
		get
		{
			return idPermisoNavigation_;
		}
		set
		{
			if (!object.Equals(idPermisoNavigation_, value))
			{
				idPermisoNavigation_ = value;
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
