/*
 * Loads an XML document and turns every "target" element, at any depth, into a Target appended to
 * Targets. Parsing more than once accumulates targets, because the list is never cleared.
 * ParseFromFile logs a missing file as a warning and other failures as errors, and rethrows both.
 * ErrorMessages is created lazily on first access and is not filled here.
 */
using log4net;
using braraVio.Common.Diagnostics;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.IO;
using System.Xml.Linq;

namespace braraVio.OdbPropertyManager.Model
{
  public class OrgDbPropertyReader
  {
    public ICollection<string> ErrorMessages => _errorMessages ?? ( _errorMessages = new Collection<string>() );

    public IEnumerable<Target> Targets => _targets;

    public void ParseFromFile( string path )
    {
      try
      {
        using (var file = new FileStream( path, FileMode.Open, FileAccess.Read, FileShare.Read ))
          ParseFromStream( file );
      }
      catch (FileNotFoundException)
      {
        _logger.Warn( "File not found '{0}'", path );
        throw;
      }
      catch (Exception e)
      {
        _logger.Error( e, "Failed parsing from file '{0}'", path );
        throw;
      }
    }

    public void ParseFromStream( Stream stream )
    {
      var document = XDocument.Load( stream );

      // A target missing its table or field throws partway through the loop, and targets already
      // added from this document stay in the list.
      foreach (var element in document.Descendants( "target" ))
        _targets.Add( Target.CreateFromXNode( element ) );
    }

    private ICollection<string> _errorMessages;

    private readonly IList<Target> _targets = new List<Target>();
    private static readonly ILog _logger = LoggerExtensions.Logger(typeof(OrgDbPropertyReader));
  }
}
