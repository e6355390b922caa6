using System;

using Autofac;

using log4net;

using braraVio.Common.Cache;
using braraVio.Common.ComponentModel;
using braraVio.Common.Diagnostics;
using braraVio.Common.Interop;
using braraVio.Core.Interop.Contracts;
using braraVio.Core.Parser.Contracts;
using braraVio.Interop.DbServer;
using braraVio.Metadata.Contracts;
using braraVio.Security.Contracts;

namespace braraVio.Core.Interop
{
  /// <summary>
  /// Represents an intance of <see cref="braraVio.Interop.DbServer.Parser"/> that has been wrapped in a new object that
  /// is specific for usage with the Autofac library.
  /// </summary>
  public sealed class ParserProxy : ILegacyParser
  {
    /// <summary>
    /// Initializes an instance of the <see cref="ParserProxy"/> class.
    /// </summary>
    /// <param name="parser">The legacy <see cref="Parser"/> object being wrapped.</param>
    /// <exception cref="ArgumentNullException"><paramref name="parser"/> is <b>null</b>.</exception>
    public ParserProxy(braraVio.Interop.DbServer.Parser parser, ILifetimeScope scope)
    {
      // Only the parser is checked here; a null scope is accepted and replaced later by a child
      // scope of the current container the first time Scope is read.
      Guard.ArgumentNotNull(parser, nameof(Parser));

      _parser = parser;
      _scope  = scope;

      // Runs after both fields are set because it resolves through Scope, which may need to create
      // the child scope on this call.
      RegisterWithCache();
    }

    /// <inheritdoc />
    public ICoreFunctions CoreFunctions => LocalCache.Get<ICoreFunctions>(CacheKey);

    /// <inheritdoc />
    public int CheckExpression([NotNull] string expression, out int errorNumber)
    {
      return _parser.CheckExpression(expression, out errorNumber);
    }

    /// <inheritdoc />
    public IParserRequest CreateRequest([NotNull] string expression, [NotNull] CreateRequestOption options = CreateRequestOption.None)
    {
      try
      {
        var request = _parser.CreateRequest(expression, (OrgDbCreateRequestEnum)options);
        // The raw COM request is passed as the first constructor argument, so the resolved
        // IParserRequest wraps this request rather than a fresh one.
        return Scope.Resolve<IParserRequest>(new PositionalParameter(0, request));
      }
      catch (Exception e)
      {
        // The failure is logged and then rethrown unchanged, so callers still see the original
        // exception and stack trace.
        _logger.Error(e);
        throw;
      }
    }

    #region IDisposable Implementation

    /// <summary>
    /// Releases the resources used to represent the current instance.
    /// </summary>
    public void Dispose()
    {
      Dispose(true);
    }

    /// <summary>
    /// Releases the resources used to service the current instance.
    /// </summary>
    /// <param name="disposing">Boolean value indicating if this method was called from the <see cref="IDisposable.Dispose"/> method.</param>
    internal void Dispose(bool disposing)
    {
      // Don't dispose more than necessary
      if (_isDisposed) return;

      _logger.Debug("Disposing this instance");

      if (disposing)
      {
        // The COM object is released only on the explicit dispose path, and the field is cleared
        // so later calls cannot reach a released object.
        _parser?.ReleaseIfComObject();
        _parser = null;
      }

      _isDisposed = true;
    }

    #endregion


    private static readonly ILog _logger = typeof(ParserProxy).Logger();

    /// <summary>
    /// Gets the value used to locate this instance in an <see cref="IBraraVioCache"/>.
    /// </summary>
    public static Guid CacheKey = Guid.Parse("CC117376-8B08-4329-B5C8-A988E0EE2C3D");

    /// <summary>
    /// Resolved on every access rather than stored, so it always comes from whichever scope Scope
    /// currently returns.
    /// </summary>
    private IBraraVioCache LocalCache => Scope.Resolve<IBraraVioCache>();

    private void RegisterWithCache()
    {
      // The descriptor is resolved for the ICoreFunctions type, and the creator set below is what
      // fills the cache when that entry is first needed.
      var cacheDescriptor = Scope.Resolve<ICacheDescriptor>(new TypedParameter(typeof(Type), typeof(ICoreFunctions)));

      Func<object, object> coreFunctionCreator = key =>
      {
        // The key may be a string holding a Guid or a Guid itself; any other type leaves this
        // empty and is rejected below.
        var guid = Guid.Empty;
        if (key is string)
          guid = Guid.Parse(key.ToString());

        else if (key is Guid)
          guid = (Guid)key;

        // A string that parses to the all-zero Guid is rejected the same way as an unsupported key
        // type.
        if (guid == Guid.Empty)
          throw new ArgumentException("An empty Guid is NOT a valid key");

        var io = Scope.Resolve<ICoreFunctions>();

        // The new collection is stored under the requested key before it is returned, so later
        // reads of that key come from the cache.
        LocalCache.Put(io, guid);
        this.Logger().Debug("Added Core Functions collection to the cache.");

        return io;
      };

      cacheDescriptor.Creator = coreFunctionCreator;
    }

    /// <summary>
    /// The scope is created lazily on first use and then kept for the life of the instance.
    /// </summary>
    private ILifetimeScope Scope => _scope ?? (_scope = ComponentFactory.CurrentScope.BeginLifetimeScope());

    private bool _isDisposed;
    private braraVio.Interop.DbServer.Parser _parser;
    private ILifetimeScope _scope;
  }
}
