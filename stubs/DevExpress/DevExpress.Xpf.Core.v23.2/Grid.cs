// Stand-in for DevExpress WPF 23.2 (commercial, not served): the data grid (DevExpress.Xpf.Grid,
// DevExpress.Xpf.Grid.LookUp). GridControl keeps the rows of its ItemsSource in list order (a row
// handle is the list index; no grouping), the selection, the columns and the view; nothing is drawn
// and nothing is exported.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.IO;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Markup;
using System.Xml.Linq;
using DevExpress.Utils;
using DevExpress.Xpf.Editors;
using DevExpress.Xpf.Editors.Settings;
using DevExpress.XtraEditors.DXErrorProvider;

namespace DevExpress.Xpf.Grid
{
    public enum MultiSelectMode { None, Row, MultipleRow, Cell }
    public enum FilterPopupMode { Default, List, CheckedList, Excel }
    public enum SearchPanelPosition { Default, Left, OverGroupPanel }
    public enum ExceptionMode { DisplayError, ThrowException, NoAction, Ignore }
    public enum CustomRowSelectionState { None, Focused, Selected }
    public enum AutoGenerateColumnsMode { None, AddNew, KeepOld, RemoveOld }
    public enum ShowSearchPanelMode { Default, Always, Never, Auto }
    public enum GridViewNavigationStyle { Row, Cell, None }
    public enum NewItemRowPosition { None, Top, Bottom }
    public enum ShowFilterPanelMode { Default, ShowAlways, Never }
    public enum EditorShowMode { Default, MouseDown, MouseUp, MouseUpFocused }
    public enum ClipboardCopyMode { Default, None, ExcludeHeader, IncludeHeader }
    public enum GroupSummaryDisplayMode { Default, AlignByColumns }
    public enum TotalSummaryPosition { None, Top, Bottom }
    public enum BestFitMode { Default, AllRows, VisibleRows, Smart }
    public enum ColumnFilterMode { Value, DisplayText }
    public enum ColumnSortOrder { None, Ascending, Descending }
    public enum ColumnSortMode { Default, Value, DisplayText, Custom }
    public enum UnboundColumnType { Bound, Integer, Decimal, DateTime, String, Boolean, Object }
    public enum SummaryItemType { Sum, Min, Max, Count, Average, Custom, None }
    public enum ConditionRule { None, Equal, NotEqual, Between, NotBetween, Less, Greater, GreaterOrEqual, LessOrEqual, LessThan, GreaterThan, Expression }

    public interface IDataControlOriginationElement { }

    public delegate void GridSelectionChangedEventHandler(object sender, GridSelectionChangedEventArgs e);
    public delegate void RowFilterEventHandler(object sender, RowFilterEventArgs e);
    public delegate void GridRowValidationEventHandler(object sender, GridRowValidationEventArgs e);
    public delegate void InvalidRowExceptionEventHandler(object sender, InvalidRowExceptionEventArgs e);
    public delegate void GridCellValidationEventHandler(object sender, GridCellValidationEventArgs e);
    public delegate void CurrentItemChangedEventHandler(object sender, CurrentItemChangedEventArgs e);
    public delegate void SelectedItemChangedEventHandler(object sender, SelectedItemChangedEventArgs e);
    public delegate void ItemsSourceChangedEventHandler(object sender, ItemsSourceChangedEventArgs e);
    public delegate void CustomRowAppearanceEventHandler(object sender, CustomRowAppearanceEventArgs e);
    public delegate void CellValueChangedEventHandler(object sender, CellValueChangedEventArgs e);
    public delegate void RowEventHandler(object sender, RowEventArgs e);
    public delegate void InitNewRowEventHandler(object sender, InitNewRowEventArgs e);
    public delegate void ShowingEditorEventHandler(object sender, ShowingEditorEventArgs e);

    public class GridSelectionChangedEventArgs : RoutedEventArgs { }
    public class ItemsSourceChangedEventArgs : RoutedEventArgs
    {
        public ItemsSourceChangedEventArgs(object oldSource, object newSource) { OldItemsSource = oldSource; NewItemsSource = newSource; }
        public object OldItemsSource { get; }
        public object NewItemsSource { get; }
    }
    public class CurrentItemChangedEventArgs : RoutedEventArgs
    {
        public CurrentItemChangedEventArgs(object oldItem, object newItem) { OldItem = oldItem; NewItem = newItem; }
        public object OldItem { get; }
        public object NewItem { get; }
    }
    public class SelectedItemChangedEventArgs : RoutedEventArgs
    {
        public SelectedItemChangedEventArgs(object oldItem, object newItem) { OldItem = oldItem; NewItem = newItem; }
        public object OldItem { get; }
        public object NewItem { get; }
    }
    public class RowFilterEventArgs : EventArgs
    {
        public RowFilterEventArgs(int listSourceRowIndex) { ListSourceRowIndex = listSourceRowIndex; }
        public int ListSourceRowIndex { get; }
        public bool Visible { get; set; } = true;
        public bool Handled { get; set; }
    }
    public class RowEventArgs : RoutedEventArgs
    {
        public RowEventArgs(DataViewBase source, int rowHandle, object row) { Source = source; RowHandle = rowHandle; Row = row; }
        public new DataViewBase Source { get; }
        public int RowHandle { get; }
        public object Row { get; }
    }
    public class GridRowValidationEventArgs : RowEventArgs
    {
        public GridRowValidationEventArgs(DataViewBase source, int rowHandle, object row) : base(source, rowHandle, row) { }
        public bool IsValid { get; set; } = true;
        public object ErrorContent { get; set; }
        public ErrorType ErrorType { get; set; } = ErrorType.Default;
        public void SetError(object errorContent, ErrorType errorType = ErrorType.Critical)
        {
            IsValid = false; ErrorContent = errorContent; ErrorType = errorType;
        }
    }
    public class InitNewRowEventArgs : RowEventArgs
    {
        public InitNewRowEventArgs(DataViewBase source, int rowHandle, object row) : base(source, rowHandle, row) { }
    }
    public class CellValueChangedEventArgs : RowEventArgs
    {
        public CellValueChangedEventArgs(DataViewBase source, int rowHandle, object row, GridColumn column, object value, object oldValue)
            : base(source, rowHandle, row) { Column = column; Value = value; OldValue = oldValue; }
        public GridColumn Column { get; }
        public object Value { get; }
        public object OldValue { get; }
    }
    public class GridCellValidationEventArgs : CellValueChangedEventArgs
    {
        public GridCellValidationEventArgs(DataViewBase source, int rowHandle, object row, GridColumn column, object value, object oldValue)
            : base(source, rowHandle, row, column, value, oldValue) { }
        public bool IsValid { get; set; } = true;
        public object ErrorContent { get; set; }
        public ErrorType ErrorType { get; set; } = ErrorType.Default;
        public void SetError(object errorContent, ErrorType errorType = ErrorType.Critical)
        {
            IsValid = false; ErrorContent = errorContent; ErrorType = errorType;
        }
    }
    public class ShowingEditorEventArgs : RowEventArgs
    {
        public ShowingEditorEventArgs(DataViewBase source, int rowHandle, object row, GridColumn column) : base(source, rowHandle, row) { Column = column; }
        public GridColumn Column { get; }
        public bool Cancel { get; set; }
    }
    public class InvalidRowExceptionEventArgs : RowEventArgs
    {
        public InvalidRowExceptionEventArgs(DataViewBase source, int rowHandle, object row, Exception exception) : base(source, rowHandle, row) { Exception = exception; }
        public Exception Exception { get; }
        public string ErrorText { get; set; }
        public string WindowCaption { get; set; }
        public ExceptionMode ExceptionMode { get; set; }
    }
    public class CustomRowAppearanceEventArgs : RoutedEventArgs
    {
        public CustomRowSelectionState RowSelectionState { get; set; }
        public object ConditionalValue { get; set; }
        public object OriginalValue { get; set; }
        public DependencyProperty Property { get; set; }
        public int RowHandle { get; set; }
        public object Result { get; set; }
    }

    public class RowData
    {
        public object Row { get; set; }
        public int RowHandle { get; set; }
    }

    /// <summary>Data a cell template sees.</summary>
    public class EditGridCellData
    {
        public GridColumn Column { get; set; }
        public object Row => RowData?.Row;
        public RowData RowData { get; set; }
        public object Value { get; set; }
        public DataViewBase View { get; set; }
    }

    public class ColumnInfo
    {
        public ColumnInfo(string name, Type type) { Name = name; Type = type; }
        public string Name { get; }
        public Type Type { get; }
    }

    /// <summary>Columns of the rows' type, by field name (null for a name the type lacks).</summary>
    public class DataProviderColumns
    {
        readonly DataControlBase owner;
        internal DataProviderColumns(DataControlBase owner) { this.owner = owner; }
        public ColumnInfo this[string fieldName]
        {
            get
            {
                var (_, property) = GridControl.Field(owner.Source.FirstOrDefault(r => r != null), fieldName);
                return property == null ? null : new ColumnInfo(fieldName, property.PropertyType);
            }
        }
    }

    public class DataProviderBase
    {
        internal DataProviderBase(DataControlBase owner) { Columns = new DataProviderColumns(owner); }
        public DataProviderColumns Columns { get; }
    }

    public class DetailDescriptorBase : DependencyObject
    {
        /// <summary>The detail grids this descriptor shows, each in a holder.</summary>
        public virtual IEnumerable<DetailContentHolder> DataControlDetailDescriptors => Enumerable.Empty<DetailContentHolder>();
    }
    public class DataControlDetailDescriptor : DetailDescriptorBase
    {
        public DataControlBase DataControl { get; set; }
        public override IEnumerable<DetailContentHolder> DataControlDetailDescriptors => new[] { new DetailContentHolder { Content = this } };
    }
    public class MasterNodeContainer { }
    public class MasterRowsContainer { }
    public class DetailContentHolder
    {
        public object Content { get; set; }
    }

    public abstract class DataControlBase : Control
    {
        public const int InvalidRowHandle = int.MinValue;
        public const int NewItemRowHandle = int.MinValue + 1;

        internal List<object> Source = new List<object>();
        internal List<object> Rows = new List<object>();
        readonly HashSet<int> selected = new HashSet<int>();
        int selectionLocks;
        bool selectionChanged;

        protected DataControlBase() { DataProviderBase = new DataProviderBase(this); }

        public static readonly DependencyProperty ItemsSourceProperty = DependencyProperty.Register("ItemsSource", typeof(object), typeof(DataControlBase),
            new PropertyMetadata(null, (d, e) => ((DataControlBase)d).ItemsSourceChangedCore(e.OldValue, e.NewValue)));
        public object ItemsSource { get => GetValue(ItemsSourceProperty); set => SetValue(ItemsSourceProperty, value); }

        public static readonly DependencyProperty CurrentItemProperty = DependencyProperty.Register("CurrentItem", typeof(object), typeof(DataControlBase),
            new FrameworkPropertyMetadata(null, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault,
                (d, e) => ((DataControlBase)d).CurrentItemChanged?.Invoke(d, new CurrentItemChangedEventArgs(e.OldValue, e.NewValue))));
        public object CurrentItem { get => GetValue(CurrentItemProperty); set => SetValue(CurrentItemProperty, value); }

        public static readonly DependencyProperty SelectedItemProperty = DependencyProperty.Register("SelectedItem", typeof(object), typeof(DataControlBase),
            new FrameworkPropertyMetadata(null, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault,
                (d, e) => ((DataControlBase)d).SelectedItemChanged?.Invoke(d, new SelectedItemChangedEventArgs(e.OldValue, e.NewValue))));
        public object SelectedItem { get => GetValue(SelectedItemProperty); set => SetValue(SelectedItemProperty, value); }

        public event ItemsSourceChangedEventHandler ItemsSourceChanged;
        public event CurrentItemChangedEventHandler CurrentItemChanged;
        public event SelectedItemChangedEventHandler SelectedItemChanged;
        public event GridSelectionChangedEventHandler SelectionChanged;

        public MultiSelectMode SelectionMode { get; set; }
        public AutoGenerateColumnsMode AutoGenerateColumns { get; set; }
        public bool ShowBorder { get; set; } = true;
        /// <summary>
        /// FilterCriteria is only stored and never narrows the rows, while DevExpress shows only
        /// the rows that match it.
        /// </summary>
        public object FilterCriteria { get; set; }
        public DetailDescriptorBase DetailDescriptor { get; set; }
        protected DataProviderBase DataProviderBase { get; }

        void ItemsSourceChangedCore(object oldValue, object newValue)
        {
            OnItemsSourceChanged(oldValue, newValue);
            ItemsSourceChanged?.Invoke(this, new ItemsSourceChangedEventArgs(oldValue, newValue));
        }

        protected virtual void OnItemsSourceChanged(object oldValue, object newValue)
        {
            selected.Clear();
            ApplyFilter(false);
        }

        /// <summary>Rebuilds the rows from ItemsSource, keeping those that IsRowVisible accepts; the selection is cleared.</summary>
        protected virtual void ApplyFilter(bool checkFilterEnabled, bool skipIfFilterEquals = false)
        {
            Source = ItemsSource is IEnumerable items ? items.Cast<object>().ToList() : new List<object>();
            Rows = Source; // while IsRowVisible runs, a row handle is the list index
            Rows = Source.Where((row, listIndex) => IsRowVisible(listIndex)).ToList();
            if (selected.Count > 0) { selected.Clear(); OnSelectionChanged(); }
        }

        protected virtual bool IsRowVisible(int listIndex) => true;

        public void RefreshData() => ApplyFilter(false);
        public void BeginDataUpdate() { }
        public void EndDataUpdate() => RefreshData();

        public int VisibleRowCount => Rows.Count;
        public object GetRow(int rowHandle) => rowHandle >= 0 && rowHandle < Rows.Count ? Rows[rowHandle] : null;
        public object GetRowByListIndex(int listSourceRowIndex) => listSourceRowIndex >= 0 && listSourceRowIndex < Source.Count ? Source[listSourceRowIndex] : null;
        public int GetRowHandleByListIndex(int listIndex)
        {
            int handle = Rows.IndexOf(GetRowByListIndex(listIndex));
            return handle < 0 ? InvalidRowHandle : handle;
        }
        public int GetListIndexByRowHandle(int rowHandle) => Source.IndexOf(GetRow(rowHandle));
        public int GetRowHandleByVisibleIndex(int visibleIndex) => visibleIndex >= 0 && visibleIndex < Rows.Count ? visibleIndex : InvalidRowHandle;
        /// <summary>
        /// No row is a group row in this stub, so this is always false. DevExpress gives group rows
        /// negative handles and reports true for them.
        /// </summary>
        public bool IsGroupRowHandle(int rowHandle) => false;
        public bool IsGroupRowExpanded(int rowHandle) => false;
        public int GetChildRowCount(int rowHandle) => 0;
        public int GetChildRowHandle(int rowHandle, int childIndex) => InvalidRowHandle;
        public bool IsValidRowHandle(int rowHandle) => GetRow(rowHandle) != null;

        public IList SelectedItems => selected.OrderBy(h => h).Select(GetRow).ToList();
        public int[] GetSelectedRowHandles() => selected.OrderBy(h => h).ToArray();
        public bool IsRowSelected(int rowHandle) => selected.Contains(rowHandle);
        public void SelectItem(int rowHandle) { if (IsValidRowHandle(rowHandle) && selected.Add(rowHandle)) OnSelectionChanged(); }
        public void SelectAll() { for (int i = 0; i < Rows.Count; i++) selected.Add(i); OnSelectionChanged(); }
        public void UnselectAll() { selected.Clear(); OnSelectionChanged(); }
        public void BeginSelection() => selectionLocks++;
        public void EndSelection()
        {
            if (--selectionLocks == 0 && selectionChanged) OnSelectionChanged();
        }
        void OnSelectionChanged()
        {
            selectionChanged = selectionLocks > 0;
            if (!selectionChanged) SelectionChanged?.Invoke(this, new GridSelectionChangedEventArgs());
        }

    }

    public abstract class GridDataControlBase : DataControlBase { }

    public class GridColumnCollection : ObservableCollection<GridColumn> { }
    public class GridSummaryItemCollection : ObservableCollection<GridSummaryItem> { }

    /// <summary>What XAML puts directly inside a grid: views go to View, columns to Columns, bands to Bands.</summary>
    public class GridControlContent : Collection<object>
    {
        readonly GridControl owner;
        internal GridControlContent(GridControl owner) { this.owner = owner; }
        protected override void InsertItem(int index, object item)
        {
            if (item is DataViewBase view) owner.View = view;
            else if (item is GridColumn column) owner.Columns.Add(column);
            else if (item is GridControlBand band) owner.Bands.Add(band);
            base.InsertItem(index, item);
        }
    }

    [ContentProperty("Content")]
    public class GridControl : GridDataControlBase
    {
        public GridControl() { Content = new GridControlContent(this); }
        public GridControl(IDataControlOriginationElement originationElement) : this() { }
        public GridControlContent Content { get; }

        public static readonly DependencyProperty ViewProperty = DependencyProperty.Register("View", typeof(DataViewBase), typeof(GridControl),
            new PropertyMetadata(null, (d, e) => { if (e.NewValue is DataViewBase view) view.DataControl = (GridControl)d; }));
        public DataViewBase View { get => (DataViewBase)GetValue(ViewProperty); set => SetValue(ViewProperty, value); }

        public GridColumnCollection Columns { get; } = new GridColumnCollection();
        public ObservableCollection<GridControlBand> Bands { get; } = new ObservableCollection<GridControlBand>();
        public GridSummaryItemCollection TotalSummary { get; } = new GridSummaryItemCollection();
        public GridSummaryItemCollection GroupSummary { get; } = new GridSummaryItemCollection();
        public GridColumn CurrentColumn { get; set; }
        public bool AutoExpandAllGroups { get; set; }
        public bool AlwaysShowNewItemRow { get; set; }
        public bool ColumnAssistant { get; set; }
        public bool FetchColumnsFromItemSource { get; set; }
        public Style AlternateRowStyle { get; set; }

        public event RoutedEventHandler StartGrouping;
        public event RoutedEventHandler EndGrouping;
        public event RowFilterEventHandler CustomRowFilter;

        /// <summary>A row is shown unless a CustomRowFilter handler handles it and hides it.</summary>
        protected override bool IsRowVisible(int listIndex)
        {
            if (CustomRowFilter == null) return true;
            var e = new RowFilterEventArgs(listIndex);
            CustomRowFilter(this, e);
            return !e.Handled || e.Visible;
        }

        GridColumn Column(string fieldName) => Columns.FirstOrDefault(c => c.FieldName == fieldName);

        public object GetCellValue(int rowHandle, GridColumn column) => GetCellValue(rowHandle, column?.FieldName);
        public object GetCellValue(int rowHandle, string fieldName)
        {
            var (owner, property) = Field(GetRow(rowHandle), fieldName);
            return property?.GetValue(owner);
        }
        public object GetCellValueByListIndex(int listSourceRowIndex, string fieldName)
        {
            var (owner, property) = Field(GetRowByListIndex(listSourceRowIndex), fieldName);
            return property?.GetValue(owner);
        }
        /// <summary>
        /// The display text is plain Convert.ToString of the cell value, with neither the column's
        /// DisplayFormat nor its EditSettings applied. DevExpress formats it as the column's editor
        /// would.
        /// </summary>
        public string GetCellDisplayText(int rowHandle, GridColumn column) => Convert.ToString(GetCellValue(rowHandle, column));
        public string GetCellDisplayText(int rowHandle, string fieldName) => Convert.ToString(GetCellValue(rowHandle, fieldName));
        public void SetCellValue(int rowHandle, GridColumn column, object value) => SetCellValue(rowHandle, column?.FieldName, value);
        public void SetCellValue(int rowHandle, string fieldName, object value)
        {
            var (owner, property) = Field(GetRow(rowHandle), fieldName);
            if (property == null) return;
            var type = Nullable.GetUnderlyingType(property.PropertyType) ?? property.PropertyType;
            property.SetValue(owner, value == null || type.IsInstanceOfType(value) ? value : Convert.ChangeType(value, type));
        }
        /// <summary>
        /// Does nothing in this stub, while DevExpress updates the row's cells from its data.
        /// </summary>
        public void RefreshRow(int rowHandle) { }

        /// <summary>Writes the columns' layout (visibility, order, width) as XML.</summary>
        public void SaveLayoutToStream(Stream stream)
        {
            new XElement("Layout", Columns.Select(c => new XElement("Column",
                new XAttribute("FieldName", c.FieldName ?? ""), new XAttribute("Visible", c.Visible),
                new XAttribute("VisibleIndex", c.VisibleIndex), new XAttribute("Width", c.Width)))).Save(stream);
        }

        /// <summary>Applies a layout written by SaveLayoutToStream to the columns of the same FieldName.</summary>
        public void RestoreLayoutFromStream(Stream stream)
        {
            foreach (var e in XElement.Load(stream).Elements("Column"))
                if (Column((string)e.Attribute("FieldName")) is GridColumn c)
                {
                    c.Visible = (bool)e.Attribute("Visible");
                    c.VisibleIndex = (int)e.Attribute("VisibleIndex");
                    c.Width = (double)e.Attribute("Width");
                }
        }

        /// <summary>The object and property a field name (a property path such as "a.b") reaches from the row.</summary>
        internal static (object, System.Reflection.PropertyInfo) Field(object row, string fieldName)
        {
            if (row == null || string.IsNullOrEmpty(fieldName)) return (null, null);
            var names = fieldName.Split('.');
            for (int i = 0; i < names.Length - 1 && row != null; i++) row = row.GetType().GetProperty(names[i])?.GetValue(row);
            return (row, row?.GetType().GetProperty(names[^1]));
        }
    }

    [ContentProperty("Columns")]
    public class GridControlBand : FrameworkContentElement
    {
        public object Header { get; set; }
        public GridColumnCollection Columns { get; } = new GridColumnCollection();
    }

    public class GridSummaryItem : DependencyObject
    {
        public string FieldName { get; set; }
        public SummaryItemType SummaryType { get; set; }
        public string DisplayFormat { get; set; }
        public string FormatString { get; set; }
        public bool ShowInGroupColumnFooter { get; set; }
        public HorizontalAlignment Alignment { get; set; }
    }

    /// <summary>Lets XAML write a summary item inline, as {dxg:GridSummaryItem SummaryType=Sum}.</summary>
    public class GridSummaryItemExtension : MarkupExtension
    {
        public string FieldName { get; set; }
        public SummaryItemType SummaryType { get; set; }
        public string DisplayFormat { get; set; }
        public override object ProvideValue(IServiceProvider serviceProvider) =>
            new GridSummaryItem { FieldName = FieldName, SummaryType = SummaryType, DisplayFormat = DisplayFormat };
    }

    public class FormatCondition : DependencyObject
    {
        public string FieldName { get; set; }
        public string Expression { get; set; }
        public ConditionRule ValueRule { get; set; }
        public object Value1 { get; set; }
        public object Value2 { get; set; }
        public string PredefinedFormatName { get; set; }
    }

    public class BaseColumn : FrameworkContentElement
    {
        public static readonly DependencyProperty HeaderProperty = DependencyProperty.Register("Header", typeof(object), typeof(BaseColumn));
        public object Header { get => GetValue(HeaderProperty); set => SetValue(HeaderProperty, value); }
        public static readonly DependencyProperty VisibleProperty = DependencyProperty.Register("Visible", typeof(bool), typeof(BaseColumn), new PropertyMetadata(true));
        public bool Visible { get => (bool)GetValue(VisibleProperty); set => SetValue(VisibleProperty, value); }
        public int VisibleIndex { get; set; } = -1;
        public double Width { get; set; } = double.NaN;
        public double MinWidth { get; set; }
        public double MaxWidth { get; set; } = double.PositiveInfinity;
        public HorizontalAlignment HorizontalHeaderContentAlignment { get; set; }
        public bool AllowBestFit { get; set; } = true;
        public BestFitMode BestFitMode { get; set; }
        public bool ShowInColumnChooser { get; set; } = true;
    }

    public class ColumnBase : BaseColumn
    {
        public string FieldName { get; set; }
        public static readonly DependencyProperty ReadOnlyProperty = DependencyProperty.Register("ReadOnly", typeof(bool), typeof(ColumnBase));
        public bool ReadOnly { get => (bool)GetValue(ReadOnlyProperty); set => SetValue(ReadOnlyProperty, value); }
        public static readonly DependencyProperty AllowEditingProperty = DependencyProperty.Register("AllowEditing", typeof(DefaultBoolean), typeof(ColumnBase), new PropertyMetadata(DefaultBoolean.Default));
        public DefaultBoolean AllowEditing { get => (DefaultBoolean)GetValue(AllowEditingProperty); set => SetValue(AllowEditingProperty, value); }
        public BaseEditSettings EditSettings { get; set; }
        public BaseEditSettings ActualEditSettings => EditSettings ?? new TextEditSettings();
        public DataTemplate CellTemplate { get; set; }
        public FilterPopupMode FilterPopupMode { get; set; }
        public ColumnFilterMode ColumnFilterMode { get; set; }
        public bool AllowPrinting { get; set; } = true;
        public bool TabStop { get; set; } = true;
        public bool IsSmart { get; set; }
        public bool IsGrouped { get; set; }
        public ColumnSortOrder SortOrder { get; set; }
        public ColumnSortMode SortMode { get; set; }
        public UnboundColumnType UnboundType { get; set; }
        public string DisplayFormat { get; set; }
        public HorizontalAlignment HorizontalContentAlignment { get; set; }
        public GridSummaryItem SummaryItem { get; set; }
    }

    public class GridColumnBase : ColumnBase { }

    public class GridColumn : GridColumnBase
    {
        /// <summary>Where the cell value comes from (in place of FieldName).</summary>
        public BindingBase Binding { get; set; }
        public event GridCellValidationEventHandler Validate;
    }

    public class RowControl : Control { }
    public class GridRowContent : ContentControl { }
    public class LightweightCellEditor : Control { }
    public class SearchControlStyleSettings : BaseEditStyleSettings { }

    public class DataViewBase : Control
    {
        public static readonly DependencyProperty FocusedRowHandleProperty = DependencyProperty.Register("FocusedRowHandle", typeof(int), typeof(DataViewBase),
            new FrameworkPropertyMetadata(DataControlBase.InvalidRowHandle, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault,
                (d, e) => { var v = (DataViewBase)d; if (v.DataControl != null) v.DataControl.CurrentItem = v.DataControl.GetRow((int)e.NewValue); }));
        public int FocusedRowHandle { get => (int)GetValue(FocusedRowHandleProperty); set => SetValue(FocusedRowHandleProperty, value); }

        /// <summary>
        /// Changing SearchString only reloads the rows from ItemsSource, and the search text hides
        /// no row. DevExpress filters the grid by the search panel text.
        /// </summary>
        public static readonly DependencyProperty SearchStringProperty = DependencyProperty.Register("SearchString", typeof(string), typeof(DataViewBase),
            new FrameworkPropertyMetadata(null, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, (d, e) => ((DataViewBase)d).DataControl?.RefreshData()));
        public string SearchString { get => (string)GetValue(SearchStringProperty); set => SetValue(SearchStringProperty, value); }

        /// <summary>The grid that shows this view.</summary>
        public GridControl DataControl { get; internal set; }
        public SearchPanelParseMode SearchPanelParseMode { get; set; }
        public ShowSearchPanelMode ShowSearchPanelMode { get; set; }
        public bool ShowSearchPanelFindButton { get; set; }
        public SearchControl SearchControl { get; set; }
        public bool AllowEditing { get; set; } = true;
        public GridViewNavigationStyle NavigationStyle { get; set; }
        public EditorShowMode EditorShowMode { get; set; }
        public ClipboardCopyMode ClipboardCopyMode { get; set; }
        public bool AllowFilterEditor { get; set; } = true;
        public bool AllowColumnFiltering { get; set; } = true;
        public bool AllowSorting { get; set; } = true;
        public bool AllowColumnMoving { get; set; } = true;
        public bool AllowConditionalFormattingMenu { get; set; }
        public bool AllowColumnMRUFilterList { get; set; } = true;
        public bool EnableImmediatePosting { get; set; }
        public bool UseLightweightFilterBox { get; set; }
        public ShowFilterPanelMode ShowFilterPanelMode { get; set; }
        public bool ShowTotalSummary { get; set; }
        public bool IsTotalSummaryMenuEnabled { get; set; } = true;
        public object DetailHeaderContent { get; set; }
        public bool HasValidationError { get; internal set; }
        public bool IsFocusedRowModified { get; internal set; }
        public BaseEdit ActiveEditor { get; internal set; }

        /// <summary>
        /// Returns only whether HasValidationError is clear and closes or posts nothing. DevExpress
        /// validates the active editor, posts its value to the data source and closes it.
        /// </summary>
        public bool CommitEditing() => !HasValidationError;
        public bool IsRowSelected(int rowHandle) => DataControl?.IsRowSelected(rowHandle) ?? false;
        public void CancelRowEdit() => IsFocusedRowModified = false;
        /// <summary>
        /// ShowEditor and PostEditor do nothing here. DevExpress opens an editor in the focused
        /// cell and posts the edited value to the data source.
        /// </summary>
        public void ShowEditor(bool selectAll = false) { }
        public void CloseEditor() => ActiveEditor = null;
        public void PostEditor() { }
        public void MoveNextRow() { if (DataControl != null && FocusedRowHandle + 1 < DataControl.VisibleRowCount) FocusedRowHandle++; }
        /// <summary>
        /// With no cells to move between, this moves to the next row, while DevExpress moves focus
        /// to the next cell.
        /// </summary>
        public void MoveNextCell() => MoveNextRow();
    }

    public class GridDataViewBase : DataViewBase
    {
        public GridControl Grid => DataControl;

        /// <summary>Removes the row from the IList that ItemsSource holds.</summary>
        public void DeleteRow(int rowHandle)
        {
            var row = DataControl?.GetRow(rowHandle);
            if (row != null && DataControl.ItemsSource is IList list && !list.IsReadOnly && !list.IsFixedSize)
            {
                list.Remove(row);
                DataControl.RefreshData();
            }
        }
    }

    public class GridViewBase : GridDataViewBase
    {
        public SearchPanelPosition SearchPanelPosition { get; set; }
        public bool ShowGroupPanel { get; set; } = true;
        public bool AllowGrouping { get; set; } = true;
        public bool ShowGroupedColumns { get; set; }
        public bool ShowGroupFooters { get; set; }
        public GroupSummaryDisplayMode GroupSummaryDisplayMode { get; set; }
        public bool IsGroupSummaryMenuEnabled { get; set; } = true;
        public bool AllowFixedColumnMenu { get; set; }

        /// <summary>
        /// No code in this stub raises any of these events, because cells are never edited here.
        /// DevExpress raises them as cells are edited, rows are added and rows are posted.
        /// </summary>
        public event ShowingEditorEventHandler ShowingEditor;
        public event CellValueChangedEventHandler CellValueChanged;
        public event CellValueChangedEventHandler CellValueChanging;
        public event RowEventHandler RowUpdated;
        public event InitNewRowEventHandler InitNewRow;
        public event GridRowValidationEventHandler ValidateRow;
        public event InvalidRowExceptionEventHandler InvalidRowException;

        /// <summary>Adds a new object of the list's item type to the IList that ItemsSource holds, focuses it and raises InitNewRow.</summary>
        public void AddNewRow(bool showEditor = false)
        {
            if (DataControl?.ItemsSource is not IList list || list.IsReadOnly || list.IsFixedSize) return;
            var type = list.GetType().GetInterfaces().FirstOrDefault(i => i.IsGenericType && i.GetGenericTypeDefinition() == typeof(IList<>))?.GetGenericArguments()[0];
            if (type == null || type.GetConstructor(Type.EmptyTypes) == null) return;
            var row = Activator.CreateInstance(type);
            list.Add(row);
            DataControl.RefreshData();
            FocusedRowHandle = DataControl.Rows.IndexOf(row);
            InitNewRow?.Invoke(this, new InitNewRowEventArgs(this, FocusedRowHandle, row));
        }
    }

    public class TableView : GridViewBase
    {
        public TableView() { }
        public TableView(MasterNodeContainer masterRootNode, MasterRowsContainer masterRootDataItem, DataControlDetailDescriptor detailDescriptor) { }

        public bool AutoWidth { get; set; }
        public bool ShowCheckBoxSelectorColumn { get; set; }
        public bool ShowCheckBoxSelectorInGroupRow { get; set; }
        public bool ShowAutoFilterRow { get; set; }
        public bool ShowFixedTotalSummary { get; set; }
        public bool ShowUpdateRowButtons { get; set; }
        public NewItemRowPosition NewItemRowPosition { get; set; }
        public string AddNewRowText { get; set; }
        public bool AllowCellMerge { get; set; }
        public bool AllowEnterExpanding { get; set; }
        public bool AllowPerPixelScrolling { get; set; }
        public bool EnterMoveNextColumn { get; set; }
        public double FixedLineWidth { get; set; }
        public double RowMinHeight { get; set; }
        public TotalSummaryPosition TotalSummaryPosition { get; set; }
        public ScrollBarVisibility HorizontalScrollbarVisibility { get; set; }
        public ScrollBarVisibility VerticalScrollbarVisibility { get; set; }
        public ScrollBarVisibility ScrollBarVisibility { get; set; }
        public Style RowStyle { get; set; }
        public Style CellStyle { get; set; }
        public static readonly DependencyProperty DetailHeaderContentProperty = DependencyProperty.Register("DetailHeaderContent", typeof(object), typeof(TableView));
        public object DetailHeaderContent { get => GetValue(DetailHeaderContentProperty); set => SetValue(DetailHeaderContentProperty, value); }
        public ObservableCollection<FormatCondition> FormatConditions { get; } = new ObservableCollection<FormatCondition>();
        public GridSummaryItemCollection FixedTotalSummary { get; } = new GridSummaryItemCollection();
        public event CustomRowAppearanceEventHandler CustomRowAppearance;

        /// <summary>
        /// Every export method throws NotSupportedException, whereas DevExpress writes the grid's
        /// rows to the file or stream in the named format.
        /// </summary>
        static Exception NoExport() => new NotSupportedException("Grid export is not part of the DevExpress stand-in.");
        public void ExportToXls(string filePath) => throw NoExport();
        public void ExportToXls(Stream stream) => throw NoExport();
        public void ExportToXlsx(string filePath) => throw NoExport();
        public void ExportToXlsx(Stream stream) => throw NoExport();
        public void ExportToCsv(string filePath) => throw NoExport();
        public void ExportToCsv(Stream stream) => throw NoExport();
        public void ExportToPdf(string filePath) => throw NoExport();
        public void ExportToHtml(string filePath) => throw NoExport();
        public void ExportToText(string filePath) => throw NoExport();
    }
}

namespace DevExpress.Xpf.Grid.LookUp
{
    public class LookUpEdit : DevExpress.Xpf.Editors.LookUpEditBase
    {
        public bool AutoPopulateColumns { get; set; } = true;
        public DataTemplate PopupContentTemplate { get; set; }
    }

    public class LookUpEditSettings : DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    {
        public bool AutoPopulateColumns { get; set; } = true;
        public DataTemplate PopupContentTemplate { get; set; }
    }
}
