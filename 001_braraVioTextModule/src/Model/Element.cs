namespace braraVio.TextModule.Model
{
    /// <summary>
    /// Diese Klasse repräsentiert die Gruppe und die Textbausteine
    /// </summary>
    public class Element
    {
        #region Konstruktoren
        /// <summary>
        /// Standardkonstruktor
        /// </summary>
        internal Element()
        {

        }
        #endregion Konstruktoren

        #region Eigenschaften
        /// <summary>
        /// Ruft den Namen der Gruppe ab
        /// </summary>
        public string Gruppe { get; set; }

        /// <summary>
        /// Ruft die ID der Gruppe ab
        /// </summary>
        public string GruppeID { get; set; }

        /// <summary>
        /// Ruft die Bezeichnung des Textbausteins ab
        /// </summary>
        public string Bezeichnung { get; set; }

        /// <summary>
        /// Ruft den Text (HTML oder Klartext) des Textbausteins ab
        /// </summary>
        public string Text { get; set; }
        #endregion Eigenschaften

    }
}
