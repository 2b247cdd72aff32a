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
using System.Linq.Expressions;
using System.Runtime.CompilerServices;
using rennoNo8.Extensiones;
using rennoNo8.Clases;
using rennoNo8.Extensiones;
using renveVik;
using renveVik.Extensiones;

public class cuentascorreo : INotifyPropertyChanged {
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
  int _idCuenta;
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
  string _Codigo;
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
  string _ServidorSMTP;
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
  string _Remitente;
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
  string _CuentaCorreo;
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
  string _Password;
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
  int? _Puerto;
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
  bool _SSL;
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
  bool _Deshabilitada;
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
  string _ResponderA;
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
  int? _idEmpresa;
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
  ICollection<correos> _correos = new List<correos>();
  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  empresas _idEmpresaNavigation;

	public int idCuenta {
    get => _idCuenta;
    set {
			if (_idCuenta == value) return;	
      
			_idCuenta = value;
			OnPropertyChanged(nameof(idCuenta));
		}
	}
	public string Codigo {
    get => _Codigo;
    set {
			if (string.Equals(_Codigo, value, StringComparison.Ordinal)) return;	
      
			_Codigo = value;
			OnPropertyChanged(nameof(Codigo));
		}
	}
	public string ServidorSMTP {
    get => _ServidorSMTP;
    set {
			if (string.Equals(_ServidorSMTP, value, StringComparison.Ordinal)) return;	
      
			_ServidorSMTP = value;
			OnPropertyChanged(nameof(ServidorSMTP));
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
	public string CuentaCorreo {
    get => _CuentaCorreo;
    set {
			if (string.Equals(_CuentaCorreo, value, StringComparison.Ordinal)) return;	
      
			_CuentaCorreo = value;
			OnPropertyChanged(nameof(CuentaCorreo));
		}
	}
	public string Password {
    get => _Password;
    set {
			if (string.Equals(_Password, value, StringComparison.Ordinal)) return;	
      
			_Password = value;
			OnPropertyChanged(nameof(Password));
		}
	}
	public int? Puerto {
    get => _Puerto;
    set {
			if (Equals(_Puerto, value)) return;	
      
			_Puerto = value;
			OnPropertyChanged(nameof(Puerto));
		}
	}
	public bool SSL {
    get => _SSL;
    set {
			if (_SSL == value) return;	
      
			_SSL = value;
			OnPropertyChanged(nameof(SSL));
		}
	}
	public bool Deshabilitada {
    get => _Deshabilitada;
    set {
			if (_Deshabilitada == value) return;	
      
			_Deshabilitada = value;
			OnPropertyChanged(nameof(Deshabilitada));
		}
	}
	public string ResponderA {
    get => _ResponderA;
    set {
			if (string.Equals(_ResponderA, value, StringComparison.Ordinal)) return;	
      
			_ResponderA = value;
			OnPropertyChanged(nameof(ResponderA));
		}
	}
	public int? idEmpresa {
    get => _idEmpresa;
    set {
			if (Equals(_idEmpresa, value)) return;	
      
			_idEmpresa = value;
			OnPropertyChanged(nameof(idEmpresa));
		}
	}
	public virtual ICollection<correos> correos {
    get => _correos;
    set {
			if (Equals(_correos, value)) return;	
      
			_correos = value;
			OnPropertyChanged(nameof(correos));
		}
	}
	public virtual empresas idEmpresaNavigation {
    get => _idEmpresaNavigation;
    set {
			if (Equals(_idEmpresaNavigation, value)) return;	
      
			_idEmpresaNavigation = value;
			OnPropertyChanged(nameof(idEmpresaNavigation));
		}
	}

	public cuentascorreo() { }

	public event PropertyChangedEventHandler PropertyChanged;

	protected void OnPropertyChanged([CallerMemberName] string propertyName = null) {
		OnPropertyChanged(new PropertyChangedEventArgs(propertyName));
	}

	protected virtual void OnPropertyChanged(PropertyChangedEventArgs eventArgs) {
		PropertyChanged?.Invoke(this, eventArgs);
	}
}
