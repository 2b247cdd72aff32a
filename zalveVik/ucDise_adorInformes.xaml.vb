' Hosts the DevExpress report designer, tsrd, for one template and plugs in a custom report
' storage, IRS. The constructor shows a splash screen, builds the UI, attaches the storage and
' opens the given report. The splash screen is closed either when tsrd raises Loaded or when
' construction fails. Once loaded, the ribbon is walked to hide the new-report button and give the
' open and save buttons Spanish captions. IRS does not create new reports, opens and saves layouts
' as XML files, and hands a plain Save to the caller's delegate as bytes along with the template
' id.
Imports System.IO
Imports System.Windows
Imports DevExpress.Utils.Text
Imports DevExpress.XtraPrinting.Native
Imports DevExpress.XtraReports.UI
Imports DevExpress.Xpf.Reports.UserDesigner
Imports DevExpress.Xpf.Printing
Imports renveVik.ConDatos
Imports DevExpress.Xpf.Ribbon
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Docking
Imports System.Drawing.Printing
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Core.Native
Imports System.ComponentModel.DataAnnotations

Public Class ucDiseñadorInformes
    Inherits System.Windows.Controls.UserControl
    Private _idPlantilla As Integer

    Private Sub ucDiseñadorInformes_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded


    End Sub
    Public Sub New(xr As XtraReport, idPlantilla As Integer, DelegadoGuardar As IRS.Guardar)

        Try

            ' The storage exists before the designer does, so it can be attached before
            ' OpenDocument, and every later save goes through IRS.
            Dim tsRS As IReportStorage = New IRS(idPlantilla, DelegadoGuardar)
            ' This splash screen stays up until tsrd_Loaded closes it; the Catch closes it too, so
            ' a failure does not leave it on screen.
            DXSplashScreen.Show(Of SplashScreenJalberen)(WindowStartupLocation.CenterScreen)
            DXSplashScreen.SetState("Cargando Diseñador de Plantillas ...")
            InitializeComponent()


            DXSplashScreen.SetState("Cargando Plantilla ...")
            tsrd.ReportStorage = tsRS
            tsrd.OpenDocument(xr)
            _idPlantilla = idPlantilla

        Catch ex As Exception
            If DXSplashScreen.IsActive Then
                DXSplashScreen.Close()
            End If
            ' The caller gets the original message and keeps the first exception as the inner
            ' exception.
            Throw New Exception(ex.Message, ex)

        End Try


    End Sub
    Private Sub tsrd_Loaded(sender As Object, e As RoutedEventArgs) Handles tsrd.Loaded
        Try
            If DXSplashScreen.IsActive Then
                DXSplashScreen.Close()
            End If

            ' Searches the designer's element tree for a RibbonControl; if none is found, no
            ' button is hidden or renamed.
            Dim Ribbon As RibbonControl = CType(DevExpress.Xpf.Core.Native.LayoutHelper.FindElementByType(tsrd, GetType(RibbonControl), Nothing), RibbonControl)
            If Ribbon IsNot Nothing Then
                Dim Paginas As RibbonPageCategoryCollection = Ribbon.Categories
                ' The nesting follows the ribbon's structure of categories, then pages, then
                ' groups, then items; only BarButtonItem entries are changed.
                For Each Pag In CType(Ribbon.Categories, ObjectModel.Collection(Of RibbonPageCategoryBase))
                    For Each Page In CType(Pag.Pages, ObjectModel.Collection(Of RibbonPage))
                        For Each Grupo In CType(Page.Groups, ObjectModel.Collection(Of RibbonPageGroup))
                            For Each tsItem In CType(Grupo.Items, ObjectModel.Collection(Of DevExpress.Xpf.Bars.IBarItem))
                                If TypeOf tsItem Is DevExpress.Xpf.Bars.BarButtonItem Then
                                    Dim tsItem2 As DevExpress.Xpf.Bars.BarButtonItem = TryCast(tsItem, DevExpress.Xpf.Bars.BarButtonItem)
                                    If tsItem2 IsNot Nothing Then
                                        If tsItem2.Content IsNot Nothing Then
                                            Debug.Write(tsItem2.Content)
                                            ' Matching uses the lowercased caption, so it depends
                                            ' on the English captions. For example, "Save As..."
                                            ' becomes "save as..." and is relabeled "Guardar
                                            ' como..."; any other caption is left as it is.
                                            Select Case tsItem2.Content.ToString.ToLower
                                                Case "new report"
                                                    ' Hiding this button matches CanCreateNew returning
                                                    ' False.
                                                    tsItem2.IsVisible = False
                                                Case "open..."
                                                    tsItem2.Content = "Abrir..."
                                                Case "save as..."
                                                    tsItem2.Content = "Guardar como..."
                                                Case "save"
                                                    tsItem2.Content = "Guardar"
                                            End Select

                                        End If
                                    End If
                                End If

                            Next
                        Next
                    Next
                Next
            End If

        Catch ex As Exception
            ' Shows the message with its stack trace, then rethrows so the failure still reaches
            ' the caller.
            DXMessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "Error en tsrd_Loaded")
            Throw New Exception(ex.Message, ex)
        End Try
    End Sub
End Class
Public Class IRS
    Implements IReportStorage
    Private _idPlantilla As Integer
    Private _DelegadoGuardar As Guardar

    ''' <summary>
    ''' Returning False keeps the designer from offering to create reports through this storage.
    ''' </summary>
    Public Function CanCreateNew() As Boolean Implements IReportStorage.CanCreateNew
        Return False
    End Function

    Public Function CanOpen() As Boolean Implements IReportStorage.CanOpen
        Return True

    End Function
    Public Function CreateNew() As DevExpress.XtraReports.UI.XtraReport Implements IReportStorage.CreateNew


    End Function
    Public Function CreateNewSubreport() As DevExpress.XtraReports.UI.XtraReport Implements IReportStorage.CreateNewSubreport

    End Function
    Public Function GetErrorMessage(ByVal exception As System.Exception) As String Implements IReportStorage.GetErrorMessage

    End Function
    Private Function GetBuffer(ByVal report As DevExpress.XtraReports.UI.XtraReport) As Byte()
        Using ms As MemoryStream = New MemoryStream()
            report.SaveLayout(ms)
            Return ms.ToArray()
        End Using
    End Function
    ''' <summary>
    ''' Treats reportID as a file path, which is the kind of value Open returns.
    ''' </summary>
    Public Function Load(ByVal reportID As String, ByVal designerReportSerializer As IReportSerializer) As DevExpress.XtraReports.UI.XtraReport Implements IReportStorage.Load
        Return DevExpress.XtraReports.UI.XtraReport.FromFile(reportID, True)
    End Function
    ''' <summary>
    ''' Whatever this returns becomes the reportID passed to Load; a cancelled dialog returns an
    ''' empty string. ShowDialog gives a nullable Boolean, and If treats Nothing as False.
    ''' </summary>
    Public Function Open(ByVal designer As IReportDesignerUI) As String Implements IReportStorage.Open
        Dim OpenDlg As New Microsoft.Win32.OpenFileDialog

        OpenDlg.Filter = "Archivo xml|*.xml"
        OpenDlg.DefaultExt = ".xml"
        If OpenDlg.ShowDialog() Then
            Return OpenDlg.FileName
        Else
            Return ""
        End If

    End Function
    ''' <summary>
    ''' Both branches return an empty string. With saveAs, the layout is written as XML to the file
    ''' the user picks, and a cancelled dialog writes nothing. Otherwise the XML layout is
    ''' serialized in memory and passed, together with the stored template id, to the delegate, so
    ''' the caller decides where it is kept.
    ''' </summary>
    Public Function Save(ByVal reportID As String, ByVal reportProvider As IReportProvider, ByVal saveAs As Boolean, ByVal reportTitle As String, ByVal designer As IReportDesignerUI) As String Implements IReportStorage.Save
        Dim Xr = reportProvider.GetReport()

        If saveAs Then
            ' The suggested name comes from the report's Name; a report named "Factura" proposes
            ' "Factura.xml".
            Dim ArchivoGuardar As New Microsoft.Win32.SaveFileDialog With {
                    .FileName = Xr.Name & ".xml",
                    .Filter = "Archivo xml|*.xml",
                    .DefaultExt = ".xml"
                }


            If ArchivoGuardar.ShowDialog Then
                ' FileMode.Create replaces any existing file at that path.
                Using FS As New FileStream(ArchivoGuardar.FileName, FileMode.Create)
                    Xr.SaveLayoutToXml(FS)
                End Using
            End If
            Return ""
        Else
            Dim MS As New MemoryStream
            Xr.SaveLayoutToXml(MS)
            ' For a template with id 5, the delegate receives the XML bytes and 5.
            _DelegadoGuardar(MS.ToArray, _idPlantilla)
            Return ""
        End If

    End Function
    ''' <summary>
    ''' The signature a caller must match to receive a saved layout: the serialized XML bytes and
    ''' the template id given to the constructor.
    ''' </summary>
    Delegate Sub Guardar(b() As Byte, idPlantilla As Integer)
    Public Sub New(idPlantilla As Integer, DelegadoGuardar As Guardar)
        _DelegadoGuardar = DelegadoGuardar
        _idPlantilla = idPlantilla
    End Sub
End Class
