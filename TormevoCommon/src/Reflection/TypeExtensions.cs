using System;
using System.Linq;

namespace Tormevo.Common.Reflection
{
    public static class TypeExtensions
    {
        /// <summary>
        /// The type's name as code writes it, e.g. "List&lt;String&gt;" rather than "List`1", for
        /// log text.
        /// </summary>
        public static string GetTypeName(this Type type)
        {
            if (!type.IsGenericType) return type.Name;

            var tick = type.Name.IndexOf('`');
            var name = tick < 0 ? type.Name : type.Name.Substring(0, tick);
            return $"{name}<{string.Join(", ", type.GetGenericArguments().Select(GetTypeName))}>";
        }
    }
}
