using System;
using braraVio.Data.Contracts;
using braraVio.Data.Contracts.ComponentModel;
using braraVio.Data.Contracts.Diagnostics;
using braraVio.Data.Contracts.Entity;

namespace braraVio.Metadata.Contracts
{
    /// <summary>
    /// Blobs can be used to store textual or binary information to be referenced from other elements in the same dadaset; particularly, for descriptions, comments and memo-type fields, where no length is specified.
    /// </summary>
    public interface IBinaryObject : IDataEntityBase, IDataModificationInfo, IDataCreationInfo
    {
        /// <summary>
        /// Returns any comments entered by the user describing the function.
        /// </summary>
        /// <example>
        /// Data type: property string
        /// </example>
        /// <value>The comment.</value>
        string Comment
        {
            // Free text for users; it has no effect on content.
            get; set;
        }

        /// <summary>
        /// Gets the content of the object.
        /// </summary>
        /// <value>The content.</value>
        /// <preconditions>
        ///  The file pointer is at the header of the object (i.e. it has been opened).
        /// </preconditions>
        /// <postconditions>
        ///  File pointer is unchanged.
        ///    
        ///  > NOTE: This method must be called to determine the size and content type (image, binary, or text)
        ///  of the object before calling the read method.
        ///
        ///       A Caution:     If an object is open for editing and is locked (if editing is permitted), either in sequential
        ///                      or mixed store, a write command in a sort/import event will return immediate success. A read operation
        ///                      after could return correct information if issued in the same process, but false information
        ///                      if issued by a different process. Use this command only after the object has been written
        ///                      and correct information is necessary.
        /// </postconditions>
        /// <exception cref="UnauthorizedAccessException"><para>One of the permission lists assigned to the binary object does not permit read access.</para></exception>
        /// <exception cref="PermissionDeniedException"><para>You do not have any corporate access to the specified binary object.</para></exception>
        object Content
        {
            // Typed as object because the content may be image, binary or text; per the remarks,
            // read it first to learn size and kind before calling Read.
            get;
        }

        /// <summary>
        /// Gets the display name in METADATA for a specific binary.
        /// This report name will be lowercased. Underscores are converted to blanks. 
        /// Non-alphabetic characters will be replaced.
        /// </summary>
        /// <value>The display name.</value>
        string DisplayName
        {
            // Derived from the name and read-only; the remarks describe lowercasing and
            // underscores becoming blanks.
            get;
        }

        /// <summary>
        /// Gets a value indicating whether this instance is string.
        /// </summary>
        /// <value><c>true</c> if this instance is string; otherwise, <c>false</c>.</value>
        /// <preconditions>
        /// Binary object has been written.
        /// </preconditions>
        /// <postconditions>
        /// File pointer at header of object.
        /// </postconditions>
        bool IsString
        {
            // Per the remarks, only meaningful once the object has been written.
            get;
        }

        /// <summary>
        /// Gets or sets the length. This value can be zero.
        /// </summary>
        /// <value>The length.</value>
        /// <preconditions>
        ///  File pointer is at header of object. To read the header record, the object must be open;
        ///  furthermore, images are output in sequential or mixed stores as they are requested for display;
        ///  the header record of an image object may not be output until after the image is displayed.
        ///
        ///   You want to be sure you read the header record before reading an image!
        ///
        ///   Command must be run in a distribution event.
        /// </preconditions>
        /// <postconditions>
        ///  File pointer is at header of object or after header in read or write operation.
        /// </postconditions>
        int Length
        {
            // Zero is a valid length, so do not treat zero as "not loaded".
            get; set;
        }

        /// <summary>
        /// Gets or sets the read permission.
        /// </summary>
        /// <value>The read permission.</value>
        IPermission ReadPermission
        {
            // Read access is checked against this permission; the Content remarks describe the
            // exception when it denies access.
            get; set;
        }

        #region Title Properties

        /// <summary>
        /// Gets or sets the static title.
        /// </summary>
        /// <value>The static title of the field descriptor.</value>
        string StaticTitle
        {
            // The settable title; Title is read-only and TitleExpression is settable separately.
            get; set;
        }

        /// <summary>
        /// Gets the title.
        /// </summary>
        /// <value>The title of the field descriptor.</value>
        string Title
        {
            // Read-only here, unlike IExpression.Title which is settable.
            get;
        }

        /// <summary>
        /// Settable alongside StaticTitle; no documentation is given here for how it relates to
        /// Title.
        /// </summary>
        string TitleExpression
        {
            get; set;
        }

        #endregion

        /// <summary>
        /// Gets or sets the write permission.
        /// </summary>
        /// <value>The write permission.</value>
        IPermission WritePermission
        {
            get; set;
        }

        /// <summary>
        /// Gets the properties.
        /// </summary>
        /// <value>The properties.</value>
        new IDataProperties Properties
        {
            // Hides the base Properties with the richer IDataProperties type; callers through the
            // base interface get the base member.
            get;
        }

        /// <summary>
        /// Locks this instance.
        /// </summary>
        /// <preconditions>
        /// File is open. If you just want to lock the object and immediately unlock it, consider using this command in an events transform prompt instead.
        /// </preconditions>
        /// <postconditions>
        /// None.
        /// </postconditions>
        void Lock();

        /// <summary>
        /// Gets a value indicating whether [locked by].
        /// </summary>
        /// <value><c>null</c> if file not locked or not accessible; otherwise the user id who has locked the file.</value>
        /// <preconditions>
        /// File is open.
        ///
        /// If you just want to lock the object and immediately unlock it, consider using this command in an events transform
        ///  prompt instead.
        /// </preconditions>
        /// <postconditions>
        /// None.
        /// </postconditions>
        Guid? LockedBy
        {
            // Null means not locked or not accessible, so null alone does not prove the object is
            // free.
            get;
        }

        /// <summary>
        /// Reads binary objects that are preceded by a CHAR header ([OPTION BINARY]).
        /// </summary>
        /// <param name="offset">one digit beyond the previous field, or beyond the header record.</param>
        /// <param name="length">character count starting from offset; when reading images or printable objects, length is maximum characters.</param>
        /// <returns>Content of the object.</returns>
        /// <preconditions>
        /// File pointer is at header of current binary object.
        ///
        ///  You can use the content method to set the offset and length properties before you read the object.
        ///
        ///  To transfer binary objects to another dataset, the receiving dataset structure must either contain this object
        ///  or the option [UNRECOGNIZED] must be used.
        /// </preconditions>
        /// <postconditions>
        /// File pointer remains at the header record.
        /// </postconditions>
        string Read(int offset, int length);

        /// <summary>
        /// Read objects without doing any conversions of character sets.
        /// </summary>
        /// <param name="offset">Offset in the binary object.</param>
        /// <param name="length">Fixed length of the object.</param>
        /// <returns> Data from the binary object at the specified offset converted to a character string.</returns>
        byte[] ReadBytes(int offset, int length);

        /// <summary>
        /// Unlocks this instance.
        /// </summary>
        /// <preconditions>
        ///  File is open and locked by current user.
        /// </preconditions>
        /// <postconditions>
        ///  None.
        ///  <para class="Caution">A Caution: Ii a read command follows a write command for the same field, false results may occur.
        /// </para>
        /// </postconditions>
        void Unlock();

        /// <summary>
        /// Writes the binary object of the specified length to the specified offset.
        /// </summary>
        /// <param name="offset">one digit beyond the previous field, or beyond the header record.</param>
        /// <param name="length">character count starting from offset; when reading images or printable objects, length is maximum characters.</param>
        /// <param name="data">character/binary/image data.</param>
        /// <preconditions>
        /// User has permission to write to the object; permission is determined by read and write permission fields in header record.
        ///
        ///  File must be open for a mixed or sequential store [OPEN].
        ///
        ///  An open file must not have the header record locked by any user, including the current user, to write to that file.
        ///
        ///  File pointer is at header of current binary object.
        /// </preconditions>
        /// <postconditions>
        /// File pointer is left at header record.
        /// </postconditions>
        void Write(int offset, int length, string data);

        /// <summary>
        /// Writes the bytes.
        /// </summary>
        /// <param name="data">Contains the data.</param>
        void WriteBytes(ref byte[] data);
    }
}
