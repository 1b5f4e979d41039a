using System;

namespace Tormevo.Common.Enumerations
{
    /// <summary>
    /// Gives an enum member a string, read back with <see cref="EnumExtensions.GetAttributeValue{TAttribute}"/>.
    /// </summary>
    [AttributeUsage(AttributeTargets.Field)]
    public class StringValueAttribute : Attribute
    {
        public StringValueAttribute(string value)
        {
            Value = value;
        }

        public string Value { get; }
    }
}
