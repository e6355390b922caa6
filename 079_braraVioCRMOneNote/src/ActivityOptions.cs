namespace braraVio.CRM.OneNote
{
    /// <summary>
    /// Diese Klasse kapselt die Optionen beim Anlegen eines neuen Activity-Eintrags.
    /// </summary>
    public class ActivityOptions
    {
        /// <summary>
        /// Dieses Property enthält die ID des in OneNote aktuell gewählten Abschnitts, wenn sie zur Verfügung steht.
        /// </summary>
        public string CurrentOneNoteSection { get; set; }

        /// <summary>
        /// Dieses Property enthält einen Schalter für das Anlegen einer neuen Seite auf dem gewählten Abschnitt.
        /// </summary>
        public bool NewPage { get; set; }
    }
}
