''' <summary>
''' Returns the Spanish name of a date's month by indexing a twelve-name array with the month minus
''' one; for example, March gives Marzo.
''' </summary>
Public Class clFuncionesGenericas

    Public Shared Function MesEnCastellano(ByVal Fecha As Date) As String

        Dim Meses As String() = New String(11) {"Enero", "Febrero", "Marzo", "Abril", "Mayo",
                                                "Junio", "Julio", "Agosto", "Septiembre", "Octubre",
                                                "Noviembre", "Diciembre"}
        Return Meses(Fecha.Month - 1)

    End Function

End Class
