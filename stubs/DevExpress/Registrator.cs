// Stand-in for the DevExpress editor registry (DevExpress.XtraEditors.Registrator, .ViewInfo, .Drawing;
// DevExpress WinForms, not served). An editor finds the repository item type registered under its
// EditorTypeName and creates its Properties from it.
using System;
using System.Collections.Generic;
using System.Drawing;

namespace DevExpress.XtraEditors.Registrator
{
    /// <summary>
    /// Names the static method that registers a custom repository item (read by designers only).
    /// </summary>
    [AttributeUsage(AttributeTargets.Class)]
    public sealed class UserRepositoryItemAttribute : Attribute
    {
        /// <summary>
        /// Creates the attribute for the given register method name.
        /// </summary>
        public UserRepositoryItemAttribute(string registerMethodName)
        {
            RegisterMethodName = registerMethodName;
        }

        /// <summary>
        /// The name of the static register method.
        /// </summary>
        public string RegisterMethodName { get; }
    }

    /// <summary>
    /// The registry of editor types.
    /// </summary>
    public class EditorRegistrationInfo
    {
        /// <summary>
        /// The registry every editor looks in.
        /// </summary>
        public static EditorRegistrationInfo Default { get; } = new EditorRegistrationInfo();

        /// <summary>
        /// Registered editors. A name may be added more than once; the first entry wins.
        /// </summary>
        public List<EditorClassInfo> Editors { get; } = new List<EditorClassInfo>();

        internal EditorClassInfo Find(string name)
        {
            return Editors.Find(info => info.Name == name);
        }
    }

    /// <summary>
    /// Ties an editor type name to its editor and repository item types.
    /// </summary>
    public class EditorClassInfo
    {
        /// <summary>
        /// Creates the entry. The view info type, painter, design-time flag and image serve designers only.
        /// </summary>
        public EditorClassInfo(string name, Type editorType, Type repositoryType, Type viewInfoType,
                               Drawing.ButtonEditPainter painter, bool designTimeVisible, Image image)
        {
            Name = name;
            EditorType = editorType;
            RepositoryType = repositoryType;
        }

        /// <summary>
        /// The editor type name.
        /// </summary>
        public string Name { get; }

        /// <summary>
        /// The editor class.
        /// </summary>
        public Type EditorType { get; }

        /// <summary>
        /// The repository item class created as the editor's Properties.
        /// </summary>
        public Type RepositoryType { get; }
    }
}

namespace DevExpress.XtraEditors.ViewInfo
{
    /// <summary>
    /// View info type named in a registration; the stand-in's editors lay themselves out.
    /// </summary>
    public class PopupContainerEditViewInfo
    {
    }
}

namespace DevExpress.XtraEditors.Drawing
{
    /// <summary>
    /// Painter named in a registration; the stand-in's editors paint themselves.
    /// </summary>
    public class ButtonEditPainter
    {
    }
}
