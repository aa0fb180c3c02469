// Stand-in for DevExpress.XtraEditors.Controls (DevExpress WinForms, not served): the enums, editor buttons
// and EditValueChanging arguments used by the editors.
using System.ComponentModel;

namespace DevExpress.XtraEditors.Controls
{
    /// <summary>
    /// How the text box of a button editor takes input.
    /// </summary>
    public enum TextEditStyles
    {
        /// <summary>The user can type.</summary>
        Standard,
        /// <summary>The text is read-only; the editor is used through its button.</summary>
        DisableTextEditor
    }

    /// <summary>
    /// Predefined editor button kinds.
    /// </summary>
    public enum ButtonPredefines
    {
        /// <summary>A drop-down arrow.</summary>
        Combo
    }

    /// <summary>
    /// How a check editor draws and behaves.
    /// </summary>
    public enum CheckStyles
    {
        /// <summary>A check box.</summary>
        Standard,
        /// <summary>A radio button: checking it unchecks the others of its radio group.</summary>
        Radio
    }

    /// <summary>
    /// A button of a button editor. The stand-in's editors draw their own buttons.
    /// </summary>
    public class EditorButton
    {
        /// <summary>
        /// Creates a default button.
        /// </summary>
        public EditorButton()
        {
        }

        /// <summary>
        /// Creates a predefined button.
        /// </summary>
        public EditorButton(ButtonPredefines kind)
        {
            Kind = kind;
        }

        /// <summary>
        /// The predefined kind.
        /// </summary>
        public ButtonPredefines Kind { get; }
    }

    /// <summary>
    /// Handles EditValueChanging.
    /// </summary>
    public delegate void ChangingEventHandler(object sender, ChangingEventArgs e);

    /// <summary>
    /// Raised before an editor's value changes; Cancel keeps the old value.
    /// </summary>
    public class ChangingEventArgs : CancelEventArgs
    {
        /// <summary>
        /// Creates the arguments for the value about to be taken.
        /// </summary>
        public ChangingEventArgs(object newValue)
        {
            NewValue = newValue;
        }

        /// <summary>
        /// The value about to be taken.
        /// </summary>
        public object NewValue { get; }
    }
}
