using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Web;
using braraVio.Web.ComponentModel;

namespace braraVio.Common.Extensions
{
    /// <summary>
    /// The extensions that the site's controllers call in braraVio.Common.Extensions (only the
    /// site calls them, so they stand here).
    /// </summary>
    public static class GuidExtensions
    {
        public static bool IsEmptyGuid(this Guid value) => value == Guid.Empty;

        /// <summary>
        /// The oid that the clients send for "no record" (BraraVioWebController.EmptyRequestKey).
        /// </summary>
        public static Guid EmptyRequest(this Guid value) => new Guid(BraraVioWebController.EmptyRequestKey);
    }

    public static class StringExtensions
    {
        /// <summary>
        /// The string without any occurrence of value.
        /// </summary>
        public static string Remove(this string self, string value) => self.Replace(value, string.Empty);
    }

    public static class TypeExtensions
    {
        /// <summary>
        /// The public instance properties of the type and, for an interface, of the interfaces it
        /// extends (which Type.GetProperties leaves out).
        /// </summary>
        public static IEnumerable<PropertyInfo> GetPropertiesHierarchy(this Type type) =>
            type.IsInterface
                ? new[] { type }.Concat(type.GetInterfaces()).SelectMany(t => t.GetProperties(BindingFlags.Public | BindingFlags.Instance))
                : type.GetProperties(BindingFlags.Public | BindingFlags.Instance);
    }

    public static class HttpRequestExtensions
    {
        /// <summary>
        /// The query string's arguments by name (case-insensitive).
        /// </summary>
        public static IDictionary<string, string> QueryDictionary(this HttpRequestBase request)
        {
            var query = request.QueryString;
            return query.AllKeys.Where(k => k != null).ToDictionary(k => k, k => query[k], StringComparer.OrdinalIgnoreCase);
        }

        /// <summary>
        /// Whether the browser carries the marker of its detected capabilities (the braraVioAgentCaps cookie).
        /// </summary>
        public static bool IsKnownDevice(this HttpRequestBase request) =>
            !string.IsNullOrEmpty(request.Cookies[BraraVioWebTags.braraVioAgentCaps.ToString()]?.Value);

        /// <summary>
        /// Whether the request's device capabilities (found by AccountController.GetDeviceCaps) tell of a touch screen.
        /// </summary>
        public static bool IsTouch(this HttpRequestBase request) =>
            (request.RequestContext.HttpContext.Items[BraraVioWebTags.braraVioAgentCaps] as IOrgDataDeviceCaps)?.IsTouch == true;
    }
}
