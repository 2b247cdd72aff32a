namespace bdFactu.db;

using System;
using PropertyChanged;
using System.CodeDom.Compiler;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;
using System.Diagnostics;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using System.Linq.Expressions;
using System.Runtime.CompilerServices;
using rennoNo8.Extensiones;
using rennoNo8.Clases;
using rennoNo8.Extensiones;
using renveVik;
using renveVik.Extensiones;

public class correos : INotifyPropertyChanged {
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
  int _idcorreo;
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
  int? _idcuenta;
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
  string _Remitente;
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
  string _Destinatario;
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
  string _Copia;
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
  string _CopiaOculta;
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
  string _DireccionRespuesta;
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
  string _Asunto;
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
  string _Cuerpo;
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
  string _RutaFicheroAdjunto;
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
  int? _idFicheroAdjunto;
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
  DateTime? _FechaCreacion;
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
  DateTime? _FechaEnvio;
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
  DateTime? _FechaUltimoIntento;
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
  DateTime? _FechaAnulacion;
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
  DateTime? _FechaAvisoError;
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
  int? _idAplicacion;
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
  string _CodigoAplicacion;
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
  bool _Reciclable;
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
  int? _idEntidad;
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
  string _MensajeError;
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
  int? _idUsuario;
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
  ICollection<ficherosadjuntos> _ficherosadjuntos = new List<ficherosadjuntos>();
  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  entidades _idEntidadNavigation;
  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  ficheros _idFicheroAdjuntoNavigation;
  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  usuarios _idUsuarioNavigation;
  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  cuentascorreo _idcuentaNavigation;

	public int idcorreo {
    get => _idcorreo;
    set {
			if (_idcorreo == value) return;	
      
			_idcorreo = value;
			OnPropertyChanged(nameof(idcorreo));
		}
	}
	public int? idcuenta {
    get => _idcuenta;
    set {
			if (Equals(_idcuenta, value)) return;	
      
			_idcuenta = value;
			OnPropertyChanged(nameof(idcuenta));
		}
	}
	public string Remitente {
    get => _Remitente;
    set {
			if (string.Equals(_Remitente, value, StringComparison.Ordinal)) return;	
      
			_Remitente = value;
			OnPropertyChanged(nameof(Remitente));
		}
	}
	public string Destinatario {
    get => _Destinatario;
    set {
			if (string.Equals(_Destinatario, value, StringComparison.Ordinal)) return;	
      
			_Destinatario = value;
			OnPropertyChanged(nameof(Destinatario));
		}
	}
	public string Copia {
    get => _Copia;
    set {
			if (string.Equals(_Copia, value, StringComparison.Ordinal)) return;	
      
			_Copia = value;
			OnPropertyChanged(nameof(Copia));
		}
	}
	public string CopiaOculta {
    get => _CopiaOculta;
    set {
			if (string.Equals(_CopiaOculta, value, StringComparison.Ordinal)) return;	
      
			_CopiaOculta = value;
			OnPropertyChanged(nameof(CopiaOculta));
		}
	}
	public string DireccionRespuesta {
    get => _DireccionRespuesta;
    set {
			if (string.Equals(_DireccionRespuesta, value, StringComparison.Ordinal)) return;	
      
			_DireccionRespuesta = value;
			OnPropertyChanged(nameof(DireccionRespuesta));
		}
	}
	public string Asunto {
    get => _Asunto;
    set {
			if (string.Equals(_Asunto, value, StringComparison.Ordinal)) return;	
      
			_Asunto = value;
			OnPropertyChanged(nameof(Asunto));
		}
	}
	public string Cuerpo {
    get => _Cuerpo;
    set {
			if (string.Equals(_Cuerpo, value, StringComparison.Ordinal)) return;	
      
			_Cuerpo = value;
			OnPropertyChanged(nameof(Cuerpo));
		}
	}
	public string RutaFicheroAdjunto {
    get => _RutaFicheroAdjunto;
    set {
			if (string.Equals(_RutaFicheroAdjunto, value, StringComparison.Ordinal)) return;	
      
			_RutaFicheroAdjunto = value;
			OnPropertyChanged(nameof(RutaFicheroAdjunto));
		}
	}
	public int? idFicheroAdjunto {
    get => _idFicheroAdjunto;
    set {
			if (Equals(_idFicheroAdjunto, value)) return;	
      
			_idFicheroAdjunto = value;
			OnPropertyChanged(nameof(FicheroAdjunto));
			OnPropertyChanged(nameof(idFicheroAdjunto));
		}
	}
	public DateTime? FechaCreacion {
    get => _FechaCreacion;
    set {
			if (Equals(_FechaCreacion, value)) return;	
      
			_FechaCreacion = value;
			OnPropertyChanged(nameof(FechaCreacion));
		}
	}
	public DateTime? FechaEnvio {
    get => _FechaEnvio;
    set {
			if (Equals(_FechaEnvio, value)) return;	
      
			_FechaEnvio = value;
			OnPropertyChanged(nameof(FechaEnvio));
		}
	}
	public DateTime? FechaUltimoIntento {
    get => _FechaUltimoIntento;
    set {
			if (Equals(_FechaUltimoIntento, value)) return;	
      
			_FechaUltimoIntento = value;
			OnPropertyChanged(nameof(FechaUltimoIntento));
		}
	}
	public DateTime? FechaAnulacion {
    get => _FechaAnulacion;
    set {
			if (Equals(_FechaAnulacion, value)) return;	
      
			_FechaAnulacion = value;
			OnPropertyChanged(nameof(FechaAnulacion));
		}
	}
	public DateTime? FechaAvisoError {
    get => _FechaAvisoError;
    set {
			if (Equals(_FechaAvisoError, value)) return;	
      
			_FechaAvisoError = value;
			OnPropertyChanged(nameof(FechaAvisoError));
		}
	}
	public int? idAplicacion {
    get => _idAplicacion;
    set {
			if (Equals(_idAplicacion, value)) return;	
      
			_idAplicacion = value;
			OnPropertyChanged(nameof(idAplicacion));
		}
	}
	public string CodigoAplicacion {
    get => _CodigoAplicacion;
    set {
			if (string.Equals(_CodigoAplicacion, value, StringComparison.Ordinal)) return;	
      
			_CodigoAplicacion = value;
			OnPropertyChanged(nameof(CodigoAplicacion));
		}
	}
	public bool Reciclable {
    get => _Reciclable;
    set {
			if (_Reciclable == value) return;	
      
			_Reciclable = value;
			OnPropertyChanged(nameof(Reciclable));
		}
	}
	public int? idEntidad {
    get => _idEntidad;
    set {
			if (Equals(_idEntidad, value)) return;	
      
			_idEntidad = value;
			OnPropertyChanged(nameof(idEntidad));
		}
	}
	public string MensajeError {
    get => _MensajeError;
    set {
			if (string.Equals(_MensajeError, value, StringComparison.Ordinal)) return;	
      
			_MensajeError = value;
			OnPropertyChanged(nameof(MensajeError));
		}
	}
	public int? idUsuario {
    get => _idUsuario;
    set {
			if (Equals(_idUsuario, value)) return;	
      
			_idUsuario = value;
			OnPropertyChanged(nameof(idUsuario));
		}
	}
	public virtual ICollection<ficherosadjuntos> ficherosadjuntos {
    get => _ficherosadjuntos;
    set {
			if (Equals(_ficherosadjuntos, value)) return;	
      
			_ficherosadjuntos = value;
			OnPropertyChanged(nameof(ficherosadjuntos));
		}
	}
	public virtual entidades idEntidadNavigation {
    get => _idEntidadNavigation;
    set {
			if (Equals(_idEntidadNavigation, value)) return;	
      
			_idEntidadNavigation = value;
			OnPropertyChanged(nameof(idEntidadNavigation));
		}
	}
	public virtual ficheros idFicheroAdjuntoNavigation {
    get => _idFicheroAdjuntoNavigation;
    set {
			if (Equals(_idFicheroAdjuntoNavigation, value)) return;	
      
			_idFicheroAdjuntoNavigation = value;
			OnPropertyChanged(nameof(FicheroAdjunto));
			OnPropertyChanged(nameof(idFicheroAdjuntoNavigation));
		}
	}
	public virtual usuarios idUsuarioNavigation {
    get => _idUsuarioNavigation;
    set {
			if (Equals(_idUsuarioNavigation, value)) return;	
      
			_idUsuarioNavigation = value;
			OnPropertyChanged(nameof(idUsuarioNavigation));
		}
	}
	public virtual cuentascorreo idcuentaNavigation {
    get => _idcuentaNavigation;
    set {
			if (Equals(_idcuentaNavigation, value)) return;	
      
			_idcuentaNavigation = value;
			OnPropertyChanged(nameof(idcuentaNavigation));
		}
	}

	[NotMapped]
	public virtual string FicheroAdjunto => idFicheroAdjunto.HasValue ? idFicheroAdjuntoNavigation.NombreFichero : "";
	public correos() { }

	[SuppressMessage("Compilation", "CS8618:Non-nullable property is uninitialized", Justification = "<pendiente>")]
	public static void GeneraRegistroCorreon(tscFactu bd, string Asunto, string Cuerpo, cuentascorreo cuenta, string Destinatario, string ConCopia, string ConCopiaOculta, byte[]? FicheroAdjunto = null, string NombreFicheroAdjunto = "", int? idAplicacion = null, string CodigoAplicacion = "", int? idEntidad = null) {
		try {
			correos correo = new correos() {
				Asunto = Asunto,
				Cuerpo = Cuerpo,
				Destinatario = Destinatario,
				Copia = ConCopia,
				CopiaOculta = ConCopiaOculta,
				DireccionRespuesta = cuenta.Remitente,
				FechaCreacion = bd.AhoraMySql(),
				idcuenta = cuenta.idCuenta,
				Remitente = cuenta.Remitente,
				idAplicacion = idAplicacion,
				CodigoAplicacion = CodigoAplicacion,
				idEntidad = idEntidad
			};
			if (Utilidades.idUsuario > 0) correo.idUsuario = Utilidades.idUsuario;

			bd.correos.Add(correo);

			if (FicheroAdjunto != null) {
				var ficheros = new ficheros {
					Descripcion = "Fichero Adjunto Correo",
					NombreFichero = NombreFicheroAdjunto,
					Fichero = FicheroAdjunto,
					Fecha = DateTime.Now,
					idTipo = bd.enumeraciones.First(x => x.Codigo == "TIPFIC.ADJCOR").idEnumeracion,
				};
				correo.idFicheroAdjuntoNavigation = ficheros;
			}

			bd.GuardarCambios();

		}
		catch (Exception ex) {
			Debug.Write(ex.Message);
			throw;
		}

	}

	public event PropertyChangedEventHandler PropertyChanged;

	protected void OnPropertyChanged([CallerMemberName] string propertyName = null) {
		OnPropertyChanged(new PropertyChangedEventArgs(propertyName));
	}

	protected virtual void OnPropertyChanged(PropertyChangedEventArgs eventArgs) {
		PropertyChanged?.Invoke(this, eventArgs);
	}

}
