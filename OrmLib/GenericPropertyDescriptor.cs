/*
 * Describes one reflected property to component-model consumers. GetProperty copies the property's
 * attributes into a descriptor that keeps the declaring type and the value type. Every read, write
 * or read-only check looks the property up again by name on the declaring type.
 */
using System;
using System.Reflection;
using System.ComponentModel;
using System.Collections;

namespace OrmLib
{
internal class GenericPropertyDescriptor : PropertyDescriptor
{
    internal static GenericPropertyDescriptor GetProperty(PropertyInfo pi)
    {
        ArrayList attrs = new ArrayList();
        foreach(Object attr in pi.GetCustomAttributes(true))
        {
            // Only Attribute instances are kept, because the base constructor takes an Attribute
            // array.
            if (attr is Attribute)
            {
                attrs.Add(attr);
            }
        }
        return new GenericPropertyDescriptor(pi.DeclaringType, pi.PropertyType, pi.Name, (Attribute[])attrs.ToArray(typeof(Attribute)));
    }

    protected GenericPropertyDescriptor( Type componentType, Type propertyType, string name, Attribute[] attrs) : base(name, attrs)
    {
        this.componentType = componentType;
        this.propertyType = propertyType;
    }

    public override Type ComponentType
    {
        get { return componentType; }
    }

    /// <summary>
    /// The property counts as read-only if it is marked ReadOnly(true) or if reflection reports
    /// that it has no setter.
    /// </summary>
    public override bool IsReadOnly
    {
        // A property is read-only when it is marked [ReadOnly(true)] or has no setter.
        get { return Attributes.Matches(ReadOnlyAttribute.Yes) || !componentType.GetProperty(Name).CanWrite; }
    }

    public override Type PropertyType
    {
        get { return propertyType; }
    }

    /// <summary>
    /// Reset is not supported. This returns false, and ResetValue throws NotSupportedException if
    /// it is called anyway.
    /// </summary>
    public override bool CanResetValue( object component )
    {
        return false;
    }

    public override object GetValue( object component )
    {
        return componentType.GetProperty(Name).GetValue(component, null);
    }

    public override void ResetValue( object component )
    {
        throw new NotSupportedException();
    }

    public override void SetValue( object component, object value )
    {
        componentType.GetProperty(Name).SetValue(component, value, null);
    }

    /// <summary>
    /// Returns true for every component, whatever value the property holds.
    /// </summary>
    public override bool ShouldSerializeValue( object component )
    {
        return true;
    }
    private Type componentType;
    private Type propertyType;
}
}
