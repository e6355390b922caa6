/*
 * Runs SQL script files against the database named in a connection string, each file in its own
 * transaction. Execute gets its file list either from the script folder, found through the
 * registry, or from the selected entries of the cached list that GetScriptList builds. Each file
 * must carry a trailing signature block that CheckCertificate verifies. Only then is the
 * database-name placeholder replaced and the text split into GO batches for ExecuteScript. Errors
 * are reported through OnUserMessage rather than thrown to the caller.
 */
using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using log4net;
using Microsoft.Win32;
using braraVio.Common.Crypto;
using braraVio.Common.Diagnostics;
using braraVio.Common.Extensions;
using braraVio.SqlExport.Engine.Model;

namespace braraVio.SqlExport.Engine.Controllers
{
  public class ScriptController : ControllerBase
  {
    /// <summary>
    /// Replaced by the database name only after the signature check passes, so the signature covers
    /// the text that still contains the placeholder.
    /// </summary>
    private const string _namePlaceholder = "<<SQL-ORG-DB-NAME>>";
    private static readonly ILog _logger = typeof(ScriptController).Logger();
    private readonly string _connectionString;
    private readonly string _sqlDatabase;
    /// <summary>
    /// Static, so the cached list and its selection flags are shared by all instances.
    /// </summary>
    private static List<ScriptInformation> _scriptList = null;

    /// <see cref="ControllerBase.Logger"/>
    protected override ILog Logger => _logger;

    public void Execute(bool initialScripts = false)
    {
      try
      {
        List<string> sqlScripts = new List<string>();

        // If the list has never been loaded, every file in the regular folder runs, not just a
        // selection; initialScripts always reads the Initial subfolder.
        if (_scriptList == null || initialScripts)
        {
          string folder = GetScriptFolder(initialScripts);
          if (string.IsNullOrEmpty(folder))
          {
            OnUserMessage("Ordner mit SQL Skripten konnte nicht ermittelt werden!",
              Data.Contracts.ComponentModel.UserMessageSeverity.Error);
            return;
          }

          if (!Directory.Exists(folder))
          {
            OnUserMessage($"Ordner '{folder}' wurde nicht gefunden!",
              Data.Contracts.ComponentModel.UserMessageSeverity.Error);
            return;
          }

          OnUserMessage($"Ordner '{folder}' wird durchsucht...", Data.Contracts.ComponentModel.UserMessageSeverity.Info);

          sqlScripts = Directory.EnumerateFiles(folder, "*.sql").ToList();
          OnUserMessage($"{sqlScripts.Count} Datei(en) gefunden.", Data.Contracts.ComponentModel.UserMessageSeverity.Info);
        }
        else
        {
          _scriptList.Where(s => s.IsSelected).ForEach(script => sqlScripts.Add(script.Path));
        }
        // Mit den Skripten arbeiten

        foreach (string file in sqlScripts)
        {
          // ExecuteScriptFile catches its own errors, so a failing file does not stop the ones
          // after it.
          ExecuteScriptFile(file);
        }
      }

      catch (Exception e)
      {
        OnUserMessage("Fehler: " + e.Message, Data.Contracts.ComponentModel.UserMessageSeverity.Error);
      }
    }

    public static List<ScriptInformation> GetScriptList()
    {
      // An empty cached list counts as not loaded, so a later call searches the folder again.
      if (_scriptList != null && _scriptList.Count > 0)
      {
        return _scriptList;
      }
      
      // New instance
      _scriptList = new List<ScriptInformation>();
      string folder = GetScriptFolder(false);
      if (string.IsNullOrEmpty(folder) || !Directory.Exists(folder))
      {
        return _scriptList;
      }

      _scriptList.AddRange(Directory.EnumerateFiles(folder, "*.sql")
        .Select(file => new ScriptInformation
        {
          Path = file,
          Name = Path.GetFileName(file),
        }));

      return _scriptList;
    }

    private void ExecuteScriptFile(string sqlScriptFile)
    {
      try
      {
        OnUserMessage("Bearbeite: " + Path.GetFileName(sqlScriptFile), Data.Contracts.ComponentModel.UserMessageSeverity.Info);

        string text = File.ReadAllText(sqlScriptFile);
        
        // A file without a valid signature is skipped with a warning and nothing from it is
        // executed.
        if (CheckCertificate(text))
        {
          text = text.Replace(_namePlaceholder, _sqlDatabase);
          
          ExecuteScript(text);
        }
        else
        {
          OnUserMessage("Zertifikat konnte nicht validiert werden!", Data.Contracts.ComponentModel.UserMessageSeverity.Warning);
        }
        
      }
      catch (Exception e)
      {
        OnUserMessage("Fehler: " + e.Message, Data.Contracts.ComponentModel.UserMessageSeverity.Error);
      }
    }

    private void ExecuteScript(string script)
    {
      using (var conn = new SqlConnection(_connectionString))
      {
        // A newly constructed SqlConnection is closed, so this is true here and the connection is
        // opened and later closed by this method.
        bool opened = (conn.State != System.Data.ConnectionState.Open);

        try
        {
          if (opened)
          {
            conn.Open();
          }

          // Open or BeginTransaction failures are outside the inner catch and reach the catch in
          // ExecuteScriptFile.
          SqlTransaction trans = conn.BeginTransaction();
          var statements = SplitSqlStatements(script).ToArray();

          try
          {
            var cmd = conn.CreateCommand();
            cmd.CommandType = System.Data.CommandType.Text;
            cmd.Transaction = trans;

            // All batches share one command and one transaction, so one failing batch rolls back
            // every earlier batch from the same file.
            foreach (string sql in statements)
            {
              _logger.Debug("Executing: " + sql);
              
              cmd.CommandText = sql;
              cmd.ExecuteNonQuery();
            }
            trans.Commit();
          }

          catch (Exception e)
          {
            OnUserMessage("Fehler: " + e.Message, Data.Contracts.ComponentModel.UserMessageSeverity.Error);
            OnUserMessage("Änderungen aus dieser Skriptdatei werden zurückgesetzt." + Environment.NewLine, Data.Contracts.ComponentModel.UserMessageSeverity.Info);
            trans.Rollback();
          }
        }

        finally
        {
          if (opened)
          {
            conn.Close();
          }
        }
      }

    }

    public ScriptController(ControllerBase exportRunner, string connectionString) : base(exportRunner.Options)
    {
      var connection = new SqlConnectionStringBuilder { ConnectionString = connectionString };

      // Keeps the catalog name for the placeholder replacement; the connection string is stored in
      // the builder's normalized form.
      _sqlDatabase = connection["initial catalog"].ToString();
      _connectionString = connection.ConnectionString;
    }

    /// <summary>
    /// The regex ignores pattern whitespace and matches GO alone on a line, in any case, optionally
    /// followed by a -- comment. For example "CREATE TABLE T(x int)\nGO\nINSERT INTO T VALUES(1)"
    /// yields two trimmed batches, and whitespace-only pieces are dropped.
    /// </summary>
    private static IEnumerable<string> SplitSqlStatements(string sqlScript)
    {
      // Split by "GO" statements
      return Regex.Split(
        sqlScript,
        @"^\s*GO\s* (?: $ | \-\- .*$)",
        RegexOptions.Multiline | RegexOptions.IgnorePatternWhitespace | RegexOptions.IgnoreCase)
        // Remove empties, trim
        .Where(x => !string.IsNullOrWhiteSpace(x)).Select(x => x.Trim());
    }

    private static bool CheckCertificate(string fileText)
    {
      try
      {
        // A marker that is missing or at position 0 fails the check.
        var end = fileText.LastIndexOf("/* **", StringComparison.Ordinal);
        if (end <= 0)
        {
          return false;
        }

        var text = fileText.Substring(0, end).TrimEnd(new char[] {'\n', '\r' });
        var cert = fileText.Substring(end + 1);
        
        var hash = cert.Substring(cert.IndexOf("\n", StringComparison.Ordinal) + 1)
                      .TrimEnd('\n', '\r', '*', '/');

        return PasswordHashProvider.VerifyPassword(text, hash);
      }
      catch (Exception e)
      {
        Console.WriteLine(e.Message);
      }
        
      return false;
    }

    private static string GetScriptFolder(bool initialScripts)
    {
      var scriptFolder = string.Empty;
      using (RegistryKey myKey = Registry.ClassesRoot.OpenSubKey(Environment.Is64BitOperatingSystem
               ? @"WOW6432Node\CLSID\{814C1295-C409-4F53-B97F-EA53E739236F}\LocalServer32"
               : @"CLSID\{814C1295-C409-4F53-B97F-EA53E739236F}\LocalServer32", false))
      {
        if (myKey == null)
        {
          return scriptFolder;
        }

        // Reads the default value of the LocalServer32 key, which must name an existing file. For
        // example "C:\App\bin\server.exe" gives the parent of "C:\App\bin", so the folder is
        // "C:\App\Scripts" or "C:\App\Scripts\Initial".
        scriptFolder = myKey.GetValue("").ToString();
        if (!File.Exists(scriptFolder))
        {
          return string.Empty;
        }
        
        scriptFolder = Directory.GetParent(Path.GetDirectoryName(scriptFolder) ?? throw new DirectoryNotFoundException("braraVio installation directory not found!"))?.FullName + @"\Scripts";
        if (initialScripts)
        {
          scriptFolder += @"\Initial";
        }

        return scriptFolder;
      }
    }

  }
}
