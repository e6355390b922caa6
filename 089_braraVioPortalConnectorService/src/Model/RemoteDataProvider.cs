/*
 * Serves remote message-based requests for organisational data. Each handler unpacks the request
 * Message, usually resolves an entity type from its name, invokes the matching generic method on
 * the IOrgDataProvider given to SetProvider, and packs the outcome into a response whose action
 * comes from MakeResponseTag. Most handlers wrap results and errors in a RemoteOperationResult
 * through MessageFormatter. Others answer with a bare false, an empty string, a JSON string or a
 * fault message. Every handler except IsAlive stamps LastAccess in UTC. Documents travel in blocks
 * through this instance's OrgDocumentCache: GetDocument caches one and returns block 0, and
 * GetDocumentPart serves later blocks.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Runtime.Serialization;
using System.ServiceModel;
using System.ServiceModel.Channels;
using System.Threading.Tasks;
using Autofac;
using log4net;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using braraVio.Common.Diagnostics;
using braraVio.Common.Extensions;
using braraVio.Common.ServiceModel;
using braraVio.Common.ServiceModel.ComponentModel;
using braraVio.DataConnect;
using braraVio.DataConnect.Model;
using braraVio.OrgDataFacade.Model.Validation;
using braraVio.OrgDataFacade.Public;
using braraVio.OrgDataFacade.Public.ComponentModel;
using braraVio.OrgDataFacade.Public.Model;
using braraVio.OrgDataFacade.Public.Model.Validation;

namespace braraVio.PortalConnector.Service.Model {
    /// <summary>
    /// KnownType entries let the data contract serializer accept these concrete validator and
    /// result types when they appear behind declared base or interface types in a response.
    /// Reentrant concurrency lets the instance take new calls while one of its own outgoing calls
    /// is pending. IncludeExceptionDetailInFaults sends unhandled exception details to the caller.
    /// </summary>
    [CallbackBehavior(ConcurrencyMode = ConcurrencyMode.Reentrant, IncludeExceptionDetailInFaults = true)]
    [KnownType(typeof(OrgDataTypeValidator))]
    [KnownType(typeof(OrgDataMemberValidator))]
    [KnownType(typeof(OrgDataValidator))]
    [KnownType(typeof(RemoteOperationResult))]
    public class RemoteDataProvider : IRemoteDataProvider {
        /// <summary>
        /// Key of this connector's entry in the provider pool; Disconnect uses it to find the entry
        /// to clean up.
        /// </summary>
        public string Domain { get; set; }
        /// <summary>
        /// Refreshed at the start of every request handler except IsAlive; only this class can move
        /// it.
        /// </summary>
        public DateTime LastAccess { get; private set; }
        /// <summary>
        /// Key of this session's adapter inside the pool entry's ActiveAdapters, removed on
        /// Disconnect.
        /// </summary>
        public Guid WebSessionId { get; set; }

        /// <summary>
        /// Base of every response action: MakeResponseTag appends the operation name and "Response"
        /// to it.
        /// </summary>
        public const string NamespacePrefix = "http://tempuri.org/IRemoteUserConnector/";
        /// <summary>
        /// Target of all provider calls, including the reflective ones; assigned only through
        /// SetProvider.
        /// </summary>
        public IOrgDataProvider Provider { get; private set; }

        public string ProviderVersion => "1.0";
        /// <summary>
        /// Parsed from the string handed to SetProvider, with 7.0 as the fallback.
        /// </summary>
        public Version ServerVersion { get; private set; }

        /// <summary>
        /// Both values must be set before any handler runs, because every handler calls into
        /// Provider. An unparsable or null version string yields 7.0: "8.1.2" gives 8.1.2, while
        /// "abc" or null gives 7.0.
        /// </summary>
        public void SetProvider(IOrgDataProvider provider, string serverVersion) {
            Provider = provider;
            ServerVersion = Version.TryParse(serverVersion, out Version sversion) ? sversion : new Version(7, 0);
        }

        /// <summary>
        /// Reads a RemoteChangeIndexRequest and closes the provider's ChangeIndex method over the
        /// requested type. The provider's return value becomes Result. An unknown type name is
        /// reported as a single error without setting Success.
        /// </summary>
        public Message ChangeIndex(Message requestMessage) {
            _logger.Debug("ChangeIndex()");
            LastAccess = DateTime.UtcNow;
            var result = new RemoteOperationResult();
            try {
                var request = MessageFormatter.CreateFromMessage<RemoteChangeIndexRequest>(requestMessage);
                // The explicit parameter list selects the ChangeIndex overload taking index, oid,
                // count, limit and field names, in the order passed below.
                MethodInfo providerMethod = typeof(IOrgDataProvider).GetMethod("ChangeIndex", new[] { typeof(string), typeof(string), typeof(int), typeof(int), typeof(IEnumerable<string>) });
                // Type.GetType with one argument returns null when no such type can be found, so
                // an unknown name is handled here rather than by an exception. Names outside the
                // calling assembly and mscorlib need to be assembly-qualified.
                var type = Type.GetType(request.Typename);
                if (type is null) {
                    _logger.Warn("FAILED creating type {0} - type is unknown!", request.Typename);
                    result.Errors.Add(new RemoteOperationError { Message = string.Format("FAILED creating type {0}!", request.Typename) });
                    return MessageFormatter.CreateMessage(CurrentMessageVersion, MakeResponseTag(), result);
                }
                MethodInfo genericMethod = providerMethod.MakeGenericMethod(type);
                result.Result = genericMethod.Invoke(Provider, new object[] { request.Index, request.Oid, request.Count, request.Limit, request.Fieldnames });
                result.Success = true;
                return MessageFormatter.CreateMessage(CurrentMessageVersion, MakeResponseTag(), result);
            } catch (COMException cex) {
                _logger.Error(cex, "FAILED changing index!");
                result.Success = false;
                result.Errors.Add(new RemoteOperationError { ComError = cex.ErrorCode, ExceptionTypename = cex.GetType().AssemblyQualifiedName, Message = cex.Message });
                return MessageFormatter.CreateMessage(CurrentMessageVersion, MakeResponseTag(), result);
            } catch (Exception ex) {
                _logger.Error(ex, "FAILED changing index!");
                result.Errors.Add(new RemoteOperationError { Message = "FAILED changing the index!" });
                result.Errors.Add(new RemoteOperationError { ExceptionTypename = ex.GetType().AssemblyQualifiedName, Message = ex.Message });
                return MessageFormatter.CreateMessage(CurrentMessageVersion, MakeResponseTag(), result);
            }
        }
        /// <summary>
        /// Success starts true and only the failure branches turn it false. The provider's Delete
        /// is invoked for its side effect only, so the response never carries a Result.
        /// </summary>
        public Message Delete(Message requestMessage) {
            _logger.Debug("Delete()");
            LastAccess = DateTime.UtcNow;
            var result = new RemoteOperationResult { Success = true };
            try {
                var request = MessageFormatter.CreateFromMessage<RemoteDeleteRequest>(requestMessage, false);
                // The request is read in full before this explicit Close releases the message.
                requestMessage.Close();
                // Selects the Delete overload taking a single oid string, which is then closed
                // over the requested type.
                MethodInfo providerMethod = typeof(IOrgDataProvider).GetMethod("Delete", new[] { typeof(string) });
                var type = Type.GetType(request.Typename);
                if (type is null) {
                    _logger.Warn("FAILED creating type {0} - type is unknown!", request.Typename);
                    // For an unknown type, the response body is the bare type name string, not a
                    // RemoteOperationResult.
                    return Message.CreateMessage(CurrentMessageVersion, MakeResponseTag(), request.Typename);
                }
                // Echoes the type name back so the caller can match the outcome to the request.
                result.Typename = request.Typename;
                MethodInfo genericMethod = providerMethod.MakeGenericMethod(type);
                genericMethod.Invoke(Provider, new object[] { request.Oid });
                return MessageFormatter.CreateMessage(CurrentMessageVersion, MakeResponseTag(), result);
            } catch (AccessViolationException avex) {
                result.Success = false;
                result.Errors.Add(new RemoteOperationError { Message = avex.Message, ExceptionTypename = avex.GetType().AssemblyQualifiedName });
                return MessageFormatter.CreateMessage(CurrentMessageVersion, MakeResponseTag(), result);
            } catch (COMException cex) {
                _logger.Error(cex, "FAILED deleting an entry!");
                result.Success = false;
                result.Errors.Add(new RemoteOperationError { ComError = cex.ErrorCode, ExceptionTypename = cex.GetType().AssemblyQualifiedName, Message = cex.Message });
                return MessageFormatter.CreateMessage(CurrentMessageVersion, MakeResponseTag(), result);
            } catch (Exception ex) {
                result.Success = false;
                if (ex.InnerException is AccessViolationException iAVex) {
                    result.Errors.Add(new RemoteOperationError { Message = iAVex.Message, ExceptionTypename = iAVex.GetType().AssemblyQualifiedName });
                    return MessageFormatter.CreateMessage(CurrentMessageVersion, MakeResponseTag(), result);
                }
                // A missing delete permission is treated as an expected outcome. The error carries
                // the outer message and the inner COM exception's type name.
                if (ex.InnerException is COMException iCex && iCex.ErrorCode == (int)braraVio.Interop.DbServer.OrgDbErrorEnum.ORGDB_E_NODELETEPERMISSION) {
                    result.Errors.Add(new RemoteOperationError { Message = ex.Message, ExceptionTypename = iCex.GetType().AssemblyQualifiedName });
                    return MessageFormatter.CreateMessage(CurrentMessageVersion, MakeResponseTag(), result);
                }
                _logger.Error(ex, "FAILED deleting an entry!");
                result.Errors.Add(new RemoteOperationError { Message = ex.Message, ExceptionTypename = ex.GetType().AssemblyQualifiedName });
                return MessageFormatter.CreateMessage(CurrentMessageVersion, MakeResponseTag(), result);
            }
        }
        /// <summary>
        /// Tears down this session. It disposes the provider, drops this session's adapter from the
        /// pool entry for Domain, and announces the change. The adapter's channel is then closed on
        /// a background task. The response carries a RemoteOperationResult whose Success is set
        /// only when teardown fails.
        /// </summary>
        public Message Disconnect(Message requestMessage) {
            LastAccess = DateTime.UtcNow;
            var result = new RemoteOperationResult();
            // Declared outside the try so the finally block can still reach the channel after an
            // exception.
            ICommunicationObject iface = null;
            try {
                ((IDisposable)Provider)?.Dispose();
                // The pool comes from the service's static Autofac container and is looked up by
                // this connector's Domain.
                IConnectorProviderPoolItem item = PortalConnectorService.IoCContainer.Resolve<IConnectorProviderPool>().Get(Domain);
                // Checking ContainsKey before the indexer avoids a KeyNotFoundException when this
                // session has no adapter. A missing pool entry comes back as null and skips the
                // cleanup.
                if (item != null && item.ActiveAdapters.ContainsKey(WebSessionId)) {
                    RemoteDataProviderAdapter rda = item.ActiveAdapters[WebSessionId];
                    if (rda != null) {
                        // The connector is kept as an ICommunicationObject so its channel can be
                        // closed or aborted after the response is built.
                        iface = (ICommunicationObject)rda.Connector;
                    }
                    // The adapter entry is removed even when its stored value is null.
                    item.ActiveAdapters.Remove(WebSessionId);
                    // Announces a change to both named properties in a single comma-joined
                    // notification.
                    PortalConnectorService.IoCContainer.Resolve<NotifyChangesScheduler>().NotifyPropertyChanged("ActiveAdapters,PoolInfo");
                }
            } catch (Exception ex) {
                _logger.Warn("FAILED disposing the provider!");
                result.Success = false;
                result.Typename = ex.GetType().FullName;
            } finally {
#pragma warning disable 4014
                Task.Factory.StartNew(() => {
                    try {
                        if (iface == null) {
                            return;
                        }
                        if (iface.State == CommunicationState.Faulted) {
                            iface.Abort();
                        } else {
                            iface.Close();
                        }
                    } catch {
                        _logger.Warn("FAILED closing the connection!");
                    }
                });
#pragma warning restore 4014
            }
            // Reached on both the success and the failure path, after the finally block has queued
            // the channel shutdown.
            return MessageFormatter.CreateMessage(CurrentMessageVersion, MakeResponseTag(), result);
        }
        /// <summary>
        /// The only handler that calls the provider directly. The request body carries no data, so
        /// the message is closed unread.
        /// </summary>
        public Message GetCountries(Message requestMessage) {
            _logger.Debug("GetCountries()");
            LastAccess = DateTime.UtcNow;
            var result = new RemoteOperationResult();
            try {
                requestMessage.Close();
                result.Result = Provider.GetCountries();
                result.Success = true;
                return MessageFormatter.CreateMessage(CurrentMessageVersion, MakeResponseTag(), result);
            } catch (COMException cex) {
                _logger.Error(cex, "FAILED retrieving the countries list!");
                result.Success = false;
                result.Errors.Add(new RemoteOperationError { ComError = cex.ErrorCode, ExceptionTypename = cex.GetType().AssemblyQualifiedName, Message = cex.Message });
                return MessageFormatter.CreateMessage(CurrentMessageVersion, MakeResponseTag(), result);
            } catch (Exception ex) {
                _logger.Error(ex, "FAILED retrieving the countries list!");
                result.Errors.Add(new RemoteOperationError { Message = "FAILED retrieving the countries list!" });
                result.Errors.Add(new RemoteOperationError { ExceptionTypename = ex.GetType().AssemblyQualifiedName, Message = ex.Message });
                return MessageFormatter.CreateMessage(CurrentMessageVersion, MakeResponseTag(), result);
            }
        }
        /// <summary>
        /// Reads a RemoteRelationsRequest and invokes the provider's GetCurrentRelationsResolved
        /// for the requested type with the relation names and the oid. The relations are returned
        /// as an array in a RemoteRelationsResult.
        /// </summary>
        public Message GetCurrentRelationsResolved(Message requestMessage) {
            _logger.Debug("GetCurrentRelationsResolved()");
            LastAccess = DateTime.UtcNow;
            var result = new RemoteRelationsResult();
            try {
                RemoteRelationsRequest request = MessageFormatter.CreateFromMessage<RemoteRelationsRequest>(requestMessage);
                // Looking the method up by name alone only works while the interface declares a
                // single GetCurrentRelationsResolved. Otherwise reflection throws an
                // AmbiguousMatchException, which the general catch reports.
                MethodInfo providerMethod = typeof(IOrgDataProvider).GetMethod("GetCurrentRelationsResolved");
                Type type = Type.GetType(request.Typename);
                if (type is null) {
                    _logger.Warn("FAILED creating type {0} - type is unknown!", request.Typename);
                    result.Typename = request.Typename;
                    result.Errors.Add(new RemoteOperationError { Message = string.Format("FAILED creating type {0} -type is unknown!", request.Typename) });
                    return MessageFormatter.CreateMessage(CurrentMessageVersion, MakeResponseTag(), result);
                }
                MethodInfo genericMethod = providerMethod.MakeGenericMethod(type);
                // The pattern test also fails on a null return. In that case the result goes back
                // with no error entry and Success unset.
                if (!(genericMethod.Invoke(Provider, new object[] { request.Relations, request.Oid }) is IEnumerable<IRelationsResult> tResult)) {
                    _logger.Warn("FAILED retrieving relations for {0} - type is unknown!", request.Typename);
                    return MessageFormatter.CreateMessage(CurrentMessageVersion, MakeResponseTag(), result);
                }
                // ToArray materializes the provider's sequence before the result is serialized.
                result.Relations = tResult.ToArray();
                result.Success = true;
                return MessageFormatter.CreateMessage(CurrentMessageVersion, MakeResponseTag(), result);
            } catch (COMException cex) {
                _logger.Warn(cex, "FAILED retrieving relations!");
                result.Success = false;
                result.Errors.Add(new RemoteOperationError { ComError = cex.ErrorCode, ExceptionTypename = cex.GetType().AssemblyQualifiedName, Message = cex.Message });
                return MessageFormatter.CreateMessage(CurrentMessageVersion, MakeResponseTag(), result);
            } catch (Exception ex) {
                _logger.Warn(ex, "FAILED retrieving relations!");
                result.Errors.Add(new RemoteOperationError { Message = "FAILED retrieving relations!" });
                result.Errors.Add(new RemoteOperationError { ExceptionTypename = ex.GetType().AssemblyQualifiedName, Message = ex.Message });
                return MessageFormatter.CreateMessage(CurrentMessageVersion, MakeResponseTag(), result);
            }
        }
        /// <summary>
        /// Fetches one document of an activity entry and starts a block transfer. A null document,
        /// or a linked document whose file is missing, answers with a null Message, and so does any
        /// exception.
        /// </summary>
        [FormatterMode(FormatterMode.Massive)]
        public Message GetDocument(Message requestMessage) {
            _logger.Debug("GetDocument()");
            LastAccess = DateTime.UtcNow;
            try {
                var request = MessageFormatter.CreateFromMessage<RemoteDocumentRequest>(requestMessage, false);
                requestMessage.Close();
                IOrgDataDocumentInfo doc = Provider.GetDocument<IOrgDataActivity>(request.EntryOid, request.DocumentOid, false);
                if (doc is null) {
                    return null;
                }
                // Linked documents keep only a file path in LinkName, so their bytes are read from
                // disk before caching.
                if (doc.DocType == (int)braraVio.Interop.DbServer.OrgDbDocTypesEnum.ORGDB_DOC_LINKED) {
                    if (!File.Exists(doc.LinkName)) {
                        return null;
                    }
                    doc.DocData = File.ReadAllBytes(doc.LinkName);
                }
                // The cache assigns the id under which later GetDocumentPart calls find this
                // document.
                doc.DocId = _cache.Add(doc);
                // The first response carries block 0 together with the total block count, which
                // tells the caller how many GetDocumentPart calls remain.
                var responseParts = new RemoteDocumentResponse(_cache.GetDocumentPart(doc.DocId, 0)) { BlockCount = _cache.GetBlockCount(doc.DocId) };
                Message response = MessageFormatter.CreateMessage(CurrentMessageVersion, MakeResponseTag(), responseParts);
                _logger.DebugFormat("docoid:{0} blockcount:{1} size:{2}", request.DocumentOid, responseParts.BlockCount, responseParts.DocData.Length);
                return response;
            } catch (Exception) {
                return null;
            }
        }
        /// <summary>
        /// Serves one block of a document cached earlier by GetDocument on this same instance.
        /// DocumentOid is used as the cache key and BlockNumber as the block index. Any exception
        /// answers with a null Message and no log entry.
        /// </summary>
        public Message GetDocumentPart(Message requestMessage) {
            _logger.Debug("GetDocumentPart()");
            LastAccess = DateTime.UtcNow;
            try {
                var request = MessageFormatter.CreateFromMessage<RemoteDocumentRequest>(requestMessage, false);
                requestMessage.Close();
                var responseParts = new RemoteDocumentResponse(_cache.GetDocumentPart(request.DocumentOid, request.BlockNumber)) { BlockNumber = request.BlockNumber, BlockCount = _cache.GetBlockCount(request.DocumentOid) };
                Message response = MessageFormatter.CreateMessage(CurrentMessageVersion, MakeResponseTag(), responseParts);
                _logger.DebugFormat("docoid:{0} block:{1}/{2} size:{3}", request.DocumentOid, responseParts.BlockNumber, responseParts.BlockCount, responseParts.DocData.Length);
                return response;

            } catch (Exception) {
                return null;
            }
        }
        /// <summary>
        /// Invokes the provider's parameterless GetIndexesFor for the requested type and returns
        /// the index descriptors as an array.
        /// </summary>
        public Message GetIndexesFor(Message requestMessage) {
            _logger.Debug("GetIndexesFor()");
            LastAccess = DateTime.UtcNow;
            var result = new RemoteOperationResult();
            try {
                RemoteIndexRequest request = MessageFormatter.CreateFromMessage<RemoteIndexRequest>(requestMessage);
                MethodInfo providerMethod = typeof(IOrgDataProvider).GetMethod("GetIndexesFor");
                Type type = Type.GetType(request.Typename);
                if (type is null) {
                    string err = string.Format("FAILED creating type {0} - type is unknown!", request.Typename);
                    _logger.Warn(err);
                    result.Typename = request.Typename;
                    result.Errors.Add(new RemoteOperationError { Message = err });
                    return MessageFormatter.CreateMessage(CurrentMessageVersion, MakeResponseTag(), result);
                }
                MethodInfo genericMethod = providerMethod.MakeGenericMethod(type);
                // Besides a result of another type, a null return also fails this pattern test.
                // Both are reported with the type name and a message.
                if (!(genericMethod.Invoke(Provider, new object[] { }) is IEnumerable<IOrgDataIndexDescriptor> indizes)) {
                    string err = string.Format("FAILED retrieving indexes for {0}!", request.Typename);
                    _logger.Warn(err);
                    result.Typename = request.Typename;
                    result.Errors.Add(new RemoteOperationError { Message = err });
                    return MessageFormatter.CreateMessage(CurrentMessageVersion, MakeResponseTag(), result);
                }
                result.Result = indizes.ToArray();
                result.Success = true;
                return MessageFormatter.CreateMessage(CurrentMessageVersion, MakeResponseTag(), result);
            } catch (COMException cex) {
                _logger.Error(cex, "FAILED retrieving indexes!");
                // The reported type name here is always that of COMException itself.
                result.Errors.Add(new RemoteOperationError { ComError = cex.ErrorCode, ExceptionTypename = typeof(COMException).AssemblyQualifiedName, Message = cex.Message });
                return MessageFormatter.CreateMessage(CurrentMessageVersion, MakeResponseTag(), result);
            } catch (Exception ex) {
                _logger.Error(ex, "FAILED retrieving indexes!");
                result.Errors.Add(new RemoteOperationError { ExceptionTypename = ex.GetType().AssemblyQualifiedName, Message = ex.Message });
                return MessageFormatter.CreateMessage(CurrentMessageVersion, MakeResponseTag(), result);
            }
        }
        /// <summary>
        /// Passes oid, count and field names to GetListGeneric. An unknown type makes
        /// GetListGeneric throw, which the catch reports. A null return from the provider produces
        /// the error below.
        /// </summary>
        public Message GetList(Message requestMessage) {
            _logger.Debug("GetList()");
            LastAccess = DateTime.UtcNow;
            var result = new RemoteOperationResult();
            try {
                RemoteListRequest request = MessageFormatter.CreateFromMessage<RemoteListRequest>(requestMessage);
                result.Result = GetListGeneric("GetList", request.Typename, new object[] { request.Oid, request.Count, request.Fieldnames });
                if (result.Result is null) {
                    string err = string.Format("FAILED GetList for {0} - type is unknown!", request.Typename);
                    _logger.Warn(err);
                    result.Errors.Add(new RemoteOperationError { Message = err });
                    return MessageFormatter.CreateMessage(CurrentMessageVersion, MakeResponseTag(), result);
                }
                result.Success = true;
                return MessageFormatter.CreateMessage(CurrentMessageVersion, MakeResponseTag(), result);
            } catch (Exception ex) {
                _logger.Error(ex, "FAILED GetList!");
                result.Errors.Add(new RemoteOperationError { ExceptionTypename = ex.GetType().AssemblyQualifiedName, Message = ex.Message });
                return MessageFormatter.CreateMessage(CurrentMessageVersion, MakeResponseTag(), result);
            }
        }
        public Message GetListByPosition(Message requestMessage) {
            _logger.Debug("GetListByPosition()");
            LastAccess = DateTime.UtcNow;
            var result = new RemoteOperationResult();
            try {
                RemoteListRequest request = MessageFormatter.CreateFromMessage<RemoteListRequest>(requestMessage);
                // A null Oid would drop out of GetListGeneric's argument-type list and force a
                // lookup by name only. Replacing it with the empty Guid, written by
                // ToStringWithBraces, keeps it in the signature.
                if (request.Oid is null) { request.Oid = Guid.Empty.ToStringWithBraces(); }
                result.Result = GetListGeneric("GetListByPosition", request.Typename, new object[] { request.SkipPages, request.Count, request.Oid, request.Fieldnames });
                if (result.Result is null) {
                    string err = string.Format("FAILED GetListByPosition for {0} - type is unknown!", request.Typename);
                    _logger.Warn(err);
                    result.Errors.Add(new RemoteOperationError { Message = err });
                    return MessageFormatter.CreateMessage(CurrentMessageVersion, MakeResponseTag(), result);
                }
                result.Success = true;
                return MessageFormatter.CreateMessage(CurrentMessageVersion, MakeResponseTag(), result);
            } catch (Exception ex) {
                _logger.Error(ex, "FAILED GetListByPosition!");
                result.Errors.Add(new RemoteOperationError { ExceptionTypename = ex.GetType().AssemblyQualifiedName, Message = ex.Message });
                return MessageFormatter.CreateMessage(CurrentMessageVersion, MakeResponseTag(), result);
            }
        }
        /// <summary>
        /// Same flow as GetList, passing shortcut, count, index and field names to the provider's
        /// GetListForShortcut.
        /// </summary>
        public Message GetListForShortcut(Message requestMessage) {
            _logger.Debug("GetListShortcuts()");
            LastAccess = DateTime.UtcNow;
            var result = new RemoteOperationResult();
            try {
                RemoteListRequest request = MessageFormatter.CreateFromMessage<RemoteListRequest>(requestMessage);
                result.Result = GetListGeneric("GetListForShortcut", request.Typename, new object[] { request.Shortcut, request.Count, request.Index, request.Fieldnames });
                if (result.Result is null) {
                    string err = string.Format("FAILED retrieving shortcut-list for {0}!", request.Typename);
                    _logger.Warn(err);
                    result.Errors.Add(new RemoteOperationError { Message = err });
                    return MessageFormatter.CreateMessage(CurrentMessageVersion, MakeResponseTag(), result);
                }
                result.Success = true;
                return MessageFormatter.CreateMessage(CurrentMessageVersion, MakeResponseTag(), result);
            } catch (Exception ex) {
                _logger.Error(ex, "FAILED retrieving the list!");
                result.Errors.Add(new RemoteOperationError { ExceptionTypename = ex.GetType().AssemblyQualifiedName, Message = ex.Message });
                return MessageFormatter.CreateMessage(CurrentMessageVersion, MakeResponseTag(), result);
            }
        }
        /// <summary>
        /// The body is read as a RemoteListShortcutsRequest directly, not through MessageFormatter.
        /// The provider's answer is returned as a Json.NET string tagged with MessageFormatter's
        /// format property. Every failure, including an unknown type or a null answer, produces a
        /// body of plain false.
        /// </summary>
        public Message GetListShortcuts(Message requestMessage) {
            _logger.Debug("GetListShortcuts()");
            LastAccess = DateTime.UtcNow;
            try {
                RemoteListShortcutsRequest request = requestMessage.GetBody<RemoteListShortcutsRequest>();
                requestMessage.Close();
                MethodInfo providerMethod = typeof(IOrgDataProvider).GetMethod("GetListShortcuts");
                Type type = Type.GetType(request.Typename);
                if (type is null) {
                    _logger.Warn("FAILED creating type {0} - type is unknown!", request.Typename);
                    return Message.CreateMessage(CurrentMessageVersion, MakeResponseTag(), false);
                }
                MethodInfo genericMethod = providerMethod.MakeGenericMethod(type);
                object qResult = genericMethod.Invoke(Provider, new object[] { request.ShortcutColumn });
                if (qResult is null) {
                    _logger.Warn("FAILED retrieving indexes for {0} - type is unknown!", request.Typename);
                    return Message.CreateMessage(CurrentMessageVersion, MakeResponseTag(), false);
                }
                var jresult = JsonConvert.SerializeObject(qResult);
                var response = Message.CreateMessage(CurrentMessageVersion, MakeResponseTag(), jresult);
                response.Properties.Add(MessageFormatter.Property, MessageFormatter.CurrentFormatString);
                return response;
            } catch (Exception ex) {
                _logger.Error(ex, "FAILED retrieving list shortcuts!");
                return Message.CreateMessage(CurrentMessageVersion, MakeResponseTag(), false);
            }
        }
        /// <summary>
        /// Asks the provider for an empty record of the requested type holding the given field
        /// names. Failures answer with plain false.
        /// </summary>
        public Message GetNewRecord(Message requestMessage) {
            _logger.Debug("GetSingleEntry()");
            LastAccess = DateTime.UtcNow;
            try {
                var request = MessageFormatter.CreateFromMessage<RemoteEntryRequest>(requestMessage, false);
                requestMessage.Close();
                MethodInfo providerMethod = typeof(IOrgDataProvider).GetMethod("GetNewRecord");
                Type type = Type.GetType(request.Typename);
                if (type is null) {
                    _logger.Warn("FAILED retrieving an new entry of type {0} - type is unknown!", request.Typename);
                    return Message.CreateMessage(CurrentMessageVersion, MakeResponseTag(), false);
                }
                MethodInfo genericMethod = providerMethod.MakeGenericMethod(type);
                object null_entry = genericMethod.Invoke(Provider, new object[] { request.Fieldnames });
                if (null_entry is null) {
                    _logger.Warn("FAILED retrieving an new entry of type {0} - type is unknown!", request.Typename);
                    return Message.CreateMessage(CurrentMessageVersion, MakeResponseTag(), false);
                }
                // TypeNameHandling.All writes $type entries, so the receiver can rebuild the
                // concrete record types from the JSON.
                var json = JsonConvert.SerializeObject(null_entry, new JsonSerializerSettings { TypeNameHandling = TypeNameHandling.All });
                var message = Message.CreateMessage(CurrentMessageVersion, MakeResponseTag(), json);
                message.Properties.Add(MessageFormatter.Property, MessageFormatter.CurrentFormatString);
                return message;
            } catch (Exception ex) {
                _logger.Error(ex, "FAILED retrieving a single entry!");
                return Message.CreateMessage(CurrentMessageVersion, MakeResponseTag(), false);
            }
        }
        /// <summary>
        /// Reads one entry by oid and field names. A null entry is answered as a success with no
        /// Result, so "not found" is not an error. Exceptions are reported with their message, plus
        /// the HRESULT when the exception itself is a COMException.
        /// </summary>
        public Message GetSingleEntry(Message requestMessage) {
            _logger.Debug("GetSingleEntry()");
            LastAccess = DateTime.UtcNow;
            var result = new RemoteOperationResult();
            try {
                var request = MessageFormatter.CreateFromMessage<RemoteEntryRequest>(requestMessage, false);
                requestMessage.Close();
                MethodInfo providerMethod = typeof(IOrgDataProvider).GetMethod("GetSingleEntry");
                Type type = Type.GetType(request.Typename);
                if (type is null) {
                    _logger.Warn("FAILED retrieving an entry of type {0} - type is unknown!", request.Typename);
                    result.Success = false;
                    result.Errors.Add(new RemoteOperationError { Message = "Type is unknown" });
                    return MessageFormatter.CreateMessage(CurrentMessageVersion, MakeResponseTag(), result);
                }
                MethodInfo genericMethod = providerMethod.MakeGenericMethod(type);
                object entry = genericMethod.Invoke(Provider, new object[] { request.Oid, request.Fieldnames });
                if (entry is null) {
                    _logger.Warn("FAILED retrieving an entry of type {0} - DataProvider returned null!", request.Typename);
                    result.Success = true;
                    return MessageFormatter.CreateMessage(CurrentMessageVersion, MakeResponseTag(), result);
                }
                result.Result = entry;
                result.Success = true;
                return MessageFormatter.CreateMessage(CurrentMessageVersion, MakeResponseTag(), result);
            } catch (Exception ex) {
                _logger.Error(ex, "FAILED retrieving a single entry!");
                var error = new RemoteOperationError { Message = ex.Message };
                if (ex is COMException cex) { error.ComError = cex.ErrorCode; }
                result.Errors.Add(error);
                result.Success = false;
                return MessageFormatter.CreateMessage(CurrentMessageVersion, MakeResponseTag(), result);
            }
        }
        public Message GetTablename(Message requestMessage) {
            _logger.Debug("GetTablename()");
            LastAccess = DateTime.UtcNow;
            try {
                // The body is the bare type name string rather than a request object.
                var typename = requestMessage.GetBody<string>();
                MethodInfo providerMethod = typeof(IOrgDataProvider).GetMethod("GetTablename");
                Type type = Type.GetType(typename);
                if (type is null) {
                    _logger.Error("FAILED retrieving the type fpr {0}!", typename);
                    return Message.CreateMessage(CurrentMessageVersion, MakeResponseTag(), "");
                }
                MethodInfo genericMethod = providerMethod.MakeGenericMethod(type);
                // A null argument array is accepted for a parameterless method. The table name is
                // sent back as the body; on failure the body is an empty string.
                object tablename = genericMethod.Invoke(Provider, null);
                return Message.CreateMessage(CurrentMessageVersion, MakeResponseTag(), tablename);
            } catch (Exception ex) {
                _logger.Error(ex, "FAILED retrieving a tablename!");
                return Message.CreateMessage(CurrentMessageVersion, MakeResponseTag(), "");
            }
        }
        /// <summary>
        /// Builds the validator for a type, a set of field names and a culture, and returns it as
        /// JSON. An unknown type or a null validator yields an empty OrgDataTypeValidator carrying
        /// only the type name. Exceptions become a sender fault whose code is the exception's full
        /// type name.
        /// </summary>
        public Message GetValidator(Message requestMessage) {
            _logger.Debug("GetValidator()");
            LastAccess = DateTime.UtcNow;
            try {
                // A request without the format property counts as JSON, whose body is read as a
                // string. Any other format value means the body is read as a byte array.
                var request = (requestMessage.Properties.ContainsKey("braraVioFormat") ? requestMessage.Properties["braraVioFormat"].ToString() : "JSON") == "JSON"
                    ? MessageBodyBase<RemoteTypeValidatorRequest>.CreateFrom(requestMessage.GetBody<string>())
                    : MessageBodyBase<RemoteTypeValidatorRequest>.CreateFrom(requestMessage.GetBody<byte[]>());
                requestMessage.Close();
                var providerMethod = typeof(IOrgDataProvider).GetMethod("GetValidator", new[] { typeof(IEnumerable<string>), typeof(System.Globalization.CultureInfo) });
                var type = Type.GetType(request.Typename);
                if (type is null) {
                    _logger.Warn("FAILED creating type {0} - type is unknown!", request.Typename);
                    // These replies take the incoming message version directly, so they depend on
                    // a current OperationContext.
                    return Message.CreateMessage(OperationContext.Current.IncomingMessageVersion, MakeResponseTag(), new OrgDataTypeValidator { Typename = request.Typename });
                }
                var genericMethod = providerMethod.MakeGenericMethod(type);
                // CreateSpecificCulture turns a neutral culture into a specific one, for example
                // "en" into en-US. A null or unknown culture name throws, which ends in the fault
                // reply.
                var culture = System.Globalization.CultureInfo.CreateSpecificCulture(request.Culture);
                if (!(genericMethod.Invoke(Provider, new object[] { request.Fieldnames, culture }) is IOrgDataTypeValidator validator)) {
                    _logger.Warn("FAILED invoking 'GetValidator' for {0} - null returned!", type.Name);
                    return Message.CreateMessage(OperationContext.Current.IncomingMessageVersion, MakeResponseTag(), new OrgDataTypeValidator { Typename = request.Typename });
                }
                _logger.Debug("GetValidator({0}) returns {1}", request.Typename, validator);
                var validatorJson = validator.ToJson();
                var responseMessage = Message.CreateMessage(OperationContext.Current.IncomingMessageVersion, MakeResponseTag(), validatorJson);
                // Marks the body as JSON for the receiver.
                responseMessage.Properties.Add("braraVioFormat", "JSON");
                return responseMessage;
            } catch (Exception ex) {
                _logger.Error(ex, "FAILED retrieving the validator!");
                return Message.CreateMessage(MessageVersion.Default, FaultCode.CreateSenderFaultCode(new FaultCode(ex.GetType().FullName)), ex.Message, MakeResponseTag());
            }
        }
        /// <summary>
        /// Answers without touching LastAccess, so polling it does not count as activity.
        /// </summary>
        public bool IsAlive() { return true; }
        /// <summary>
        /// The body is the variable's name. The provider's value is returned as JSON marked by the
        /// format property, and a failure becomes a sender fault named after the exception type.
        /// </summary>
        public Message PersistedVariable(Message requestMessage) {
            _logger.Debug("PersistedVariable()");
            LastAccess = DateTime.UtcNow;
            try {
                var name = requestMessage.GetBody<string>();
                requestMessage.Close();
                var variable = Provider.PersistedVariable(name).ToJson();
                var responseMessage = Message.CreateMessage(CurrentMessageVersion, MakeResponseTag(), variable);
                responseMessage.Properties.Add("braraVioFormat", "JSON");
                return responseMessage;
            } catch (Exception ex) {
                _logger.Error(ex, "FAILED retrieving a Persisted Variable!");
                return Message.CreateMessage(CurrentMessageVersion, FaultCode.CreateSenderFaultCode(new FaultCode(ex.GetType().FullName)), ex.Message, MakeResponseTag());
            }
        }
        /// <summary>
        /// Uses the PersistedVariable action on both the normal and the fault reply. For example,
        /// MakeResponseTag("PersistedVariable") gives the prefix followed by
        /// "PersistedVariableResponse" instead of this method's own name.
        /// </summary>
        public Message PersistedVariableAsList(Message requestMessage) {
            _logger.Debug("PersistedVariable()");
            LastAccess = DateTime.UtcNow;
            try {
                var name = requestMessage.GetBody<string>();
                requestMessage.Close();
                var variable = JsonConvert.SerializeObject(Provider.PersistedVariableAsList(name));
                var responseMessage = Message.CreateMessage(CurrentMessageVersion, MakeResponseTag("PersistedVariable"), variable);
                responseMessage.Properties.Add("braraVioFormat", "JSON");
                return responseMessage;
            } catch (Exception ex) {
                _logger.Error(ex, "FAILED retrieving a Persisted Variable!");
                return Message.CreateMessage(CurrentMessageVersion, FaultCode.CreateSenderFaultCode(new FaultCode(ex.GetType().FullName)), ex.Message, MakeResponseTag("PersistedVariable"));
            }
        }
        /// <summary>
        /// Runs a search on an index for the given value, count, multi-index flag and field names.
        /// The result is returned as a JSON string with $type entries. An unknown type throws
        /// InvalidCastException into the catch, so it gives the same false body as a null result.
        /// </summary>
        public Message QuerySearchResult(Message requestMessage) {
            _logger.Debug("GetListShortcuts()");
            LastAccess = DateTime.UtcNow;
            try {
                var request = MessageFormatter.CreateFromMessage<RemoteListRequest>(requestMessage, false);
                requestMessage.Close();
                MethodInfo providerMethod = typeof(IOrgDataProvider).GetMethod("QuerySearchResult");
                var type = Type.GetType(request.Typename);
                if (type is null) {
                    _logger.Warn("FAILED creating type {0} - type is unknown!", request.Typename);
                    throw new InvalidCastException();
                }
                MethodInfo genericMethod = providerMethod.MakeGenericMethod(type);
                object qResult = genericMethod.Invoke(Provider, new object[] { request.Index, request.Value, request.Count, request.IsMultiIndex, request.Fieldnames });
                if (qResult is null) {
                    _logger.Warn("FAILED retrieving indexes for {0} - type is unknown!", request.Typename);
                    return Message.CreateMessage(CurrentMessageVersion, MakeResponseTag(), false);
                }
                var jsonresult = JsonConvert.SerializeObject(qResult, new JsonSerializerSettings { TypeNameHandling = TypeNameHandling.All });
                return Message.CreateMessage(CurrentMessageVersion, MakeResponseTag(), jsonresult);
            } catch (Exception ex) {
                _logger.Error(ex, "FAILED retrieving the list!");
                return Message.CreateMessage(CurrentMessageVersion, MakeResponseTag(), false);
            }
        }
        /// <summary>
        /// Saves one entity and returns the provider's IDataOperationResult as Result. When the
        /// save fails, the provider's errors are moved into the response's Errors. Exceptions
        /// report only their type name, plus the HRESULT for COM errors.
        /// </summary>
        public Message Save(Message requestMessage) {
            _logger.Debug("GetListShortcuts()");
            LastAccess = DateTime.UtcNow;
            var result = new RemoteOperationResult();
            try {
                var request = MessageFormatter.CreateFromMessage<RemoteSaveRequest>(requestMessage);
                MethodInfo providerMethod = typeof(IOrgDataProvider).GetMethod(nameof(IOrgDataProvider.Save));
                var type = Type.GetType(request.Typename);
                if (type is null) {
                    _logger.Warn("FAILED creating type {0} - type is unknown!", request.Typename);
                    throw new InvalidCastException();
                }
                MethodInfo genericMethod = providerMethod.MakeGenericMethod(type);
                // A Value that arrived as a JObject is converted to the requested type with
                // ToObject, so the provider receives a typed instance; any other value is passed
                // through unchanged.
                if (!(genericMethod.Invoke(Provider, new object[] { request.Value is JObject value ? value.ToObject(type) : request.Value }) is IDataOperationResult qResult)) {
                    _logger.Warn($"FAILED saving a {request.Typename}! - no result was returned");
                    // A missing or non-IDataOperationResult return is reported under the
                    // NullReferenceException type name.
                    result.Errors.Add(new RemoteOperationError { Message = string.Format("FAILED saving type {0}!", request.Typename), ExceptionTypename = typeof(NullReferenceException).AssemblyQualifiedName });
                    return MessageFormatter.CreateMessage(CurrentMessageVersion, MakeResponseTag(), result);
                }
                if (!qResult.Success) {
                    _logger.Warn($"FAILED saving a {request.Typename}!");
                    result.Result = qResult;
                    foreach (IDataOperationError error in qResult.Errors) {
                        result.Errors.Add(new RemoteOperationError(error));
                    }
                    // result.Result holds this same object, so clearing its errors keeps them from
                    // being serialized twice.
                    qResult.Errors.Clear();
                    return MessageFormatter.CreateMessage(CurrentMessageVersion, MakeResponseTag(), result);
                }
                result.Result = qResult;
                result.Success = true;
                return MessageFormatter.CreateMessage(CurrentMessageVersion, MakeResponseTag(), result);
            } catch (COMException cex) {
                _logger.Error(cex, "FAILED retrieving the list!");
                result.Errors.Add(new RemoteOperationError { ComError = cex.ErrorCode, ExceptionTypename = cex.GetType().AssemblyQualifiedName });
                return MessageFormatter.CreateMessage(CurrentMessageVersion, MakeResponseTag(), result);
            } catch (Exception ex) {
                _logger.Error(ex, "FAILED retrieving the list!");
                result.Errors.Add(new RemoteOperationError { ExceptionTypename = ex.GetType().AssemblyQualifiedName });
                return MessageFormatter.CreateMessage(CurrentMessageVersion, MakeResponseTag(), result);
            }
        }

        /// <summary>
        /// Falls back to MessageVersion.Default when no operation context exists, for example when
        /// a handler runs outside a service call.
        /// </summary>
        MessageVersion CurrentMessageVersion => OperationContext.Current != null
            ? OperationContext.Current.IncomingMessageVersion
            : MessageVersion.Default;
        /// <summary>
        /// Resolves and invokes a list method of the provider for a type name. The overload is
        /// chosen from the runtime types of the arguments only when none of them is null. For
        /// example, with args (oid, 10, null) there are two types for three arguments, so the
        /// lookup is by name alone, which throws if that name is overloaded.
        /// </summary>
        IListQueryResult GetListGeneric(string action, string typename, object[] args) {
            var argtypes = new List<Type>();
            if (args != null && args.Any()) {
                argtypes.AddRange(args.Where(p => p != null).Select(arg => arg.GetType()));
            }
            MethodInfo providerMethod = argtypes.Any() && argtypes.Count == args.Length
                ? typeof(IOrgDataProvider).GetMethod(action, argtypes.ToArray())
                : typeof(IOrgDataProvider).GetMethod(action);
            var type = Type.GetType(typename);
            if (type is null) {
                _logger.Warn("FAILED creating type {0} - type is unknown!", typename);
                // Callers rely on this throw to turn an unknown type into an error reply.
                throw new InvalidCastException();
            }
            MethodInfo genericMethod = providerMethod.MakeGenericMethod(type);
            // A null return passes through the cast as null. Any other object must implement
            // IListQueryResult, or the cast throws.
            return (IListQueryResult)genericMethod.Invoke(Provider, args);
        }
        /// <summary>
        /// CallerMemberName fills in the calling handler's name, so a call from Save yields the
        /// prefix followed by "SaveResponse".
        /// </summary>
        string MakeResponseTag([CallerMemberName] string name = null) {
            return string.Format("{0}{1}Response", NamespacePrefix, name);
        }

        /// <summary>
        /// One logger shared by all instances.
        /// </summary>
        private static readonly ILog _logger = LoggerExtensions.Logger(typeof(RemoteDataProvider));
        /// <summary>
        /// Kept per instance, so blocks cached by GetDocument are reachable only through
        /// GetDocumentPart on the same instance.
        /// </summary>
        private readonly OrgDocumentCache _cache = new OrgDocumentCache();
        public static string SerializationFormatter = "JSON";
    }
}
