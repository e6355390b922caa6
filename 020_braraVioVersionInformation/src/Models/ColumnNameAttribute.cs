/*
 * A column-header attribute: the names "Module", "Version", "Date" and "Path" become localized
 * resource text, and any other name, such as "ProgId", is used unchanged.
 */
using System;

using braraVio.Version.Information.Properties;

namespace braraVio.Version.Information.Models;

internal class ColumnNameAttribute : Attribute
{
    public ColumnNameAttribute(string name)
    {
        Name = name switch
               {
                   "Module" => Resources.Column_Module,
                   "Version" => Resources.Column_Version,
                   "Date" => Resources.Column_Date,
                   "Path" => Resources.Column_Path,
                   _ => name
               };
    }

    public string Name { get; set; }
}
