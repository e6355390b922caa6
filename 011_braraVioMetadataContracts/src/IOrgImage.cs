using System;
using braraVio.Data.Contracts.Entity;

namespace braraVio.Metadata.Contracts
{
    /// <summary>
    /// An braravio image entity wrapper.
    /// </summary>
    public interface IOrgImage : IDataEntityBase, IDataModificationInfo, IDataCreationInfo
    {
        /// <summary>
        /// Another text form of the image bytes; whether it is kept in step with ImageData is left
        /// to the implementation.
        /// </summary>
        string Base64Data
        {
            get; set;
        }

        /// <summary>
        /// The binary data of the image.
        /// </summary>
        /// <value>
        /// The image data.
        /// </value>
        /// <exception cref="!:OrgDataException">Check the inner exception.</exception>
        /// <exception cref="!:OrgDataException">
        ///  Either write or read access required to the binary object referenced.
        /// </exception>
        /// <exception cref="PermissionDeniedException">
        ///  One of the permission lists assigned to the binary object does not permit write access.
        /// </exception>
        /// <exception cref="!:OrgDataException">
        /// The Binary Object to be deleted has other reference(s) and is checked for a foreign key relationship; deletion is disallowed until all
        /// foreign key references are removed.
        /// </exception>
        byte[] ImageData
        {
            get; set;
        }

        /// <summary>
        /// Size of the image in bytes.
        /// </summary>
        /// <value>Size of the image.</value>
        int ImageSize
        {
            // Settable on its own, so nothing here guarantees it equals ImageData.Length.
            get; set;
        }

        /// <summary>
        /// Type of the image being stored.
        /// </summary>
        /// <value>The type of the image.</value>
        ImageType ImageType
        {
            get; set;
        }

        /// <summary>
        /// Kept apart from ImageType.
        /// </summary>
        string Extension
        {
            get; set;
        }
    }
}
