// Stand-in for DevExpress WPF 23.2 (commercial, not served): DevExpress.Xpf.Core and the small
// helper namespaces (Mvvm, Utils, DXBinding, Data, Drawing.Printing, XtraEditors.DXErrorProvider).
// Plain WPF classes: windows are Windows, message boxes are WPF message boxes, no theming.
using System;
using System.Collections.ObjectModel;
using System.Collections.Specialized;
using System.Globalization;
using System.Reflection;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Input;
using System.Windows.Markup;
using System.Windows.Media;

namespace DevExpress.Xpf.Core
{
    public class DXWindow : Window { }

    public class ThemedWindowResourceDictionary : ResourceDictionary { }

    public static class DXMessageBox
    {
        public static MessageBoxResult Show(string text) => MessageBox.Show(text);
        public static MessageBoxResult Show(string text, string caption) => MessageBox.Show(text, caption);
        public static MessageBoxResult Show(string text, string caption, MessageBoxButton button) => MessageBox.Show(text, caption, button);
        public static MessageBoxResult Show(string text, string caption, MessageBoxButton button, MessageBoxImage icon) => MessageBox.Show(text, caption, button, icon);
    }

    public enum SplashScreenClosingMode { Default, OnParentClosed, ManualOnly }

    /// <summary>One splash window at a time: a new T (in a plain window unless T is one); SetState hands the state to its DataContext.</summary>
    public static class DXSplashScreen
    {
        static Window window;
        public static bool IsActive => window != null;

        public static void Show<T>(WindowStartupLocation startupLocation = WindowStartupLocation.CenterScreen, Window owner = null,
            SplashScreenClosingMode closingMode = SplashScreenClosingMode.Default) where T : new()
        {
            Close();
            object splash = new T();
            window = splash as Window ?? new Window { Content = splash, WindowStyle = WindowStyle.None, SizeToContent = SizeToContent.WidthAndHeight,
                ResizeMode = ResizeMode.NoResize, ShowInTaskbar = false, Topmost = true };
            window.WindowStartupLocation = startupLocation;
            window.Owner = owner;
            // The splash window runs on the calling thread in this stub, unlike DevExpress, which
            // shows it on a thread of its own. Here it repaints only while the caller's dispatcher
            // is free.
            window.Show();
        }

        public static void SetState(object state)
        {
            if (window == null) return;
            if (window.Content is FrameworkElement content) content.DataContext = state; else window.DataContext = state;
        }

        public static void Close()
        {
            window?.Close();
            window = null;
        }
    }

    public static class ApplicationThemeHelper
    {
        /// <summary>
        /// Setting the name only stores the string in this stub, and UpdateApplicationThemeName
        /// does nothing. In DevExpress, setting ApplicationThemeName applies the named theme to the
        /// application's windows.
        /// </summary>
        public static string ApplicationThemeName { get; set; }
        public static void UpdateApplicationThemeName() { }
    }

    public class DXTabControl : TabControl { }
    public class DXTabItem : TabItem { }

    /// <summary>Column of check boxes that select grid rows.</summary>
    public class SelectorColumn : DevExpress.Xpf.Grid.GridColumn { }

    /// <summary>Collection that raises one Reset after BeginUpdate/EndUpdate instead of one event per change.</summary>
    public class ObservableCollectionCore<T> : ObservableCollection<T>
    {
        int updates;
        bool changed;
        public void BeginUpdate() => updates++;
        public void EndUpdate()
        {
            if (--updates == 0 && changed)
            {
                changed = false;
                base.OnCollectionChanged(new NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Reset));
            }
        }
        protected override void OnCollectionChanged(NotifyCollectionChangedEventArgs e)
        {
            if (updates > 0) changed = true; else base.OnCollectionChanged(e);
        }
    }

    public class Locker
    {
        int count;
        public bool IsLocked => count > 0;
        public void Lock() => count++;
        public void Unlock() { if (count > 0) count--; }
        public void DoLockedAction(Action action)
        {
            Lock();
            try { action(); } finally { Unlock(); }
        }
    }

    /// <summary>Image from the DevExpress image gallery: the gallery is not part of the stand-in, so no image.</summary>
    public class DXImageExtension : MarkupExtension
    {
        public string Image { get; set; }
        public override object ProvideValue(IServiceProvider serviceProvider) => null;
    }

    public class BooleanToVisibilityConverter : MarkupExtension, IValueConverter
    {
        public bool Invisible { get; set; }
        public bool Collapsed { get; set; } = true;
        public override object ProvideValue(IServiceProvider serviceProvider) => this;
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            bool visible = value is bool b && b;
            if (Invisible) visible = !visible;
            return visible ? Visibility.Visible : (Collapsed ? Visibility.Collapsed : Visibility.Hidden);
        }
        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
            => (value is Visibility v && v == Visibility.Visible) != Invisible;
    }
}

namespace DevExpress.Xpf.Core.Native
{
    public static class LayoutHelper
    {
        public static T FindParentObject<T>(DependencyObject child) where T : class
        {
            for (var d = child; d != null; d = d is Visual || d is System.Windows.Media.Media3D.Visual3D ? VisualTreeHelper.GetParent(d) : LogicalTreeHelper.GetParent(d))
                if (d is T t) return t;
            return null;
        }

        public static FrameworkElement FindElementByType(FrameworkElement root, Type type, Func<FrameworkElement, bool> predicate = null)
        {
            if (root == null) return null;
            if (type.IsInstanceOfType(root) && (predicate == null || predicate(root))) return root;
            for (int i = 0; i < VisualTreeHelper.GetChildrenCount(root); i++)
                if (FindElementByType(VisualTreeHelper.GetChild(root, i) as FrameworkElement, type, predicate) is FrameworkElement found) return found;
            return null;
        }
    }
}

namespace DevExpress.Xpf.DXBinding
{
    /// <summary>Command that calls the method named MethodParameter on the source (Path of ElementName, or the DataContext).</summary>
    public class DXCommandExtension : MarkupExtension
    {
        public string ElementName { get; set; }
        public string Path { get; set; }
        public object CommandParameter { get; set; }
        public string MethodParameter { get; set; }
        public override object ProvideValue(IServiceProvider serviceProvider)
        {
            var target = (serviceProvider?.GetService(typeof(IProvideValueTarget)) as IProvideValueTarget)?.TargetObject as DependencyObject;
            return new DevExpress.Mvvm.DelegateCommand<object>(p =>
            {
                object source = target is FrameworkElement fe ? fe.DataContext : null;
                if (ElementName != null && target is FrameworkElement fe2 && fe2.FindName(ElementName) is object element)
                    source = Path == null ? element : element.GetType().GetProperty(Path)?.GetValue(element);
                source?.GetType().GetMethod(MethodParameter)?.Invoke(source, new[] { p ?? CommandParameter });
            });
        }
    }
}

namespace DevExpress.Mvvm
{
    public class DelegateCommand<T> : ICommand
    {
        readonly Action<T> execute;
        readonly Func<T, bool> canExecute;
        public DelegateCommand(Action<T> executeMethod, Func<T, bool> canExecuteMethod = null) { execute = executeMethod; canExecute = canExecuteMethod; }
        public event EventHandler CanExecuteChanged { add => CommandManager.RequerySuggested += value; remove => CommandManager.RequerySuggested -= value; }
        public bool CanExecute(object parameter) => canExecute == null || canExecute((T)parameter);
        public void Execute(object parameter) => execute((T)parameter);
    }
}

namespace DevExpress.Mvvm.UI.Interactivity
{
    public class Behavior : DependencyObject
    {
        public DependencyObject AssociatedObject { get; private set; }
        internal void Attach(DependencyObject obj) { AssociatedObject = obj; OnAttached(); }
        internal void Detach() { OnDetaching(); AssociatedObject = null; }
        protected virtual void OnAttached() { }
        protected virtual void OnDetaching() { }
    }

    public class Behavior<T> : Behavior where T : DependencyObject
    {
        public new T AssociatedObject => (T)base.AssociatedObject;
    }

    public class BehaviorCollection : ObservableCollection<Behavior>
    {
        internal DependencyObject Owner;
        protected override void InsertItem(int index, Behavior item) { base.InsertItem(index, item); item.Attach(Owner); }
        protected override void RemoveItem(int index) { this[index].Detach(); base.RemoveItem(index); }
    }
}

namespace DevExpress.Mvvm.UI
{
    using DevExpress.Mvvm.UI.Interactivity;

    public static class Interaction
    {
        static readonly DependencyProperty BehaviorsProperty =
            DependencyProperty.RegisterAttached("BehaviorsInternal", typeof(BehaviorCollection), typeof(Interaction));
        public static BehaviorCollection GetBehaviors(DependencyObject obj)
        {
            if (obj.GetValue(BehaviorsProperty) is not BehaviorCollection behaviors)
                obj.SetValue(BehaviorsProperty, behaviors = new BehaviorCollection { Owner = obj });
            return behaviors;
        }
    }

    public enum ScrollBarMode { Standard, TouchOverlap }

    public static class ScrollBarExtensions
    {
        public static readonly DependencyProperty ScrollBarModeProperty =
            DependencyProperty.RegisterAttached("ScrollBarMode", typeof(ScrollBarMode), typeof(ScrollBarExtensions));
        public static ScrollBarMode GetScrollBarMode(DependencyObject d) => (ScrollBarMode)d.GetValue(ScrollBarModeProperty);
        public static void SetScrollBarMode(DependencyObject d, ScrollBarMode value) => d.SetValue(ScrollBarModeProperty, value);
    }
}

namespace DevExpress.Utils
{
    public enum DefaultBoolean { True, False, Default }

    public static class DeserializationSettings
    {
        static readonly System.Collections.Generic.HashSet<Assembly> trusted = new();
        /// <summary>
        /// Nothing in this stub reads the set, so registering an assembly has no effect, unlike
        /// DevExpress, where trusted assemblies are allowed during deserialization.
        /// </summary>
        public static void RegisterTrustedAssembly(Assembly assembly) => trusted.Add(assembly);
    }
}

namespace DevExpress.Xpf.Data
{
    public class RowHandle
    {
        public RowHandle(int value) { Value = value; }
        public int Value { get; }
    }
}

namespace DevExpress.Drawing.Printing
{
    public enum DXPaperKind { Custom = 0, Letter = 1, A4 = 9 }
}

namespace DevExpress.XtraEditors.DXErrorProvider
{
    public enum ErrorType { None, Default, Information, Warning, Critical, User1 }
}
