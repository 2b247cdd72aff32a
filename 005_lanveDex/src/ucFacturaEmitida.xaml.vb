<Microsoft.VisualBasic.CompilerServices.DesignerGenerated>
Partial Public Class ucFacturaEmitida
    Inherits zalveVik.quataLio
    Implements System.Windows.Markup.IComponentConnector

    ''' <summary>
    ''' Nothing until assigned. Any member access before assignment throws
    ''' NullReferenceException.
    ''' </summary>
    Dim bd As bdFactu.tscFactu
    ''' <summary>
    ''' Integer? keeps "no value" (Nothing, HasValue False) apart from 0. A check on this field
    ''' must use HasValue or compare with Nothing, not with 0. Being Friend, it can be read and
    ''' set from anywhere in the assembly, so renaming or retyping it affects every caller
    ''' there.
    ''' </summary>
    Friend _idFactura As Integer?
    ''' <summary>
    ''' Same nullable rule as _idFactura: Nothing and 0 are different states and must be tested
    ''' separately.
    ''' </summary>
    Friend _idFacturaCopia As Integer?
    ''' <summary>
    ''' Starts as Nothing, not as an empty list. Code that enumerates it before it is filled
    ''' must check for Nothing first. Count on an unassigned list throws; it does not return 0.
    ''' </summary>
    Dim lProductos As List(Of bdFactu.db.productos)
    ''' <summary>
    ''' Same rule as lProductos: unassigned means Nothing, not empty.
    ''' </summary>
    Dim ivas As List(Of bdFactu.db.enumeraciones)
    ''' <summary>
    ''' Nullable like the ids above. Nothing is the unset state, and Friend access means code
    ''' outside this class may also set it.
    ''' </summary>
    Friend idLog As Integer?
    ''' <summary>
    ''' Holds a single facturas entity. It is Nothing until set, so its properties cannot be
    ''' read before then.
    ''' </summary>
    Dim ra As bdFactu.db.facturas
    ''' <summary>
    ''' Defaults to False. No constructor in this part changes it.
    ''' </summary>
    Dim Refrescar As Boolean
    Dim Cargando As Boolean

    ''' <summary>
    ''' Every field from here down is declared Friend WithEvents. That lets Handles clauses in
    ''' other parts of this partial class attach to these objects. Assigning a new instance to
    ''' one of these fields moves its Handles-bound handlers from the old object to the new one.
    ''' Each field is Nothing until IComponentConnector.Connect assigns it. Reading one earlier
    ''' throws NullReferenceException.
    ''' </summary>
    Friend WithEvents contenido As System.Windows.Controls.Grid
    Friend WithEvents LayoutControl1 As DevExpress.Xpf.LayoutControl.LayoutControl
    Friend WithEvents cbSerie As DevExpress.Xpf.Editors.ComboBoxEdit
    Friend WithEvents liNumeroFactura As zalveVik.tsLayoutItem
    Friend WithEvents liFechaFactura As zalveVik.tsLayoutItem
    Friend WithEvents cbRazonSocial As DevExpress.Xpf.Editors.ComboBoxEdit
    ''' <summary>
    ''' A ButtonInfo is one entry in an editor's button collection. It is raised through its own
    ''' events, not through the editor's.
    ''' </summary>
    Friend WithEvents biBuscarCliente As DevExpress.Xpf.Editors.ButtonInfo
    ''' <summary>
    ''' A Hyperlink from System.Windows.Documents is a content element inside text, not a
    ''' Control. It has no Visibility of its own, so it is hidden or shown through its
    ''' containing element.
    ''' </summary>
    Friend WithEvents hlFraRectificativa As System.Windows.Documents.Hyperlink
    Friend WithEvents teDireccionCliente As DevExpress.Xpf.Editors.TextEdit
    Friend WithEvents teTelefono1Cliente As DevExpress.Xpf.Editors.TextEdit
    Friend WithEvents teTelefono2Cliente As DevExpress.Xpf.Editors.TextEdit
    Friend WithEvents Poblacion As zalveVik.tsLayoutItem
    Friend WithEvents teEmailCliente As DevExpress.Xpf.Editors.TextEdit
    Friend WithEvents DXTabPersonal1 As DevExpress.Xpf.Core.DXTabControl
    Friend WithEvents DockLayoutManager1 As DevExpress.Xpf.Docking.DockLayoutManager
    Friend WithEvents gcDetalle As zalveVik.tsGridControl
    Friend WithEvents tvDetalle As zalveVik.tsTableView
    ''' <summary>
    ''' This is a ComboBoxEditSettings, not a ComboBoxEdit. An EditSettings object describes the
    ''' in-place editor a grid column uses, and it is not a visible control itself. Settings
    ''' placed here apply to that column's editor, not to one cell.
    ''' </summary>
    Friend WithEvents cbProducto As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    ''' <summary>
    ''' ButtonInfo belonging to an editor's button collection, as with biBuscarCliente.
    ''' </summary>
    Friend WithEvents biBuscarProducto As DevExpress.Xpf.Editors.ButtonInfo
    ''' <summary>
    ''' EditSettings like cbProducto, so it configures a column's in-place editor rather than a
    ''' standalone combo box.
    ''' </summary>
    Friend WithEvents cbIva As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents BarManager1 As DevExpress.Xpf.Bars.BarManager
    Friend WithEvents biFileOpen As DevExpress.Xpf.Bars.BarButtonItem
    Friend WithEvents biFileSaveAs As DevExpress.Xpf.Bars.BarButtonItem
    Friend WithEvents biFileQuickPrint As DevExpress.Xpf.Bars.BarButtonItem
    Friend WithEvents biFilePrint As DevExpress.Xpf.Bars.BarButtonItem
    Friend WithEvents biFilePrintPreview As DevExpress.Xpf.Bars.BarButtonItem
    Friend WithEvents biEditUndo As DevExpress.Xpf.Bars.BarButtonItem
    Friend WithEvents biEditRedo As DevExpress.Xpf.Bars.BarButtonItem
    Friend WithEvents biInsertPageBreak As DevExpress.Xpf.Bars.BarButtonItem
    Friend WithEvents biInsertTable As DevExpress.Xpf.Bars.BarButtonItem
    Friend WithEvents biInsertPicture As DevExpress.Xpf.Bars.BarButtonItem
    Friend WithEvents biInsertFloatingPicture As DevExpress.Xpf.Bars.BarButtonItem
    Friend WithEvents biInsertBookmark As DevExpress.Xpf.Bars.BarButtonItem
    Friend WithEvents biInsertHyperlink As DevExpress.Xpf.Bars.BarButtonItem
    Friend WithEvents biInsertHeader As DevExpress.Xpf.Bars.BarButtonItem
    Friend WithEvents biInsertFooter As DevExpress.Xpf.Bars.BarButtonItem
    Friend WithEvents biInsertPageNumber As DevExpress.Xpf.Bars.BarButtonItem
    Friend WithEvents biInsertPageCount As DevExpress.Xpf.Bars.BarButtonItem
    Friend WithEvents biInsertTextBox As DevExpress.Xpf.Bars.BarButtonItem
    Friend WithEvents biInsertSymbol As DevExpress.Xpf.Bars.BarButtonItem
    Friend WithEvents biPageLayoutMargins As DevExpress.Xpf.Bars.BarSubItem
    Friend WithEvents biPageLayoutNormalMargins As DevExpress.Xpf.Bars.BarCheckItem
    Friend WithEvents biPageLayoutNarrowMargins As DevExpress.Xpf.Bars.BarCheckItem
    Friend WithEvents biPageLayoutModerateMargins As DevExpress.Xpf.Bars.BarCheckItem
    Friend WithEvents biPageLayoutWideMargins As DevExpress.Xpf.Bars.BarCheckItem
    Friend WithEvents biPageLayoutPageMarginsOptions As DevExpress.Xpf.Bars.BarButtonItem
    Friend WithEvents biPageLayoutOrientation As DevExpress.Xpf.Bars.BarSubItem
    Friend WithEvents biPageLayoutPortraitOrientation As DevExpress.Xpf.Bars.BarCheckItem
    Friend WithEvents biPageLayoutLandscapeOrientation As DevExpress.Xpf.Bars.BarCheckItem
    Friend WithEvents biPageLayoutSize As DevExpress.Xpf.Bars.BarSubItem
    ''' <summary>
    ''' A PaperKindBarListItem expands into one bar item per paper size at run time. It is not a
    ''' single button.
    ''' </summary>
    Friend WithEvents biPageLayoutSizeList As DevExpress.Xpf.RichEdit.UI.PaperKindBarListItem
    Friend WithEvents biPageLayoutPagePaperOptions As DevExpress.Xpf.Bars.BarButtonItem
    Friend WithEvents biPageLayoutColumns As DevExpress.Xpf.Bars.BarSubItem
    Friend WithEvents biPageLayoutOneColumn As DevExpress.Xpf.Bars.BarCheckItem
    Friend WithEvents biPageLayoutTwoColumns As DevExpress.Xpf.Bars.BarCheckItem
    Friend WithEvents biPageLayoutThreeColumns As DevExpress.Xpf.Bars.BarCheckItem
    Friend WithEvents biPageLayoutColumnsOptions As DevExpress.Xpf.Bars.BarButtonItem
    Friend WithEvents biInsertBreak As DevExpress.Xpf.Bars.BarSubItem
    Friend WithEvents biInsertColumnBreak As DevExpress.Xpf.Bars.BarButtonItem
    Friend WithEvents biInsertSectionBreakNextPage As DevExpress.Xpf.Bars.BarButtonItem
    Friend WithEvents biInsertSectionBreakContinuous As DevExpress.Xpf.Bars.BarButtonItem
    Friend WithEvents biInsertSectionBreakEvenPage As DevExpress.Xpf.Bars.BarButtonItem
    Friend WithEvents biInsertSectionBreakOddPage As DevExpress.Xpf.Bars.BarButtonItem
    Friend WithEvents biPageLayoutLineNumbering As DevExpress.Xpf.Bars.BarSubItem
    Friend WithEvents biPageLayoutLineNumberingNone As DevExpress.Xpf.Bars.BarCheckItem
    Friend WithEvents biPageLayoutLineNumberingContinuous As DevExpress.Xpf.Bars.BarCheckItem
    Friend WithEvents biPageLayoutLineNumberingRestartNewPage As DevExpress.Xpf.Bars.BarCheckItem
    Friend WithEvents biPageLayoutLineNumberingRestartNewSection As DevExpress.Xpf.Bars.BarCheckItem
    Friend WithEvents biFormatParagraphSuppressLineNumbers As DevExpress.Xpf.Bars.BarCheckItem
    Friend WithEvents biPageLayoutLineNumberingOptions As DevExpress.Xpf.Bars.BarButtonItem
    Friend WithEvents biPageLayoutPageColor As DevExpress.Xpf.Office.UI.BarButtonColorEditItem
    Friend WithEvents biViewDraft As DevExpress.Xpf.Bars.BarCheckItem
    Friend WithEvents biViewPrintLayout As DevExpress.Xpf.Bars.BarCheckItem
    Friend WithEvents biViewSimple As DevExpress.Xpf.Bars.BarCheckItem
    Friend WithEvents biViewHorizontalRuler As DevExpress.Xpf.Bars.BarCheckItem
    Friend WithEvents biViewVerticalRuler As DevExpress.Xpf.Bars.BarCheckItem
    Friend WithEvents biViewZoomOut As DevExpress.Xpf.Bars.BarButtonItem
    Friend WithEvents biViewZoomIn As DevExpress.Xpf.Bars.BarButtonItem
    Friend WithEvents biGoToHeader As DevExpress.Xpf.Bars.BarButtonItem
    Friend WithEvents biGoToFooter As DevExpress.Xpf.Bars.BarButtonItem
    Friend WithEvents biHeaderFooterGoToPrevious As DevExpress.Xpf.Bars.BarButtonItem
    Friend WithEvents biHeaderFooterGoToNext As DevExpress.Xpf.Bars.BarButtonItem
    Friend WithEvents biHeaderFooterLinkToPrevious As DevExpress.Xpf.Bars.BarCheckItem
    Friend WithEvents biHeaderFooterDifferentFirstPage As DevExpress.Xpf.Bars.BarCheckItem
    Friend WithEvents biHeaderFooterDifferentOddEvenPages As DevExpress.Xpf.Bars.BarCheckItem
    Friend WithEvents biHeaderFooterClose As DevExpress.Xpf.Bars.BarButtonItem
    Friend WithEvents biEditPaste As DevExpress.Xpf.Bars.BarButtonItem
    Friend WithEvents biEditCut As DevExpress.Xpf.Bars.BarButtonItem
    Friend WithEvents biEditCopy As DevExpress.Xpf.Bars.BarButtonItem
    Friend WithEvents biEditPasteSpecial As DevExpress.Xpf.Bars.BarButtonItem
    Friend WithEvents biFont As DevExpress.Xpf.Ribbon.BarButtonGroup
    Friend WithEvents biFormatFontName As DevExpress.Xpf.Bars.BarEditItem
    Friend WithEvents biFormatFontSize As DevExpress.Xpf.Bars.BarEditItem
    Friend WithEvents biFontSize As DevExpress.Xpf.Ribbon.BarButtonGroup
    Friend WithEvents biFormatIncreaseFontSize As DevExpress.Xpf.Bars.BarButtonItem
    Friend WithEvents biFormatDecreaseFontSize As DevExpress.Xpf.Bars.BarButtonItem
    Friend WithEvents biClearFormatting As DevExpress.Xpf.Ribbon.BarButtonGroup
    Friend WithEvents biFormatClearFormatting As DevExpress.Xpf.Bars.BarButtonItem
    Friend WithEvents biFontShape As DevExpress.Xpf.Ribbon.BarButtonGroup
    Friend WithEvents biFormatFontBold As DevExpress.Xpf.Bars.BarCheckItem
    Friend WithEvents biFormatFontItalic As DevExpress.Xpf.Bars.BarCheckItem
    Friend WithEvents biFormatFontUnderline As DevExpress.Xpf.Bars.BarCheckItem
    Friend WithEvents biFormatFontDoubleUnderline As DevExpress.Xpf.Bars.BarCheckItem
    Friend WithEvents biFormatFontStrikeout As DevExpress.Xpf.Bars.BarCheckItem
    Friend WithEvents biFormatFontDoubleStrikeout As DevExpress.Xpf.Bars.BarCheckItem
    Friend WithEvents biFormatFontSuperscript As DevExpress.Xpf.Bars.BarCheckItem
    Friend WithEvents biFormatFontSubscript As DevExpress.Xpf.Bars.BarCheckItem
    Friend WithEvents biEditChangeCase As DevExpress.Xpf.Bars.BarSubItem
    Friend WithEvents biEditMakeUpperCase As DevExpress.Xpf.Bars.BarButtonItem
    Friend WithEvents biEditMakeLowerCase As DevExpress.Xpf.Bars.BarButtonItem
    Friend WithEvents biEditToggleCase As DevExpress.Xpf.Bars.BarButtonItem
    Friend WithEvents biFontColor As DevExpress.Xpf.Ribbon.BarButtonGroup
    Friend WithEvents biFormatFontBackColor As DevExpress.Xpf.Office.UI.BarSplitButtonColorEditItem
    Friend WithEvents biFormatFontForeColor As DevExpress.Xpf.Office.UI.BarSplitButtonColorEditItem
    Friend WithEvents biNumberingList As DevExpress.Xpf.Ribbon.BarButtonGroup
    Friend WithEvents biFormatBulletedList As DevExpress.Xpf.Bars.BarCheckItem
    Friend WithEvents biFormatNumberingList As DevExpress.Xpf.Bars.BarCheckItem
    Friend WithEvents biFormatMultilevelList As DevExpress.Xpf.Bars.BarCheckItem
    Friend WithEvents biParagraphIndent As DevExpress.Xpf.Ribbon.BarButtonGroup
    Friend WithEvents biFormatDecreaseIndent As DevExpress.Xpf.Bars.BarButtonItem
    Friend WithEvents biFormatIncreaseIndent As DevExpress.Xpf.Bars.BarButtonItem
    Friend WithEvents biShowWhitespace As DevExpress.Xpf.Ribbon.BarButtonGroup
    Friend WithEvents biViewShowWhitespace As DevExpress.Xpf.Bars.BarCheckItem
    Friend WithEvents biParagraphAlignment As DevExpress.Xpf.Ribbon.BarButtonGroup
    Friend WithEvents biFormatParagraphAlignLeft As DevExpress.Xpf.Bars.BarCheckItem
    Friend WithEvents biFormatParagraphAlignCenter As DevExpress.Xpf.Bars.BarCheckItem
    Friend WithEvents biFormatParagraphAlignRight As DevExpress.Xpf.Bars.BarCheckItem
    Friend WithEvents biFormatParagraphAlignJustify As DevExpress.Xpf.Bars.BarCheckItem
    Friend WithEvents biLineSpacing As DevExpress.Xpf.Ribbon.BarButtonGroup
    Friend WithEvents biFormatParagraphLineSpacing As DevExpress.Xpf.Bars.BarSubItem
    Friend WithEvents biFormatParagraphLineSpacingSingle As DevExpress.Xpf.Bars.BarCheckItem
    Friend WithEvents biFormatParagraphLineSpacingSesquialteral As DevExpress.Xpf.Bars.BarCheckItem
    Friend WithEvents biFormatParagraphLineSpacingDouble As DevExpress.Xpf.Bars.BarCheckItem
    Friend WithEvents biFormatParagraphLineSpacingCustomize As DevExpress.Xpf.Bars.BarButtonItem
    Friend WithEvents biFormatParagraphAddSpacingBefore As DevExpress.Xpf.Bars.BarButtonItem
    Friend WithEvents biFormatParagraphRemoveSpacingBefore As DevExpress.Xpf.Bars.BarButtonItem
    Friend WithEvents biFormatParagraphAddSpacingAfter As DevExpress.Xpf.Bars.BarButtonItem
    Friend WithEvents biFormatParagraphRemoveSpacingAfter As DevExpress.Xpf.Bars.BarButtonItem
    Friend WithEvents biFormatParagraphBackColor As DevExpress.Xpf.Office.UI.BarSplitButtonColorEditItem
    Friend WithEvents biParagraph As DevExpress.Xpf.Ribbon.BarButtonGroup
    Friend WithEvents biGalleryStyle As DevExpress.Xpf.RichEdit.UI.GalleryStyleItem
    Friend WithEvents biEditFind As DevExpress.Xpf.Bars.BarButtonItem
    Friend WithEvents biEditReplace As DevExpress.Xpf.Bars.BarButtonItem
    ''' <summary>
    ''' InsertMergeFieldsBarSubItem fills its submenu from the editor's merge fields, so its
    ''' contents are not fixed in markup.
    ''' </summary>
    Friend WithEvents biMailMergeInsertFieldPlaceholder As DevExpress.Xpf.RichEdit.UI.InsertMergeFieldsBarSubItem
    Friend WithEvents biMailMergeViewMergedData As DevExpress.Xpf.Bars.BarCheckItem
    Friend WithEvents biMailMergeShowAllFieldCodes As DevExpress.Xpf.Bars.BarButtonItem
    Friend WithEvents biMailMergeShowAllFieldResults As DevExpress.Xpf.Bars.BarButtonItem
    Friend WithEvents biMailMergeFirstDataRecord As DevExpress.Xpf.Bars.BarButtonItem
    Friend WithEvents biMailMergePreviousDataRecord As DevExpress.Xpf.Bars.BarButtonItem
    Friend WithEvents biMailMergeNextDataRecord As DevExpress.Xpf.Bars.BarButtonItem
    Friend WithEvents biMailMergeLastDataRecord As DevExpress.Xpf.Bars.BarButtonItem
    Friend WithEvents biMailMergeSaveDocumentAs As DevExpress.Xpf.Bars.BarButtonItem
    Friend WithEvents RibbonControl1 As DevExpress.Xpf.Ribbon.RibbonControl
    Friend WithEvents pageHome As DevExpress.Xpf.Ribbon.RibbonPage
    Friend WithEvents grpHomeClipboard As DevExpress.Xpf.Ribbon.RibbonPageGroup
    Friend WithEvents grpHomeFont As DevExpress.Xpf.Ribbon.RibbonPageGroup
    Friend WithEvents grpHomeParagraph As DevExpress.Xpf.Ribbon.RibbonPageGroup
    Friend WithEvents grpHomeStyles As DevExpress.Xpf.Ribbon.RibbonPageGroup
    Friend WithEvents grpHomeEditing As DevExpress.Xpf.Ribbon.RibbonPageGroup
    Friend WithEvents pageInsert As DevExpress.Xpf.Ribbon.RibbonPage
    Friend WithEvents grpInsertPages As DevExpress.Xpf.Ribbon.RibbonPageGroup
    Friend WithEvents grpInsertTables As DevExpress.Xpf.Ribbon.RibbonPageGroup
    Friend WithEvents grpInsertIllustrations As DevExpress.Xpf.Ribbon.RibbonPageGroup
    Friend WithEvents grpInsertLinks As DevExpress.Xpf.Ribbon.RibbonPageGroup
    Friend WithEvents grpInsertHeaderFooter As DevExpress.Xpf.Ribbon.RibbonPageGroup
    Friend WithEvents grpInsertText As DevExpress.Xpf.Ribbon.RibbonPageGroup
    Friend WithEvents grpInsertSymbols As DevExpress.Xpf.Ribbon.RibbonPageGroup
    Friend WithEvents recEditor As DevExpress.Xpf.RichEdit.RichEditControl
    Friend WithEvents gcRecibos As zalveVik.tsGridControl
    Friend WithEvents tvRecibos As zalveVik.tsTableView
    ''' <summary>
    ''' EditSettings for a grid column editor, like cbProducto.
    ''' </summary>
    Friend WithEvents cbCaja As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcDocumentos As zalveVik.tsGridControl
    Friend WithEvents tvDocumentos As zalveVik.tsTableView
    ''' <summary>
    ''' EditSettings for a grid column editor, like cbProducto.
    ''' </summary>
    Friend WithEvents cbTipoDocumento As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    ''' <summary>
    ''' Unlike the other gc fields, this one is a tsGridColumn, not a tsGridControl. Code that
    ''' treats every gc field as a grid will fail on this one.
    ''' </summary>
    Friend WithEvents gcNombreFichero As zalveVik.tsGridColumn
    ''' <summary>
    ''' ButtonEditSettings, so the button it defines appears inside the in-place editor of the
    ''' column that uses it. It is not a separate button control.
    ''' </summary>
    Friend WithEvents btFichero As DevExpress.Xpf.Editors.Settings.ButtonEditSettings
    Friend WithEvents gcFrasRectificadas As zalveVik.tsGridControl
    Friend WithEvents tvFrasRectificadas As zalveVik.tsTableView
    Friend WithEvents gcVerifactu As zalveVik.tsGridControl
    Friend WithEvents tvVerifactu As zalveVik.tsTableView
    Friend WithEvents gcLogs As zalveVik.tsGridControl
    Friend WithEvents tvLogs As zalveVik.tsTableView
    ''' <summary>
    ''' A LayoutGroup, not a LayoutControl. It arranges items inside LayoutControl1 and cannot
    ''' stand alone.
    ''' </summary>
    Friend WithEvents lgTotalesClase As DevExpress.Xpf.LayoutControl.LayoutGroup

    ''' <summary>
    ''' In the usual WPF IComponentConnector pattern, this flag is set the first time the XAML
    ''' content is loaded and checked before loading again, so the markup is applied only once
    ''' per instance. It starts False, as every Boolean field does.
    ''' </summary>
    Private _contentLoaded As Boolean
End Class
