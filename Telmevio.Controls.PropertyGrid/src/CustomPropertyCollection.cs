using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing.Design;

namespace Telmevio.Controls.Telmevio.Controls
{
    /// <summary>
    /// The rows of a <see cref="PropertyGridEx"/>. The grid shows this collection as its object:
    /// every visible <see cref="CustomProperty"/> becomes one property, in insertion order.
    /// </summary>
    public class CustomPropertyCollection : CollectionBase, ICustomTypeDescriptor
    {
        #region list

        /// <summary>
        /// Gets or sets the row at <paramref name="index"/>.
        /// </summary>
        public CustomProperty this[int index]
        {
            get { return (CustomProperty)List[index]; }
            set { List[index] = value; }
        }

        /// <summary>
        /// Adds a row and returns its index.
        /// </summary>
        public int Add(CustomProperty item)
        {
            return List.Add(item);
        }

        /// <summary>
        /// Adds a visible row without description and returns its index.
        /// </summary>
        public int Add(string name, object value, bool isReadOnly, string category)
        {
            return Add(new CustomProperty(name, value, isReadOnly, category, null, true));
        }

        /// <summary>
        /// Adds a visible row and returns its index. With <paramref name="refreshAll"/> the grid
        /// re-reads every row after this one changed, since such a change may reshape the others.
        /// </summary>
        public int Add(string name, object value, bool isReadOnly, string category, string description, bool refreshAll)
        {
            return Add(new CustomProperty(name, value, isReadOnly, category, description, true) { RefreshAll = refreshAll });
        }

        /// <summary>
        /// Returns the index of the row <paramref name="name"/> in <paramref name="category"/>, or -1.
        /// </summary>
        public int IndexOf(string category, string name)
        {
            for (int i = 0; i < Count; i++)
                if (this[i].Category == category && this[i].Name == name)
                    return i;

            return -1;
        }

        /// <summary>
        /// Returns the distinct categories in the order of their first row.
        /// </summary>
        public List<string> GetCategories()
        {
            List<string> categories = new List<string>();

            foreach (CustomProperty item in List)
                if (!categories.Contains(item.Category))
                    categories.Add(item.Category);

            return categories;
        }

        /// <summary>
        /// Returns the rows of <paramref name="category"/> keyed by their name.
        /// </summary>
        public Dictionary<string, CustomProperty> GetPropertiesByCategory(string category)
        {
            Dictionary<string, CustomProperty> properties = new Dictionary<string, CustomProperty>();

            foreach (CustomProperty item in List)
                if (item.Category == category)
                    properties[item.Name] = item;

            return properties;
        }

        /// <summary>
        /// Removes every row of <paramref name="category"/>.
        /// </summary>
        public void RemoveByCategory(string category)
        {
            for (int i = Count - 1; i >= 0; i--)
                if (this[i].Category == category)
                    RemoveAt(i);
        }

        #endregion list

        #region ICustomTypeDescriptor

        /// <summary>
        /// One descriptor per visible row. Descriptor names are made unique, because several
        /// categories hold rows of the same name; the grid labels rows with the display name.
        /// </summary>
        PropertyDescriptorCollection ICustomTypeDescriptor.GetProperties(Attribute[] attributes)
        {
            List<PropertyDescriptor> descriptors = new List<PropertyDescriptor>();

            for (int i = 0; i < Count; i++)
                if (this[i].Visible)
                    descriptors.Add(new CustomPropertyDescriptor(this[i], i));

            return new PropertyDescriptorCollection(descriptors.ToArray());
        }

        PropertyDescriptorCollection ICustomTypeDescriptor.GetProperties()
        {
            return ((ICustomTypeDescriptor)this).GetProperties(null);
        }

        AttributeCollection ICustomTypeDescriptor.GetAttributes()
        {
            return TypeDescriptor.GetAttributes(this, true);
        }

        string ICustomTypeDescriptor.GetClassName()
        {
            return TypeDescriptor.GetClassName(this, true);
        }

        string ICustomTypeDescriptor.GetComponentName()
        {
            return TypeDescriptor.GetComponentName(this, true);
        }

        TypeConverter ICustomTypeDescriptor.GetConverter()
        {
            return TypeDescriptor.GetConverter(this, true);
        }

        EventDescriptor ICustomTypeDescriptor.GetDefaultEvent()
        {
            return null;
        }

        PropertyDescriptor ICustomTypeDescriptor.GetDefaultProperty()
        {
            return null;
        }

        object ICustomTypeDescriptor.GetEditor(Type editorBaseType)
        {
            return TypeDescriptor.GetEditor(this, editorBaseType, true);
        }

        EventDescriptorCollection ICustomTypeDescriptor.GetEvents(Attribute[] attributes)
        {
            return EventDescriptorCollection.Empty;
        }

        EventDescriptorCollection ICustomTypeDescriptor.GetEvents()
        {
            return EventDescriptorCollection.Empty;
        }

        object ICustomTypeDescriptor.GetPropertyOwner(PropertyDescriptor pd)
        {
            return this;
        }

        #endregion ICustomTypeDescriptor

        #region descriptor

        /// <summary>
        /// Reads and writes a <see cref="CustomProperty"/>'s value for the grid.
        /// </summary>
        private class CustomPropertyDescriptor : PropertyDescriptor
        {
            private readonly CustomProperty _property;

            public CustomPropertyDescriptor(CustomProperty property, int index)
                : base(property.Category + "\u0001" + property.Name + "\u0001" + index, GetAttributes(property))
            {
                _property = property;
            }

            private static Attribute[] GetAttributes(CustomProperty property)
            {
                List<Attribute> attributes = new List<Attribute>
                                             {
                                                 new CategoryAttribute(property.Category),
                                                 new DescriptionAttribute(property.Description),
                                                 new DisplayNameAttribute(property.Name)
                                             };

                if (property.RefreshAll)
                    attributes.Add(RefreshPropertiesAttribute.All);

                return attributes.ToArray();
            }

            public override Type ComponentType
            {
                get { return typeof(CustomPropertyCollection); }
            }

            public override bool IsReadOnly
            {
                get { return _property.IsReadOnly; }
            }

            public override Type PropertyType
            {
                get { return _property.Value == null ? typeof(string) : _property.Value.GetType(); }
            }

            public override object GetEditor(Type editorBaseType)
            {
                if (_property.CustomEditor != null && editorBaseType == typeof(UITypeEditor))
                    return _property.CustomEditor;

                return base.GetEditor(editorBaseType);
            }

            public override bool CanResetValue(object component)
            {
                return false;
            }

            public override object GetValue(object component)
            {
                return _property.Value;
            }

            public override void SetValue(object component, object value)
            {
                _property.Value = value;
                OnValueChanged(component, EventArgs.Empty);
            }

            public override void ResetValue(object component)
            {
            }

            public override bool ShouldSerializeValue(object component)
            {
                return false;
            }
        }

        #endregion descriptor
    }
}
