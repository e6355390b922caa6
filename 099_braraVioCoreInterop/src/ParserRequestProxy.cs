using System;

using Autofac;

using log4net;

using braraVio.Common.ComponentModel;
using braraVio.Common.Diagnostics;
using braraVio.Common.Interop;
using braraVio.Core.Parser.Contracts;
using braraVio.Core.Parser.Contracts.ComponentModel;
using braraVio.Interop.DbServer;
using braraVio.Security.Contracts;

namespace braraVio.Core.Interop
{
  /// <summary>
  /// Represents an instance of <see cref="braraVio.Interop.DbServer.ParserRequest"/> that has been wrapped in a new
  /// object that is specific for usage with the Autofac library.
  /// </summary>
  public sealed class ParserRequestProxy : IParserRequest
  {
    /// <summary>
    /// Initializes a new instance of the <see cref="ParserRequestProxy"/> class.
    /// </summary>
    /// <param name="request">
    /// A <see cref="ParserRequest"/> instance that is wrapped by the new object.
    /// </param>
    public ParserRequestProxy([NotNull] ParserRequest request)
    {
      // The request is stored as given; Evaluate and EvaluateDummy guard against a null request,
      // while UsedFields does not.
      _request = request;
    }

    /// <inheritdoc />
    public string Expression { get; set; }

    /// <inheritdoc />
    public IParser Parser { get; set; }

    /// <inheritdoc />
    public string SqlExpression { get; set; }


    /// <inheritdoc />
    public object Evaluate(FieldEvalMode mode = FieldEvalMode.None)
    {
      // This also fires after Dispose, because disposing clears the request.
      if (_request == null) throw new InvalidOperationException("No valid ParserRequest object");

      return _request.Evaluate((OrgDbFieldEvalModesEnum)mode);
    }

    /// <inheritdoc />
    public object EvaluateDummy()
    {
      if (_request == null) throw new InvalidOperationException("No valid ParserRequest object");

      // Same call as Evaluate but with dummy-data mode, so the expression can be evaluated without
      // real field values.
      return _request.Evaluate(OrgDbFieldEvalModesEnum.DummyData);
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
        // Releases the wrapped COM request once, and clearing the field makes later evaluation
        // calls fail with InvalidOperationException.
        _request?.ReleaseIfComObject();
        _request = null;
      }

      _isDisposed = true;
    }

    #endregion


    private static readonly ILog _logger = typeof(ParserRequestProxy).Logger();

    /// <summary>
    /// Reads straight from the wrapped request, so accessing it after Dispose throws
    /// NullReferenceException.
    /// </summary>
    public System.Array UsedFields => _request.UsedFields;

    private ILifetimeScope Scope => _scope ?? (_scope = ComponentFactory.CurrentScope.BeginLifetimeScope());

    private bool _isDisposed;
    private ParserRequest _request;
    private ILifetimeScope _scope;
  }
}
