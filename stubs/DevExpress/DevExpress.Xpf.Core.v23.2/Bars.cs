// Stand-in for DevExpress WPF 23.2 (commercial, not served): bar items, bar manager and ribbon
// (DevExpress.Xpf.Bars, DevExpress.Xpf.Ribbon, DevExpress.Xpf.Office.UI). Items and links are plain
// elements in collections; nothing draws them.
using System.Collections.ObjectModel;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Markup;
using System.Windows.Media;

namespace DevExpress.Xpf.Bars
{
    public interface IBarItem { }

    public delegate void ItemClickEventHandler(object sender, ItemClickEventArgs e);

    public class ItemClickEventArgs : RoutedEventArgs
    {
        public ItemClickEventArgs(BarItem item) { Item = item; }
        public BarItem Item { get; }
    }

    public class BarItem : FrameworkContentElement, IBarItem
    {
        public static readonly DependencyProperty ContentProperty = DependencyProperty.Register("Content", typeof(object), typeof(BarItem));
        public object Content { get => GetValue(ContentProperty); set => SetValue(ContentProperty, value); }
        public static readonly DependencyProperty IsVisibleProperty = DependencyProperty.Register("IsVisible", typeof(bool), typeof(BarItem), new PropertyMetadata(true));
        public bool IsVisible { get => (bool)GetValue(IsVisibleProperty); set => SetValue(IsVisibleProperty, value); }
        public object Hint { get; set; }
        public ImageSource Glyph { get; set; }
        public ImageSource LargeGlyph { get; set; }
        /// <summary>
        /// Nothing in this stub raises ItemClick, unlike DevExpress, where clicking a link of the
        /// item raises it.
        /// </summary>
        public event ItemClickEventHandler ItemClick;
    }

    public class BarButtonItem : BarItem
    {
        public event RoutedEventHandler Click;
    }

    public class BarCheckItem : BarButtonItem
    {
        public static readonly DependencyProperty IsCheckedProperty = DependencyProperty.Register("IsChecked", typeof(bool?), typeof(BarCheckItem),
            new PropertyMetadata(false, (d, e) => ((BarCheckItem)d).CheckedChanged?.Invoke(d, new ItemClickEventArgs((BarItem)d))));
        public bool? IsChecked { get => (bool?)GetValue(IsCheckedProperty); set => SetValue(IsCheckedProperty, value); }
        /// <summary>Raised whenever IsChecked changes, by a click or from code.</summary>
        public event ItemClickEventHandler CheckedChanged;
    }

    [ContentProperty("ItemLinks")]
    public class BarSubItem : BarItem
    {
        public BarItemLinkCollection ItemLinks { get; } = new BarItemLinkCollection();
    }

    public class BarEditItem : BarItem
    {
        public static readonly DependencyProperty EditValueProperty = DependencyProperty.Register("EditValue", typeof(object), typeof(BarEditItem));
        public object EditValue { get => GetValue(EditValueProperty); set => SetValue(EditValueProperty, value); }
        public DevExpress.Xpf.Editors.Settings.BaseEditSettings EditSettings { get; set; }
        public double EditWidth { get; set; }
    }

    public class BarSplitButtonItem : BarButtonItem { }
    public class BarListItem : BarItem { }
    public class BarStaticItem : BarItem { }

    public class BarItemLinkBase : FrameworkContentElement { }
    public class BarItemLink : BarItemLinkBase
    {
        /// <summary>
        /// BarItemName is only stored in this stub and never matched against BarManager.Items,
        /// unlike DevExpress, where the link resolves to the item of that name.
        /// </summary>
        public string BarItemName { get; set; }
    }
    public class BarButtonItemLink : BarItemLink { }
    public class BarCheckItemLink : BarButtonItemLink { }
    public class BarSubItemLink : BarItemLink { }
    public class BarEditItemLink : BarItemLink { }
    public class BarSplitButtonItemLink : BarButtonItemLink { }
    public class BarListItemLink : BarItemLink { }
    public class BarStaticItemLink : BarItemLink { }

    public class BarItemCollection : ObservableCollection<BarItem> { }
    public class BarItemLinkCollection : ObservableCollection<BarItemLinkBase> { }

    [ContentProperty("ItemLinks")]
    public class Bar : FrameworkContentElement
    {
        public string Caption { get; set; }
        public bool Visible { get; set; } = true;
        public BarItemLinkCollection ItemLinks { get; } = new BarItemLinkCollection();
    }

    /// <summary>Holds the bar items (links name them) and the bars around its content.</summary>
    public class BarManager : ContentControl
    {
        public BarItemCollection Items { get; } = new BarItemCollection();
        public ObservableCollection<Bar> Bars { get; } = new ObservableCollection<Bar>();
    }

    /// <summary>
    /// This dictionary is empty in this stub, unlike DevExpress, where it loads the bar manager's
    /// theme resources.
    /// </summary>
    public class ThemedBarManagerResourceDictionary : ResourceDictionary { }
}

namespace DevExpress.Xpf.Ribbon
{
    using DevExpress.Xpf.Bars;

    public enum ToolBarShowMode { Default, ShowAbove, ShowBelow, ShowOnRibbonCaptionArea, Hide }

    [ContentProperty("Categories")]
    public class RibbonControl : Control
    {
        public RibbonPageCategoryCollection Categories { get; } = new RibbonPageCategoryCollection();
        /// <summary>Same collection as Categories.</summary>
        public RibbonPageCategoryCollection Items => Categories;
        public ToolBarShowMode ToolBarShowMode { get; set; }
    }

    public class RibbonPageCategoryCollection : ObservableCollection<RibbonPageCategoryBase> { }

    [ContentProperty("Pages")]
    public class RibbonPageCategoryBase : FrameworkContentElement
    {
        public ObservableCollection<RibbonPage> Pages { get; } = new ObservableCollection<RibbonPage>();
    }

    public class RibbonDefaultPageCategory : RibbonPageCategoryBase { }

    [ContentProperty("Groups")]
    public class RibbonPage : FrameworkContentElement
    {
        public object Caption { get; set; }
        public bool IsVisible { get; set; } = true;
        public ObservableCollection<RibbonPageGroup> Groups { get; } = new ObservableCollection<RibbonPageGroup>();
    }

    [ContentProperty("Items")]
    public class RibbonPageGroup : FrameworkContentElement
    {
        public object Caption { get; set; }
        public BarItemLinkCollection ItemLinks { get; } = new BarItemLinkCollection();
        public ObservableCollection<IBarItem> Items { get; } = new ObservableCollection<IBarItem>();
    }

    [ContentProperty("ItemLinks")]
    public class BarButtonGroup : BarItem
    {
        public BarItemLinkCollection ItemLinks { get; } = new BarItemLinkCollection();
    }

    public class BarButtonGroupLink : BarItemLink { }
    public class RibbonGalleryBarItemLink : BarItemLink { }
}

namespace DevExpress.Xpf.Office.UI
{
    public class BarButtonColorEditItem : DevExpress.Xpf.Bars.BarEditItem { }
    public class BarSplitButtonColorEditItem : DevExpress.Xpf.Bars.BarSplitButtonItem { }
}
