Imports DevExpress.Xpf.Docking
Imports DevExpress.Xpf.Ribbon
''' <summary>
''' Adds no members or behavior, and the imported docking and ribbon namespaces go unused here.
''' </summary>
Public Class Menus

End Class
