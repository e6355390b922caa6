using System;
using System.Collections.Generic;
using braraVio.CRM.Model;

namespace braraVio.CRM.OneNote
{
    /// <summary>
    /// Diese Klasse kapselt die Optionen bei der Abgabe einer Anschriftenkarte.
    /// </summary>
    public class RecordCardOptions
    {
        /// <summary>
        /// Dieses Property enthält die ID des in OneNote aktuell gewählten Abschnitts, wenn sie zur Verfügung steht.
        /// </summary>
        public string CurrentOneNoteSection { get; set; }

        /// <summary>
        /// Dieses Property enthält den Ort und die Adresszeile der aktuellen Postanschrift.
        /// </summary>
        public string CurrentAddress { get; set; }

        /// <summary>
        /// Dieses Property enthält einen Schalter, der angibt, ob Anschriften aller oder nur der markierten Institutionen ausgewertet
        /// werden sollen.
        /// </summary>
        public bool MarkedAddresses { get; set; }

        /// <summary>
        /// Dieses Property enthält einen Schalter für das Anzeigen der aktuellen (im Erfassungsformular des braraVio CRM eingetragenen) Personen
        /// in der Anschriftenkarte.
        /// </summary>
        public bool ShowContacts { get; set; }

        /// <summary>
        /// Dieses Property enthält einen Schalter für das Anzeigen der bereits ausgeschiedenen (im Erfassungsformular des braraVio CRM eingetragenen)
        /// Personen in der Anschriftenkarte.
        /// </summary>
        public bool ShowRetiredContacts { get; set; }

        /// <summary>
        /// Dieses Property enthält einen Schalter für das Anzeigen der durchzuführenden Vorgänge in der Anschriftenkarte.
        /// </summary>
        public bool ShowActivities { get; set; }

        /// <summary>
        /// Dieses Property enthält die auszuwertenden Vorgänge für die Anschriftenkarte.
        /// </summary>
        public List<Process> ProcessList { get; set; }

        /// <summary>
        /// Dieses Property enthält einen Schalter für das Anzeigen der geplanten (im Erfassungsformular für Vorgänge des CRM 
        /// als Muss-/Kann-Vorgaben eingetragenen) Tätigkeiten in der Anschriftenkarte.
        /// </summary>
        public bool ShowParticularActivityTypes { get; set; }

        /// <summary>
        /// Dieses Property enthält die ausgewählten Tätigkeiten.
        /// </summary>
        public List<ActivityType> ActivityTypes { get; set; }

        /// <summary>
        /// Dieses Property enthält einen Schalter für das Anzeigen der bereits durchgeführten (im Erfassungsformular des CRM
        /// bei Vorgängen eingetragenen) Tätigkeiten in der Anschriftenkarte.
        /// </summary>
        public bool FilterActivitiesByDate { get; set; }

        /// <summary>
        /// Dieses Property enthält das Datum, ab wann die bereits durchgeführten (im Erfassungsformular des CRM bei Vorgängen eingetragenen) 
        /// Tätigkeiten in der Anschriftenkarte gezeigt werden sollen.
        /// </summary>
        public DateTime ActivitiesSince { get; set; }

        /// <summary>
        /// Dieses Property enthält einen Schalter für das Anzeigen des Beschreibungstextes (das im Erfassungsformular des CRM bei Vorgängen eingetragene 
        /// Memo-Feld) der bereits durchgeführten Tätigkeiten in der Anschriftenkarte.
        /// </summary>
        public bool ShowActivityMemos { get; set; }

        /// <summary>
        /// Dieses Property enthält einen Schalter für das Erzeugen von Hyperlinks in der Anschriftenkarte.
        /// </summary>
        public bool CreateHyperlinks { get; set; }

        /// <summary>
        /// Dieses Property enthält ein informatives Element, welches den Zustand der Anschriftenkartenerzeugung beschreibt.
        /// </summary>
        public string State { get; set; }
    }
}
