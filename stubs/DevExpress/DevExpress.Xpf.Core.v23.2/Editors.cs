// Stand-in for DevExpress WPF 23.2 (commercial, not served): data editors and their settings
// (DevExpress.Xpf.Editors, .Settings, .Validation). Editors are plain WPF Controls holding an
// EditValue; text editors keep Text and EditValue in step. No templates, masks or popups are drawn.
using System;
using System.Collections;
using System.Collections.ObjectModel;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Input;
using System.Windows.Markup;
using DevExpress.Xpf.Editors.Settings;
using DevExpress.Xpf.Editors.Validation;
using DevExpress.Xpf.Editors.Validation.Native;
using DevExpress.XtraEditors.DXErrorProvider;

namespace DevExpress.Xpf.Editors
{
    public enum MaskType { None, Simple, Regular, RegEx, Numeric, DateTime, DateTimeAdvancingCaret, TimeSpan }
    public enum EditValuePostMode { Immediate, Delayed }
    public enum NullValueButtonPlacement { None, EditBox, Popup }
    public enum GlyphKind { None, Custom, User, Apply, Cancel, Clear, DropDown, Edit, Search, Plus, Minus, Refresh }
    public enum SearchPanelParseMode { Mixed, Exact, And, Or }

    public delegate void EditValueChangedEventHandler(object sender, EditValueChangedEventArgs e);
    public delegate void ValidationEventHandler(object sender, ValidationEventArgs e);

    public class EditValueChangedEventArgs : RoutedEventArgs
    {
        public EditValueChangedEventArgs(object oldValue, object newValue) { OldValue = oldValue; NewValue = newValue; }
        public object OldValue { get; }
        public object NewValue { get; }
    }

    public class ValidationEventArgs : RoutedEventArgs
    {
        public ValidationEventArgs(object value, UpdateEditorSource updateSource) { Value = value; UpdateSource = updateSource; }
        public object Value { get; }
        public UpdateEditorSource UpdateSource { get; }
        public bool IsValid { get; set; } = true;
        public object ErrorContent { get; set; }
        public ErrorType ErrorType { get; set; } = ErrorType.Default;
        public void SetError(object errorContent, ErrorType errorType = ErrorType.Critical)
        {
            IsValid = false; ErrorContent = errorContent; ErrorType = errorType;
        }
    }

    public class BaseEdit : Control
    {
        public static readonly DependencyProperty EditValueProperty = DependencyProperty.Register("EditValue", typeof(object), typeof(BaseEdit),
            new FrameworkPropertyMetadata(null, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, (d, e) => ((BaseEdit)d).OnEditValueChanged(e.OldValue, e.NewValue)));
        public object EditValue { get => GetValue(EditValueProperty); set => SetValue(EditValueProperty, value); }
        public event EditValueChangedEventHandler EditValueChanged;
        public event ValidationEventHandler Validate;

        protected virtual void OnEditValueChanged(object oldValue, object newValue)
        {
            EditValueChanged?.Invoke(this, new EditValueChangedEventArgs(oldValue, newValue));
        }

        /// <summary>Raises Validate for the current value (also when the editor loses focus, and on typing when
        /// ValidateOnTextInput); the result is kept in HasValidationError and ValidationError.</summary>
        public bool DoValidate() => DoValidate(UpdateEditorSource.DoValidate);
        protected bool DoValidate(UpdateEditorSource source)
        {
            var e = new ValidationEventArgs(EditValue, source);
            Validate?.Invoke(this, e);
            HasValidationError = !e.IsValid;
            ValidationError = e.IsValid ? null : e.ErrorContent;
            return e.IsValid;
        }

        protected override void OnLostKeyboardFocus(KeyboardFocusChangedEventArgs e)
        {
            base.OnLostKeyboardFocus(e);
            if (!IsKeyboardFocusWithin) DoValidate(UpdateEditorSource.LostFocus);
        }

        public bool HasValidationError { get; private set; }
        public object ValidationError { get; private set; }
        public bool ValidateOnTextInput { get; set; }
        public InvalidValueBehavior InvalidValueBehavior { get; set; }
        public static readonly DependencyProperty IsReadOnlyProperty = DependencyProperty.Register("IsReadOnly", typeof(bool), typeof(BaseEdit));
        public bool IsReadOnly { get => (bool)GetValue(IsReadOnlyProperty); set => SetValue(IsReadOnlyProperty, value); }
        public bool IsPrintingMode { get; set; }
        public IValueConverter DisplayTextConverter { get; set; }
        public IValueConverter EditValueConverter { get; set; }
        public string DisplayFormatString { get; set; }
        public object NullText { get; set; }
        public bool ShowNullTextForEmptyValue { get; set; }
        public EditValuePostMode EditValuePostMode { get; set; }
        public int EditValuePostDelay { get; set; }
        public bool AllowNullInput { get; set; } = true;
        public object Header { get; set; }
        /// <summary>
        /// DisplayText is only the converter's output or Convert.ToString of EditValue, and
        /// DisplayFormatString is never applied. DevExpress, by contrast, formats the shown text
        /// with DisplayFormatString.
        /// </summary>
        public virtual string DisplayText => DisplayTextConverter != null
            ? DisplayTextConverter.Convert(EditValue, typeof(string), null, System.Globalization.CultureInfo.CurrentCulture)?.ToString()
            : Convert.ToString(EditValue);
    }

    /// <summary>Editor with text: Text follows EditValue and EditValue follows Text.</summary>
    public class TextEditBase : BaseEdit
    {
        bool syncing;
        public static readonly DependencyProperty TextProperty = DependencyProperty.Register("Text", typeof(string), typeof(TextEditBase),
            new FrameworkPropertyMetadata(null, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, (d, e) => ((TextEditBase)d).OnTextChanged((string)e.NewValue)));
        public string Text { get => (string)GetValue(TextProperty); set => SetValue(TextProperty, value); }
        public int MaxLength { get; set; }
        public CharacterCasing CharacterCasing { get; set; }
        public TextAlignment TextAlignment { get; set; }
        public TextWrapping TextWrapping { get; set; }
        public bool AcceptsReturn { get; set; }
        public bool AcceptsTab { get; set; }
        public string EditText => Text;

        /// <summary>
        /// EditValue takes each new Text at once, whatever EditValuePostMode and EditValuePostDelay
        /// hold. In Delayed mode, DevExpress posts the value only after the delay.
        /// </summary>
        void OnTextChanged(string text)
        {
            if (syncing) return;
            syncing = true;
            try { EditValue = text; } finally { syncing = false; }
            if (ValidateOnTextInput) DoValidate(UpdateEditorSource.TextInput);
        }

        protected override void OnEditValueChanged(object oldValue, object newValue)
        {
            if (!syncing)
            {
                syncing = true;
                try { Text = DisplayText; } finally { syncing = false; }
            }
            base.OnEditValueChanged(oldValue, newValue);
        }

        /// <summary>
        /// Does nothing in this stub, while DevExpress selects all of the editor's text.
        /// </summary>
        public void SelectAll() { }
    }

    public class TextEdit : TextEditBase
    {
        public MaskType MaskType { get; set; }
        public string Mask { get; set; }
        public bool MaskUseAsDisplayFormat { get; set; }
        public NullValueButtonPlacement NullValueButtonPlacement { get; set; }
        public bool AllowDefaultButton { get; set; } = true;
        public ButtonInfoCollection Buttons { get; } = new ButtonInfoCollection();
    }

    public class PasswordBoxEdit : TextEditBase { }

    public class ButtonInfoCollection : ObservableCollection<ButtonInfoBase> { }

    public class ButtonInfoBase : FrameworkContentElement
    {
        public double Width { get; set; } = double.NaN;
        public HorizontalAlignment HorizontalContentAlignment { get; set; }
    }

    public class ButtonInfo : ButtonInfoBase
    {
        public static readonly DependencyProperty CommandProperty = DependencyProperty.Register("Command", typeof(ICommand), typeof(ButtonInfo));
        public ICommand Command { get => (ICommand)GetValue(CommandProperty); set => SetValue(CommandProperty, value); }
        public static readonly DependencyProperty CommandParameterProperty = DependencyProperty.Register("CommandParameter", typeof(object), typeof(ButtonInfo));
        public object CommandParameter { get => GetValue(CommandParameterProperty); set => SetValue(CommandParameterProperty, value); }
        public static readonly DependencyProperty CommandTargetProperty = DependencyProperty.Register("CommandTarget", typeof(IInputElement), typeof(ButtonInfo));
        public IInputElement CommandTarget { get => (IInputElement)GetValue(CommandTargetProperty); set => SetValue(CommandTargetProperty, value); }
        public object Content { get; set; }
        public GlyphKind GlyphKind { get; set; }
        public bool IsDefaultButton { get; set; }
        public event RoutedEventHandler Click;
    }

    public class SearchButton : ButtonInfo { }
    public class ClearButton : ButtonInfo { }

    [ContentProperty("Buttons")]
    public class ButtonEdit : TextEdit
    {
        public bool IsTextEditable { get; set; } = true;
        public event RoutedEventHandler DefaultButtonClick;
    }

    public class PopupBaseEdit : ButtonEdit
    {
        public bool IsPopupOpen { get; set; }
        public double PopupWidth { get; set; } = double.NaN;
        public bool ImmediatePopup { get; set; }
    }

    public class DateEdit : PopupBaseEdit { }
    public class MemoEdit : PopupBaseEdit { }

    public class BaseEditStyleSettings : DependencyObject { }
    public class CheckedComboBoxStyleSettings : BaseEditStyleSettings { }

    /// <summary>List editor: EditValue is the ValueMember of the selected item of ItemsSource.</summary>
    public class LookUpEditBase : PopupBaseEdit
    {
        public static readonly DependencyProperty ItemsSourceProperty = DependencyProperty.Register("ItemsSource", typeof(object), typeof(LookUpEditBase));
        public object ItemsSource { get => GetValue(ItemsSourceProperty); set => SetValue(ItemsSourceProperty, value); }
        public string DisplayMember { get; set; }
        public string ValueMember { get; set; }
        public string SelectedItemValuePath { get; set; }
        public bool AutoComplete { get; set; }
        public bool IncrementalFiltering { get; set; }
        public bool ShowCustomItems { get; set; }
        public string SeparatorString { get; set; }
        public bool AllowLiveDataShaping { get; set; }
        public BaseEditStyleSettings StyleSettings { get; set; }

        /// <summary>The DisplayMember of the item whose ValueMember is EditValue.</summary>
        public override string DisplayText
        {
            get
            {
                if (DisplayTextConverter == null && ItemsSource is IEnumerable items)
                    foreach (var item in items)
                        if (Equals(Member(item, ValueMember), EditValue)) return Convert.ToString(Member(item, DisplayMember));
                return base.DisplayText;
            }
        }

        static object Member(object item, string name) =>
            string.IsNullOrEmpty(name) ? item : item?.GetType().GetProperty(name)?.GetValue(item);
    }

    public class ComboBoxEdit : LookUpEditBase { }

    [ContentProperty("Content")]
    public class CheckEdit : BaseEdit
    {
        public object Content { get; set; }
        public bool? IsChecked { get => EditValue as bool?; set => EditValue = value; }
    }

    public class SearchControl : Control { }

    /// <summary>Binding of a column or layout item to Path.</summary>
    public class EditorBindingExtension : MarkupExtension
    {
        public string Path { get; set; }
        public object Source { get; set; }
        public override object ProvideValue(IServiceProvider serviceProvider) => new Binding(Path) { Mode = BindingMode.TwoWay };
    }
}

namespace DevExpress.Xpf.Editors.Settings
{
    using DevExpress.Xpf.Editors;

    public class BaseEditSettings : DependencyObject
    {
        public string DisplayFormat { get; set; }
        public bool AllowNullInput { get; set; } = true;
        public HorizontalAlignment HorizontalContentAlignment { get; set; }
        /// <summary>
        /// This stub ignores applyFormatting and DisplayFormat and returns plain Convert.ToString
        /// of the value. DevExpress applies the settings' display format when applyFormatting is
        /// true.
        /// </summary>
        public string GetDisplayText(object editValue, bool applyFormatting) => Convert.ToString(editValue);
    }

    public class TextEditSettings : BaseEditSettings
    {
        public CharacterCasing CharacterCasing { get; set; }
        public int MaxLength { get; set; }
        public MaskType MaskType { get; set; }
        public string Mask { get; set; }
        public TextWrapping TextWrapping { get; set; }
    }

    [ContentProperty("Buttons")]
    public class ButtonEditSettings : TextEditSettings
    {
        public ButtonInfoCollection Buttons { get; } = new ButtonInfoCollection();
        public bool AllowDefaultButton { get; set; } = true;
        public bool IsTextEditable { get; set; } = true;
        public event RoutedEventHandler DefaultButtonClick;
    }

    public class ComboBoxEditSettings : ButtonEditSettings
    {
        public static readonly DependencyProperty ItemsSourceProperty = DependencyProperty.Register("ItemsSource", typeof(object), typeof(ComboBoxEditSettings));
        public object ItemsSource { get => GetValue(ItemsSourceProperty); set => SetValue(ItemsSourceProperty, value); }
        public string DisplayMember { get; set; }
        public string ValueMember { get; set; }
        public bool AutoComplete { get; set; }
        public BaseEditStyleSettings StyleSettings { get; set; }
    }

    public class DateEditSettings : ButtonEditSettings { }
    public class SpinEditSettings : ButtonEditSettings { }

    public class HyperlinkEditSettings : TextEditSettings
    {
        public ICommand NavigateCommand { get; set; }
        public DataTemplate DisplayTemplate { get; set; }
    }
}

namespace DevExpress.Xpf.Editors.Validation
{
    public enum InvalidValueBehavior { WaitForValidValue, AllowLeaveEditor }
}

namespace DevExpress.Xpf.Editors.Validation.Native
{
    public enum UpdateEditorSource { DoValidate, TextInput, LostFocus, EnterKey, ValueChanging, DontValidate }
}
