using braraVio.Common.Contracts.Json;
using braraVio.Data.Contracts.Entity;
using braraVio.Metadata.Contracts;

namespace braraVio.Metadata.Public.Model
{
    /// <summary>
    /// Provides an object which can be used to activate an braraVio database object.
    /// </summary>
    public interface IOrgDocument 
        :IDataEntityBase, IJsonSerializable
    {
        /// <summary>
        /// Gets the <see cref="IFieldDescriptor" /> object that is associated with the object.
        /// </summary>
        /// <value>
        /// The <see cref="IFieldDescriptor" /> object that is associated with the object.
        /// </value>
        IFieldDescriptor Field { get; }

        /// <summary>
        /// Assigns a host application name.
        /// </summary>
        /// <value>
        /// The host application name.
        /// </value>
        string HostAppName { set; }

        /// <summary>
        /// Is this object opened by another session.
        /// </summary>
        /// <value>
        /// <c>true</c> if [is open in other session]; otherwise, <c>false</c>.
        /// </value>
        bool IsOpenInOtherSession { get; }

        bool IsUrl { get; }

        /// <summary>
        /// Gets the display name.
        /// </summary>
        /// <value>
        /// The display name.
        /// </value>
        string LinkName { get; }

        IUser Owner { get; set; }

        string PackedFileName { get; }

        object Picture { get; }

        string ProgId { get; }

        int Size { get; }

        string Text { get; }

        OrgDbDocTypesEnum Type { get; }

        string UserClassId { get; }

        string UserType { get; }

        IOrgVerbs Verbs { get; }

        bool Visible { get; }
        IOrgDocument Clone();
        void Close();
        void DoVerb(OrgDbStdVerbsEnum verbId = OrgDbStdVerbsEnum.ORGDB_STDVERB_PRIMARY, OrgDbDoVerbEnum options = OrgDbDoVerbEnum.ORGDB_DOVERB_NORMAL, int hwnd = 0);
        string GetDefaultExtension(OrgDbDocSaveAsEnum options = OrgDbDocSaveAsEnum.ORGDB_DOCSAVEAS_FILE);
        byte[] ReadData(int offset, int length);
        byte[] ReadHeader();
        void Refresh();
        void SaveAs(string fileName, OrgDbDocSaveAsEnum options = OrgDbDocSaveAsEnum.ORGDB_DOCSAVEAS_FILE);
    }
    /// <summary>
    /// Defines valid document types.
    /// </summary>
    public enum OrgDbDocTypesEnum
    {
        ORGDB_DOC_EMBEDDED,
        ORGDB_DOC_LINKED,
        ORGDB_DOC_PACKED
    }
    /// <summary>
    /// Provides an enumeration with valid standard verbs.
    /// </summary>
    public enum OrgDbStdVerbsEnum
    {
        ORGDB_STDVERB_DISCARDUNDOSTATE = -6,
        ORGDB_STDVERB_INPLACEACTIVATE = -5,
        ORGDB_STDVERB_UIACTIVATE = -4,
        ORGDB_STDVERB_HIDE = -3,
        ORGDB_STDVERB_OPEN = -2,
        ORGDB_STDVERB_SHOW = -1,
        ORGDB_STDVERB_PRIMARY = 0,
    }
    /// <summary>
    /// Provides an enumeration with activation options for an object.
    /// </summary>
    public enum OrgDbDoVerbEnum
    {
        ORGDB_DOVERB_NORMAL,
        ORGDB_DOVERB_READWRITE,
        ORGDB_DOVERB_READONLY
    }
    public enum OrgDbDocSaveAsEnum
    {
        ORGDB_DOCSAVEAS_FILE,
        ORGDB_DOCSAVEAS_SHORTCUT
    }
}
