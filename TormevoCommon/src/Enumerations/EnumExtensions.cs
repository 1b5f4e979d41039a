using System;
using System.Reflection;

namespace Tormevo.Common.Enumerations
{
    public static class EnumExtensions
    {
        /// <summary>
        /// The value of the TAttribute on this enum member, or null when the member has none.
        /// </summary>
        public static string GetAttributeValue<TAttribute>(this Enum value) where TAttribute : StringValueAttribute
        {
            var member = value.GetType().GetField(value.ToString());
            return member?.GetCustomAttribute<TAttribute>(false)?.Value;
        }
    }
}
