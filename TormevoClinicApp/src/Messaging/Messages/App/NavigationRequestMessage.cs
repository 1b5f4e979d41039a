/*
 * Carries a navigation request through the messenger: a target view, the sending source, an
 * external-link flag and a string dictionary of extra data. The extension methods fill that
 * dictionary fluently, overwriting existing keys, and read it back. Id and Context use the fixed
 * keys "id" and "context". Readers return an empty string or default(T) when a key is missing.
 */
using System;
using System.Collections.Generic;
using Tormevo.Clinic.App.Navigation;

namespace Tormevo.Clinic.App.Messaging.Messages.App
{
    public class NavigationRequestMessage
    {
        public NavigationRequestMessage()
        {
        }

        /// <summary>
        /// When omitted, the source is null and the navigation is treated as not coming from an
        /// external link.
        /// </summary>
        public NavigationRequestMessage(ApplicationView target, string source = null, bool isFromExternalLink = false)
        {
            Target = target;
            IsFromExternalLink = isFromExternalLink;
            Source = source;
        }

        /// <summary>
        /// Generated per instance, so two requests with the same target and data still have
        /// different identifiers.
        /// </summary>
        public Guid Identifier { get; } = Guid.NewGuid();
        
        public ApplicationView Target { get; set; }

        // this property is to indicate the application view/controller that sends the message
        public string Source { get; set; }

        // this property is to indicate if this navigation was from the hyperlink seup on the terms and conditions or the trials FAQ etc
        public bool IsFromExternalLink { get; set; }

        public Dictionary<string, string> Data { get; } = new Dictionary<string, string>();
    }

    public static class NavigationRequestMessageExtensions
    {
        public static NavigationRequestMessage WithId(this NavigationRequestMessage message, string id)
        {
            // Add-or-overwrite avoids the duplicate-key exception that Add would throw, so the
            // last WithId call wins; returning the message allows chaining.
            if (!message.Data.ContainsKey("id")) message.Data.Add("id", id);
            else message.Data["id"] = id;

            return message;
        }

        public static NavigationRequestMessage WithId(this NavigationRequestMessage message, int id)
        {
            // Stored as text, e.g. 42 becomes "42", which Id<int>() converts back to 42.
            return message.WithId(id.ToString());
        }

        public static NavigationRequestMessage WithContext(this NavigationRequestMessage message, string context)
        {
            if (!message.Data.ContainsKey("context")) message.Data.Add("context", context);
            else message.Data["context"] = context;

            return message;
        }

        public static NavigationRequestMessage WithData(this NavigationRequestMessage message, string key, string value)
        {
            if (!message.Data.ContainsKey(key)) message.Data.Add(key, value);
            else message.Data[key] = value;

            return message;
        }

        public static string Context(this NavigationRequestMessage message)
        {
            return message.Data.ContainsKey("context") ? message.Data["context"] : string.Empty;
        }

        public static string Id(this NavigationRequestMessage message)
        {
            return message.Data.ContainsKey("id") ? message.Data["id"] : string.Empty;
        }

        public static T Data<T>(this NavigationRequestMessage message, string key)
        {
            if (message.Data.ContainsKey(key) && message.Data[key] is string data)
            {
                // Nullable types are unwrapped because Convert.ChangeType cannot target
                // Nullable<T>. For example, Data<int?>("page") with "3" converts to int 3, and a
                // missing key gives null. Text that does not parse, such as "x" read as int,
                // throws FormatException.
                var t = Nullable.GetUnderlyingType(typeof(T)) ?? typeof(T);
                return (T)Convert.ChangeType(data, t);
            }

            return default(T);
        }

        public static T Id<T>(this NavigationRequestMessage message)
        {
            if (message.Data.ContainsKey("id") && message.Data["id"] is string id)
            {
                var t = Nullable.GetUnderlyingType(typeof(T)) ?? typeof(T);
                return (T) Convert.ChangeType(id, t);
            }

            return default(T);
        }
    }
}
