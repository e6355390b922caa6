using System;
using System.Runtime.InteropServices;

namespace braraVio.CRM.OneNote
{
    /// <summary>
    /// Mit dieser Klasse werden Methoden der .NET-Laufzeit für andere Winwdows-Anwendungen freigegeben. Das sind alle Methoden,
    /// die in der Komponente IComInterface beschrieben werden.
    /// </summary>
    [ComVisible(true), Guid("4A6B2BF8-88DE-4272-8F5A-8968F8605B93"), ClassInterface(ClassInterfaceType.None), ProgId("braraVio.CRM.OneNote.ComInterface")]
    public class ComInterface : IComInterface
    {
        #region private Felder

        /// <summary> 
        /// Dieses Feld enthält das Objekt, welches die Anschriftenkarte zusammenstellt.
        /// </summary>
        private DbRepository _repository;

        #endregion

        #region Membermethoden

        /// <summary>
        /// Diese Methode erstellt eine neue Anschriftenkarte.
        /// </summary>
        /// <param name="orgData">Das Application-Objekt aus braraVio.Interop.Data.</param>
        public void AddNote(braraVio.Interop.Data.Application orgData)
        {
            // Each call builds a new repository from the given orgData, so no state is kept
            // between COM calls.
            Initialize(orgData);

            // Die Anschriftenkarte wird erzeugt.
            _repository.AddRecordCard();
        }

        /// <summary>
        /// Diese Methode erstellt einen neuen Vorgangseintrag.
        /// </summary>
        /// <param name="orgData">Das Application-Objekt aus braraVio.Interop.Data.</param>
        public void AddActivity(braraVio.Interop.Data.Application orgData)
        {
            Initialize(orgData);
            // Like AddNote, this needs a non-null orgData, or Initialize throws before anything is
            // created.
            _repository.AddActivity();
        }
        #endregion

        #region private Methoden

        /// <summary>
        /// Diese Methode initialisiert das Repository für die Ablage der erstellten Anschriftenkarte.
        /// </summary>
        /// <param name="orgData">Das orgData-Object.</param>
        private void Initialize(braraVio.Interop.Data.Application orgData)
        {
            // A null orgData stops the call with an ArgumentNullException that the COM caller
            // receives, and the earlier repository is kept.
            if (orgData == null)
                throw new ArgumentNullException(nameof(orgData));

            // The new repository replaces the previous one on every call.
            _repository = new DbRepository(orgData);
        }

        #endregion
    }
}
