/*
 * Copies a database-server core function's name and parsed object id into a read-only
 * parser-contract object.
 */
using System;

using braraVio.Core.Parser.Contracts;
using braraVio.Interop.DbServer;

namespace braraVio.Core.Interop.Model
{
  public class CoreFunction : ICoreFunction
  {
    public string Name { get; }
    public Guid ObjectId { get; }

    public CoreFunction(braraVio.Interop.DbServer.CoreFunction function)
    {
      Name = function.Name;

      // Guid.Parse throws here if the id string is null or not a valid Guid.
      ObjectId = Guid.Parse(function._Oid);
    }
  }
}
