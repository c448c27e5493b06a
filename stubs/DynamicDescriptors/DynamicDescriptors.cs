// Stand-in for the DynamicDescriptors library: a type descriptor whose properties are the entries of a dictionary, for a PropertyGrid; called members only.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;

namespace DynamicDescriptors
{
    public static class DynamicDescriptor
    {
        /// <summary>
        /// One property per entry of values, of the type given under the same name in types. The
        /// grid's edits are written back into values.
        /// </summary>
        public static DynamicTypeDescriptor CreateFromDictionary(IDictionary<string, object> values, IDictionary<string, Type> types)
        {
            return new DynamicTypeDescriptor(values, types);
        }
    }

    public class DynamicTypeDescriptor : CustomTypeDescriptor
    {
        private readonly List<DynamicPropertyDescriptor> m_properties = new List<DynamicPropertyDescriptor>();

        public DynamicTypeDescriptor(IDictionary<string, object> values, IDictionary<string, Type> types)
        {
            foreach (string name in values.Keys) m_properties.Add(new DynamicPropertyDescriptor(values, name, types[name]));
        }

        public DynamicPropertyDescriptor GetDynamicProperty(string name)
        {
            return m_properties.First(p => p.Name == name);
        }

        public override PropertyDescriptorCollection GetProperties()
        {
            return new PropertyDescriptorCollection(m_properties.ToArray());
        }

        public override PropertyDescriptorCollection GetProperties(Attribute[] attributes)
        {
            return GetProperties();
        }

        public override object GetPropertyOwner(PropertyDescriptor pd)
        {
            return this;
        }
    }

    public class DynamicPropertyDescriptor : PropertyDescriptor
    {
        private readonly IDictionary<string, object> m_values;
        private readonly Type m_type;
        private string m_category;
        private string m_displayName;
        private string m_description;
        private bool m_readOnly;

        public DynamicPropertyDescriptor(IDictionary<string, object> values, string name, Type type) : base(name, null)
        {
            m_values = values;
            m_type = type;
        }

        public void SetCategory(string category) { m_category = category; }
        public void SetDisplayName(string displayName) { m_displayName = displayName; }
        public void SetDescription(string description) { m_description = description; }
        public void SetReadOnly(bool readOnly) { m_readOnly = readOnly; }

        public override string Category { get { return m_category ?? base.Category; } }
        public override string DisplayName { get { return m_displayName ?? Name; } }
        public override string Description { get { return m_description ?? ""; } }
        public override bool IsReadOnly { get { return m_readOnly; } }
        public override Type ComponentType { get { return typeof(DynamicTypeDescriptor); } }
        public override Type PropertyType { get { return m_type; } }

        public override object GetValue(object component) { return m_values[Name]; }

        public override void SetValue(object component, object value)
        {
            m_values[Name] = value;
            OnValueChanged(component, EventArgs.Empty);
        }

        public override bool CanResetValue(object component) { return false; }
        public override void ResetValue(object component) { }
        public override bool ShouldSerializeValue(object component) { return false; }
    }
}
