' bdFactu imports the namespace rennoNo8.Clases (correos.Designer.cs, cuentascorreo.Designer.cs) and the
' module rennoNo8.UtiBD8 (v_albaranesextendidos.cs, "using static") without calling anything from
' them; a C# using needs both to exist.
Namespace Clases
Public Module Clases
End Module
End Namespace

Public Module UtiBD8
End Module
