// Stand-in for DevExpress WPF 23.2 (commercial, not served): layout control, docking and accordion
// (DevExpress.Xpf.LayoutControl, DevExpress.Xpf.Docking, DevExpress.Xpf.Accordion). Groups keep
// their items as WPF children; the dock manager keeps its panels in groups; nothing is drawn
// beyond what the WPF base classes draw.
using System;
using System.Collections.ObjectModel;
using System.Collections.Specialized;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Markup;

namespace DevExpress.Xpf.LayoutControl
{
    /// <summary>
    /// Plain WPF controls carry the layout, docking and accordion properties that markup sets, and
    /// most of those properties are only stored and read back without changing arrangement; docking
    /// groups keep their items as logical children, and the dock controller keeps at most one item
    /// marked active.
    /// </summary>
    public enum LayoutGroupView { Group, GroupBox, Tabs }
    public enum LayoutItemLabelPosition { Left, Top }
    public enum LayoutItemLabelsAlignment { Default, Local }
    public enum ScrollBars { None, Auto }

    /// <summary>A LayoutGroup.View given as an object: a group that expands and collapses.</summary>
    public class ExpandCollapseGroupView { }

    /// <summary>
    /// Items are arranged by a plain StackPanel, and View, Header, ShowBorder, ItemSpace, Padding
    /// and IsCollapsed are only stored, so tabs, group boxes, spacing and collapsing never appear,
    /// unlike DevExpress, where these settings change how the group lays out its items.
    /// </summary>
    public class LayoutGroup : StackPanel
    {
        public static readonly DependencyProperty IsCollapsedProperty = DependencyProperty.Register("IsCollapsed", typeof(bool), typeof(LayoutGroup),
            new FrameworkPropertyMetadata(false, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault));
        public bool IsCollapsed { get => (bool)GetValue(IsCollapsedProperty); set => SetValue(IsCollapsedProperty, value); }
        public static readonly DependencyProperty ContentProperty = DependencyProperty.Register("Content", typeof(object), typeof(LayoutGroup));
        public object Content { get => GetValue(ContentProperty); set => SetValue(ContentProperty, value); }
        public object Header { get; set; }
        /// <summary>A LayoutGroupView value, or a view object such as ExpandCollapseGroupView.</summary>
        public object View { get; set; } = LayoutGroupView.Group;
        public bool IsCollapsible { get; set; }
        public bool ShowBorder { get; set; } = true;
        public LayoutItemLabelsAlignment ItemLabelsAlignment { get; set; }
        public ScrollBarVisibility VerticalScrollBarVisibility { get; set; }
        public double ItemSpace { get; set; } = 4;
        public Thickness Padding { get; set; }
        public UIElementCollection Items => Children;

        public static readonly DependencyProperty AllowHorizontalSizingProperty = DependencyProperty.RegisterAttached("AllowHorizontalSizing", typeof(bool), typeof(LayoutGroup));
        public static bool GetAllowHorizontalSizing(DependencyObject d) => (bool)d.GetValue(AllowHorizontalSizingProperty);
        public static void SetAllowHorizontalSizing(DependencyObject d, bool value) => d.SetValue(AllowHorizontalSizingProperty, value);
        public static readonly DependencyProperty AllowVerticalSizingProperty = DependencyProperty.RegisterAttached("AllowVerticalSizing", typeof(bool), typeof(LayoutGroup));
        public static bool GetAllowVerticalSizing(DependencyObject d) => (bool)d.GetValue(AllowVerticalSizingProperty);
        public static void SetAllowVerticalSizing(DependencyObject d, bool value) => d.SetValue(AllowVerticalSizingProperty, value);
        public static readonly DependencyProperty ScrollBarsProperty = DependencyProperty.RegisterAttached("ScrollBars", typeof(ScrollBars), typeof(LayoutGroup));
        public static ScrollBars GetScrollBars(DependencyObject d) => (ScrollBars)d.GetValue(ScrollBarsProperty);
        public static void SetScrollBars(DependencyObject d, ScrollBars value) => d.SetValue(ScrollBarsProperty, value);
    }

    public class LayoutControl : LayoutGroup
    {
        public static new bool GetAllowHorizontalSizing(DependencyObject d) => LayoutGroup.GetAllowHorizontalSizing(d);
        public static new void SetAllowHorizontalSizing(DependencyObject d, bool value) => LayoutGroup.SetAllowHorizontalSizing(d, value);
        public static new bool GetAllowVerticalSizing(DependencyObject d) => LayoutGroup.GetAllowVerticalSizing(d);
        public static new void SetAllowVerticalSizing(DependencyObject d, bool value) => LayoutGroup.SetAllowVerticalSizing(d, value);
    }

    public class LayoutItem : ContentControl
    {
        public static readonly DependencyProperty LabelProperty = DependencyProperty.RegisterAttached("Label", typeof(object), typeof(LayoutItem));
        public object Label { get => GetValue(LabelProperty); set => SetValue(LabelProperty, value); }
        public static object GetLabel(DependencyObject d) => d.GetValue(LabelProperty);
        public static void SetLabel(DependencyObject d, object value) => d.SetValue(LabelProperty, value);
        public LayoutItemLabelPosition LabelPosition { get; set; }
        public bool IsReadOnly { get; set; }
        public Orientation Orientation { get; set; }
        public double ItemWidth { get; set; } = double.NaN;
    }

    public class LayoutItemPresenter : ContentControl { }
}

namespace DevExpress.Xpf.Docking
{
    public enum ClosingBehavior { Default, HideToClosedPanelsCollection, ImmediatelyRemove }
    public enum ClosePageButtonShowMode { Default, InAllTabPageHeaders, InActiveTabPageHeader, InActiveTabPageAndTabControlHeader, NoWhere }

    public class BaseLayoutItem : ContentControl
    {
        public object Caption { get; set; }
        public bool ShowCaption { get; set; } = true;
        public bool AllowClose { get; set; } = true;
        public bool AllowHide { get; set; } = true;
        public bool AllowMove { get; set; } = true;
        public bool AllowDock { get; set; } = true;
        public bool AllowResize { get; set; } = true;
        public bool AllowContextMenu { get; set; } = true;
        public bool AllowDockToMainDocumentGroup { get; set; } = true;
        public GridLength ItemWidth { get; set; } = new GridLength(1, GridUnitType.Star);
        public GridLength ItemHeight { get; set; } = new GridLength(1, GridUnitType.Star);
        public ClosingBehavior ClosingBehavior { get; set; }
        /// <summary>
        /// This is a plain property with no change notification, so bindings to it do not update
        /// when Activate changes it, unlike DevExpress, where IsActive is a dependency property.
        /// </summary>
        public bool IsActive { get; internal set; }
    }

    public class BaseLayoutItemCollection : ObservableCollection<BaseLayoutItem> { }

    /// <summary>Group of panels: its Items are its logical children.</summary>
    [ContentProperty("Items")]
    public class LayoutGroup : BaseLayoutItem
    {
        public LayoutGroup()
        {
            Items.CollectionChanged += (s, e) =>
            {
                if (e.OldItems != null) foreach (var item in e.OldItems) RemoveLogicalChild(item);
                if (e.NewItems != null) foreach (var item in e.NewItems) AddLogicalChild(item);
            };
        }
        public BaseLayoutItemCollection Items { get; } = new BaseLayoutItemCollection();
        public Orientation Orientation { get; set; }
    }

    public class DocumentGroup : LayoutGroup
    {
        public ClosePageButtonShowMode ClosePageButtonShowMode { get; set; }
        public int SelectedTabIndex { get; set; }
    }

    public class LayoutPanel : BaseLayoutItem { }
    public class DocumentPanel : LayoutPanel { }
    public class ToolWindowHostPanel : ContentControl { }

    public interface IDockController
    {
        void Activate(BaseLayoutItem item);
        bool RemovePanel(LayoutPanel panel);
    }

    /// <summary>Activates panels and removes them from their groups.</summary>
    public class DockController : IDockController
    {
        internal DockController(DockLayoutManager manager) { Container = manager; }
        public DockLayoutManager Container { get; }

        public void Activate(BaseLayoutItem item)
        {
            if (Container.ActiveDockItem != null) Container.ActiveDockItem.IsActive = false;
            Container.ActiveDockItem = item;
            if (item == null) return;
            item.IsActive = true;
            if (item.Parent is DocumentGroup group) group.SelectedTabIndex = group.Items.IndexOf(item);
        }

        public bool RemovePanel(LayoutPanel panel)
        {
            if (panel?.Parent is not LayoutGroup group) return false;
            if (Container.ActiveDockItem == panel) Container.ActiveDockItem = null;
            return group.Items.Remove(panel);
        }
    }

    [ContentProperty("LayoutRoot")]
    public class DockLayoutManager : Control
    {
        LayoutGroup layoutRoot;
        public DockLayoutManager() { DockController = new DockController(this); }
        public DockController DockController { get; }
        public BaseLayoutItem ActiveDockItem { get; internal set; }
        public LayoutGroup LayoutRoot
        {
            get => layoutRoot;
            set
            {
                if (layoutRoot != null) RemoveLogicalChild(layoutRoot);
                layoutRoot = value;
                if (value != null) AddLogicalChild(value);
            }
        }
        public void Activate(BaseLayoutItem item) => DockController.Activate(item);
    }

    public static class LayoutItemsHelper
    {
        /// <summary>The dock manager that holds the item, through its parent groups.</summary>
        public static DockLayoutManager GetDockLayoutManager(DependencyObject item)
        {
            for (var d = item; d != null; d = LogicalTreeHelper.GetParent(d))
                if (d is DockLayoutManager manager) return manager;
            return null;
        }
    }
}

namespace DevExpress.Xpf.Accordion
{
    public delegate void AccordionCustomItemFilterEventHandler(object sender, AccordionCustomItemFilterEventArgs e);

    public class AccordionCustomItemFilterEventArgs : EventArgs
    {
        public AccordionCustomItemFilterEventArgs(object item, string searchText) { Item = item; SearchText = searchText; }
        public object Item { get; }
        public string SearchText { get; }
        public bool? Accepted { get; set; }
    }

    /// <summary>Menu entry: a click expands or collapses its items, or runs Command with CommandParameter when it has none.</summary>
    public class AccordionItem : HeaderedItemsControl
    {
        public bool IsExpanded { get; set; }
        public ICommand Command { get; set; }
        public object CommandParameter { get; set; }

        protected override void OnMouseLeftButtonUp(MouseButtonEventArgs e)
        {
            base.OnMouseLeftButtonUp(e);
            if (e.Handled) return;
            e.Handled = true;
            PerformClick();
        }

        public void PerformClick()
        {
            if (HasItems) IsExpanded = !IsExpanded;
            else if (Command?.CanExecute(CommandParameter) == true) Command.Execute(CommandParameter);
        }
    }

    public class AccordionControl : ItemsControl
    {
        public bool ShowSearchControl { get; set; }
        /// <summary>
        /// Nothing raises this event, and ShowSearchControl shows no search box, unlike DevExpress,
        /// where the search box filters the items and raises this event for them.
        /// </summary>
        public event AccordionCustomItemFilterEventHandler CustomItemFilter;
    }
}
