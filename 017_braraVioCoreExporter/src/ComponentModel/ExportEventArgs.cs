/*
 * Event payload holding a count, name and type; each constructor sets only its own arguments,
 * leaving the rest null or zero, and the public setters allow later changes.
 */
using System;

namespace braraVio.Core.Exporter.ComponentModel
{
    public class ExportEventArgs : EventArgs
    {
        public int Count { get; set; }
        public string Name { get; set; }
        public Type Type { get; set; }

        public ExportEventArgs(string name) =>
            Name = name;

        public ExportEventArgs(Type type) =>
            Type = type;

        public ExportEventArgs(Type type, string name)
        {
            Name = name;
            Type = type;
        }

        /// <summary>
        /// The only constructor that sets Count.
        /// </summary>
        public ExportEventArgs(Type type, string name, int count)
        {
            Count = count;
            Name = name;
            Type = type;
        }
    }
}
