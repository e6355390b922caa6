/*
 * Event data that carries the full path of a file to be saved and, optionally, an integer location
 * for it. The one-argument constructor never sets LocationToSave, so it stays at the int default
 * of 0.
 */
using System;
using braraVio.AddOns.Dms.DirectScan.GuiLibrary;

namespace braraVio.AddOns.Dms.DirectScan.GuiLibrary
{
    public class SaveDocumentToDatabaseEventArgs:EventArgs
    {
        public SaveDocumentToDatabaseEventArgs(string fullpathOfFileToSave)
        {
            FullpathOfFileToSave=fullpathOfFileToSave;
        }

        public SaveDocumentToDatabaseEventArgs(string fullpathOfFileToSave, int locationToSave)
        {
            FullpathOfFileToSave = fullpathOfFileToSave;
            LocationToSave = locationToSave;
        }

        private string fullpathOfFileToSave;
        public string FullpathOfFileToSave
        {
            get { return fullpathOfFileToSave; }
            set { fullpathOfFileToSave = value; }
        }

        /// <summary>
        /// When the one-argument constructor was used this is 0, which cannot be told apart from an
        /// explicit location of 0.
        /// </summary>
        private int locationToSave;

        public int LocationToSave
        {
            get { return locationToSave; }
            set { locationToSave = value; }
        }
    }
}
