/*
 * Imports the parser's custom functions into the shared metadata store one at a time, raising
 * progress and entity/entry notifications around each. For every function it looks up an existing
 * record by object id through the lazily resolved metadata facade. It builds a new record only
 * when none is found, then applies the source properties and saves it. Initialize and Execute
 * throw, so ExecuteAsync is the only working entry point. Any error is logged and rethrown as
 * ExporterException.
 */
using System;
using System.Linq;
using System.Text;
using braraVio.Core.Interop.Extensions;
using braraVio.Interop.DbServer;
using braraVio.Metadata.Contracts;
using braraVio.Common.ComponentModel;
using log4net;
using braraVio.Common.Diagnostics;

using braraVio.Security.Contracts;
using Autofac;
using System.Threading.Tasks;
using CustomFunction = braraVio.Metadata.Shared.CustomFunction;

namespace braraVio.Core.MetadataExport.Controller
{
    public class CustomFunctionsExporter : ExporterBase2
    {
        private readonly static ILog _logger = typeof(CustomFunctionsExporter).Logger();

        private ISharedMetadataFacade _metadataFacade;

        public override void Initialize()
        {
            throw new NotSupportedException();
        }

        public override int Execute()
        {
            throw new NotSupportedException();
        }

        public async Task ExecuteAsync(bool isVerbose)
        {
            try {
                _logger.Debug("Executing Import of Custom Functions");

                var itemCount = 0;

                var ksFunctions = OrgDatabase.Parser.CustomFunctions;
                var max = ksFunctions.Count;

                OnNotifyProgress(0, max);

                OnNotifyEntityExecuting(typeof(ICustomFunctions), null, max);
                
                // Unlike OfType, Cast throws InvalidCastException on an element of another type;
                // that ends the loop and goes to the catch below, so the remaining functions are
                // not processed.
                foreach (var ksFunction in ksFunctions.Cast<braraVio.Interop.DbServer.CustomFunction>()) {
                    OnNotifyEntryExecuting(typeof(ICustomFunction), ksFunction.Name, 0);

                    var objectId = ksFunction.ObjectId();
                    // The as cast binds before ??, so both a null result and an object of another
                    // type lead to a new CustomFunction. Only that new object gets the imported
                    // comment, source code, name and return type; an existing one keeps its stored
                    // values.
                    var targetFunction = await MetadataFacade.GetCustomFunctionAsync(objectId, true) as CustomFunction ?? new CustomFunction(objectId)
                    {
                        Comment = Properties.Resources.CommentImported,
                        Expression = ksFunction.SourceCode,
                        Name = ksFunction.Name,
                        ReturnType = (braraVio.Data.Contracts.ComponentModel.PropertyType)ksFunction.ReturnType
                    };

                    // Properties are applied in both cases, to existing and new functions alike.
                    ParseProperties(targetFunction, ksFunction.Properties.OfType<braraVio.Interop.DbServer.Property>());

                    await MetadataFacade.SaveAsync(targetFunction);

                    // The counter advances only after the save completes, so the final count
                    // equals the number of functions written.
                    itemCount++;
                    OnNotifyProgress(itemCount, max);
                    OnNotifyEntryExecuted(typeof(ICustomFunction), targetFunction.Name, itemCount);
                }

                OnNotifyEntityExecuted(typeof(ICustomFunctions), null, itemCount);
                
            }
            catch (Exception ex) {
                _logger.Error(ex);
                throw new Diagnostics.ExporterException(ex);
            }
        }

        /// <summary>
        /// Initializes a new instance of the CustomFunctionsExporter class.
        /// </summary>
        public CustomFunctionsExporter(string targetConnectionString, Database database)
            : base(targetConnectionString, database)
        {
        }

        /// <summary>
        /// Builds a comma-separated list of name:type pairs; for example, names [a, b] with types
        /// [Int, Text] give "a:Int,b:Text". Null or empty names give an empty string. ArgumentTypes
        /// must be at least as long as ArgumentNames, or GetValue throws.
        /// </summary>
        private string CreateArgumentsValue(braraVio.Interop.DbServer.CustomFunction ksFunction)
        {
            var argNames = ksFunction.ArgumentNames;
            var argTypes = ksFunction.ArgumentTypes;

            if (argNames == null || argNames.Length == 0)
                return String.Empty;
            var sb = new StringBuilder();
            for (var index = 0; index < argNames.Length; index++) {
                if (sb.Length > 0)
                    sb.Append(',');
                var argName = argNames.GetValue(index);
                var argType = argTypes.GetValue(index);
                sb.Append($"{argName}:{argType}");
            }

            return sb.ToString();
        }

        /// <summary>
        /// Resolved once on first use from Scope with the connection string and UserObjectId, then
        /// cached for later reads.
        /// </summary>
        private ISharedMetadataFacade MetadataFacade
        {
            get
                => _metadataFacade ?? (_metadataFacade = Scope.Resolve<ISharedMetadataFacade>(new TypedParameter(typeof(string), ConnectionString), new TypedParameter(typeof(Guid), UserObjectId)));
        }
    }
}
