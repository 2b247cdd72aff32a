' Runs a static method named inside a tagged command string, as a WPF ICommand. Execute reads the
' class, method, assembly path and extra parameter from the ParametroComando text by their CLASE,
' SUB, ENS and PAR tags. The type comes either from an assembly file loaded into the current
' domain or from FindType. The method is then invoked with no arguments, or with the start window
' and command text.
Imports System.IO
Imports System.Reflection
Imports System.Windows.Input

''' <summary>
''' Pairs the tagged command text with the start window that parameterized target methods receive.
''' </summary>
Public Class ParametroComando
    Public Sub New(Cmd As String, vi As dxwInicio)
        ComandoAEjecutar = Cmd
        VentanaInicio = vi
    End Sub
    Public Property ComandoAEjecutar As String
    Public Property VentanaInicio As dxwInicio
End Class
Public Class Comando
    Implements System.Windows.Input.ICommand
    Public Event CanExecuteChanged As EventHandler Implements ICommand.CanExecuteChanged

    Public Sub New()
    End Sub
    Public Sub Execute(parameter As Object) Implements ICommand.Execute
        Try
            ' A parameter of another type, or Nothing, throws here or on the next line and ends in
            ' the message box below.
            Dim pc As ParametroComando = parameter
            Dim cm As String = pc.ComandoAEjecutar
            Dim cls As String = renveVik.Utilidades.Ttagi(cm, "CLASE")
            ' An empty CLASE value runs nothing.
            If cls <> "" Then
                Dim t As Type
                Dim rutaEns As String = renveVik.Utilidades.Ttagi(cm, "ENS")
                If rutaEns <> "" Then
                    Dim Dominio As AppDomain = AppDomain.CurrentDomain
                    Dim bytesEnsamblado() As Byte = File.ReadAllBytes(rutaEns)
                    Dim Ensamblado As Assembly = Dominio.Load(bytesEnsamblado)
                    ' The lookup ignores case and returns Nothing rather than throwing when the
                    ' class is absent.
                    t = Ensamblado.GetType(cls, False, True)
                    Try
                        t.GetMethod(renveVik.Utilidades.Ttagi(cm, "SUB")).Invoke(Nothing, Nothing)
                        ' Clearing t after a successful parameterless call stops the block below
                        ' from invoking the method a second time.
                        t = Nothing
                    Catch ex As TargetParameterCountException
                        ' Methods that take parameters are called by the lookup below.
                    End Try
                Else
                    t = renveVik.Utilidades.FindType(cls)
                End If
                If t IsNot Nothing Then
                    Dim s As String = renveVik.Utilidades.Ttagi(cm, "SUB").Replace("AbrirTsAplicacion", "AbrirAplicacion")
                    Dim par As String = renveVik.Utilidades.Ttagi(cm, "PAR")
                    ' Methods with parameters get the start window and the command text,
                    ' preceded by the PAR value when one is given (as ucProcesos calls them).
                    If t.GetMethod(s).GetParameters().Count = 0 Then
                        t.GetMethod(s).Invoke(Nothing, Nothing)
                    Else
                        If par = "" Then
                            t.GetMethod(s).Invoke(Nothing, New Object() {pc.VentanaInicio, cm})
                        Else
                            t.GetMethod(s).Invoke(Nothing, New Object() {par, pc.VentanaInicio, cm})
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' Any failure, such as a missing file, type or method, is shown in a message box
            ' instead of propagating.
            MsgBox(ex.Message)
        End Try
    End Sub
    Public Function CanExecute(parameter As Object) As Boolean Implements ICommand.CanExecute
        ' Always True, so bound controls stay enabled, and CanExecuteChanged is never raised here.
        Return True
    End Function
End Class
