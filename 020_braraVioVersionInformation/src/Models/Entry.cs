/*
 * Holds one grid row: a module's name, ProgId, version text and file details. When a file can't be
 * read, Version holds a message and DateTime stays null.
 */
using System;

namespace braraVio.Version.Information.Models;

internal class Entry
{

    [ColumnName("Module")] public string Name { get; set; }

    [ColumnName("ProgId")] public string ProgId { get; set; }

    [ColumnName("Version")] public string Version { get; set; }

    [ColumnName("Date")] public DateTime? DateTime { get; set; }

    [ColumnName("Path")] public string Path { get; set; }

    public Entry(string name)
    {
        this.Name = name;
    }

    public Entry(string name, string progId, string version, DateTime? dateTime, string path)
    {
        Name = name;
        ProgId = progId;
        Version = version;
        DateTime = dateTime;
        Path = path;
    }
}
