/*
 * Shared base for Outlook item wrappers exposed through IFileable. It holds the organisation id,
 * table name and recurrence flag, and collects the mapped rows in OlItems. It also keeps a
 * per-instance map from query keys to response factories, which subclasses fill and clear through
 * their query lifecycle. SMTP and domain lookups are memoised per instance, so a wrapper that
 * meets the same address several times resolves it through the factory-backed extension only once.
 */
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using System.Windows.Media;
using Microsoft.Office.Interop.Outlook;
using braraVio.Outlook.Synchronisation.API.Interfaces.Gateways.Capabilities;
using braraVio.Outlook.Synchronisation.API.Interfaces.Services.Factories;
using braraVio.Outlook.Synchronisation.Common.Helpers.Extensions;
using braraVio.Outlook.Synchronisation.Common.Helpers.Extensions.System;
using Application = Microsoft.Office.Interop.Outlook.Application;

namespace braraVio.Outlook.Synchronisation.Gateways.Capabilities;

internal abstract class BaseFileable : IFileable
{
    protected readonly IInstanceFactory Factory;

    protected BaseFileable(IInstanceFactory factory)
    {
        Factory = factory ?? throw new ArgumentNullException(nameof(factory));
    }

    public virtual string OrgId { get; set; }
    public virtual string OrgTableName { get; set; }
    public virtual bool IsRecurring { get; set; }

    public virtual string FileType => null;

    /// <summary>
    /// Each entry is one mapped item row. The list is created once per instance and, being
    /// get-only, is never replaced.
    /// </summary>
    public virtual List<object[]> OlItems { get; } = [];

    /// <summary>
    /// Resolves SMTP address once and caches it.
    /// </summary>
    protected virtual async Task<string> GetCachedSmtpAsync(string address, Application app)
    {
        // Blank or null input short-circuits to an empty string without touching the cache or
        // Outlook.
        if (string.IsNullOrWhiteSpace(address))
            return string.Empty;

        var key = address.Trim();
        if (SmtpCache.TryGetValue(key, out var cached))
            return cached;

        var resolved = await address.ToSmtpAddressAsync(app, Factory);
        SmtpCache[address] = resolved;
        return resolved;
    }

    protected virtual async Task<string> GetCachedDomainAsync(string address, Application app)
    {
        if (string.IsNullOrWhiteSpace(address))
            return string.Empty;

        var key = address.Trim();
        if (DomainCache.TryGetValue(key, out var cached))
            return cached;

        var smtp = await GetCachedSmtpAsync(address, app);
        var domainPart = smtp.Split('@');
        var domain = domainPart.Length > 1
            ? domainPart.Last().Split('.').FirstOrDefault() ?? string.Empty
            : string.Empty;

        DomainCache[address] = domain;
        return domain;
    }

    /// <summary>
    /// Maps lowercase query keys to factories that produce the answer. Subclasses populate it
    /// before querying and clear it afterwards.
    /// </summary>
    protected readonly ConcurrentDictionary<string, Func<Task<object>>> Responses = new();
    /// <summary>
    /// Per-instance caches from an address to its resolved SMTP address and to its domain label,
    /// filled by the two methods above.
    /// </summary>
    protected readonly ConcurrentDictionary<string, string> SmtpCache = new();
    protected readonly ConcurrentDictionary<string, string> DomainCache = new();

    public abstract string DataType { get; }
    public abstract ImageSource Image { get; }
    public abstract string Text { get; }
    public abstract Task BeginQuery(object importType);
    public abstract void EndQuery();
    public abstract Task<object> Query(string key);
    public abstract Task<object> Query(string key, int index);
    public abstract bool RespondsTo(string key);
    public abstract Task RetrieveOlItems(string[,] fieldMappings, CancellationToken token);
    public abstract Folder GetCurrentFolder();
}
