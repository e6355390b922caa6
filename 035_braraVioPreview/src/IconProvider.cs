/*
 * Turns preview view models and bitmaps into WPF ImageSource icons. GetImage(IViewModelBase) tries
 * the cases in a fixed order. Empty and error models, and linked documents that cannot be
 * accessed, get the not-found bitmap. URLs get the shell icon of a temporary .url file, and linked
 * documents get the shell icon of a temporary .lnk shortcut. Anything else gets a per-extension
 * icon cached in a static dictionary. System.Drawing images become WPF images by encoding them to
 * an in-memory PNG.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Text;
using System.Windows.Media;
using IWshRuntimeLibrary;
using log4net;
using braraVio.Interop.Data;
using braraVio.Preview.FileOperations;
using braraVio.Preview.ViewModels;
using File = System.IO.File;
#pragma warning disable IDE0034

namespace braraVio.Preview
{
    public class IconProvider
    {
        /// <summary>
        /// Keyed by the exact extension string with the default case-sensitive comparer, so "PDF"
        /// and "pdf" are stored separately; nothing here ever removes an entry.
        /// </summary>
        private static Dictionary<string, ImageSource> _icons = new Dictionary<string, ImageSource>();
        /// <summary>
        /// One uninitialized BitmapImage shared by every extension for which no shell icon was
        /// found.
        /// </summary>
        private static ImageSource _unknownFileImage = new System.Windows.Media.Imaging.BitmapImage();
        public static ImageSource GetImage(IViewModelBase model)
        {
            var extension = model.FileExtension;

            var type = model.GetType();
            // Exact type comparison, so subclasses of these two view models fall through to the
            // later checks.
            if (type == typeof(EmptyFieldViewModel) || type == typeof(ErrorViewModel))
            {
                return CustomIcon(Properties.Resources.FileNotFound1);
            }
            if (model.IsUrl)
            {
                return GetImageFromUrl(model.FilePath);
            }
            // Must stay ahead of the next check, which takes every linked document whether
            // accessible or not.
            if ( model.IsLinkedDocument && !model.CanAccess)
            {
                return CustomIcon(Properties.Resources.FileNotFound1);
            }
            if (model.IsLinkedDocument)
            {
                return GetLinkedFileImage(model.FilePath);
            }

            return GetImageFromExtension(extension);
        }

        /// <summary>
        /// CustomIcon disposes the passed bitmap, so callers must not use it afterwards.
        /// </summary>
        public static ImageSource GetImage(Bitmap bitmap)
        {
            return CustomIcon(bitmap);
        }

        private static ImageSource GetLinkedFileImage(string path)
        {
            var shell = new WshShell();

            // hack around: IWshShortcut does not yet work with usual paths but uncpaths
            var tempName = Path.GetTempFileName();
            var fileName = tempName + ".lnk";
            var uncPath = (IWshShortcut) shell.CreateShortcut(fileName);
            uncPath.TargetPath = path;
            uncPath.Save();

            Icon icon = FileInfoProvider.GetFileIcon(fileName, FileInfoProvider.IconSize.Large, false);

            try
            {
                // Removes both the empty file made by GetTempFileName and the shortcut; a failed
                // delete is ignored and the icon is still returned.
                File.Delete(tempName);
                File.Delete(fileName);

            }
            catch (Exception )
            {            // because maybe someone was faster in deleting the file
            }

            return CustomIcon(icon.ToBitmap());
        }

        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "All exceptions will cause the same outcome. ")]
        private static ImageSource GetImageFromUrl(string filePath)
        {
            try
            {
                ImageSource imageSource = null;
                // GetTempFileName creates an empty file; both it and the file with the appended
                // suffix are deleted below.
                var tempName = Path.GetTempFileName();
                var fileName = tempName + ".url";
                try
                {
                    // Minimal Internet Shortcut content, a section header plus a URL line, so the
                    // shell treats the temporary file as a link to filePath.
                    var bytes = Encoding.UTF8.GetBytes("[InternetShortcut]\nURL=" + filePath);
                    File.WriteAllBytes(fileName, bytes);

                    using (var bitmap = FileInfoProvider.GetFileIcon(fileName, FileInfoProvider.IconSize.Large, false).ToBitmap())
                    {
                        var memoryStream = new MemoryStream();
                        bitmap.Save(memoryStream, ImageFormat.Png);
                        // Save leaves the stream at its end; rewinding lets BitmapFrame decode
                        // from the start.
                        memoryStream.Seek(0, SeekOrigin.Begin);
                        imageSource = System.Windows.Media.Imaging.BitmapFrame.Create(memoryStream);
                    }
                }
                finally
                {
                    File.Delete(tempName);
                    File.Delete(fileName);
                }
                return imageSource;
            }
            catch (Exception)
            {
                // Any exception, including one from the deletions in the finally block, yields the
                // not-found icon.
                return CustomIcon(Properties.Resources.FileNotFound1);
            }
        }

        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "All exceptions will cause the same outcome. ")]
        private static ImageSource GetImageFromExtension(string extension)
        {
            try
            {
                // A null extension makes ContainsKey throw, landing in the catch with nothing
                // cached. Example: the first "docx" call asks the shell and stores the result, and
                // later "docx" calls return that stored image.
                if (!_icons.ContainsKey(extension))
                {
                    ImageSource image;
                    var found = TryFindImageByExtension(extension, out image);
                    _icons.Add(extension, found ? image : _unknownFileImage);
                }
                return _icons[extension];
            }
            catch (Exception)
            {
                // Fallback to missing image symbol when error occurs on extracting file icon.
                return CustomIcon(Properties.Resources.FileNotFound1);
            }
        }


        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "Exception is not logged. ")]
        private static ImageSource CustomIcon(Bitmap bitmap)
        {
            // Takes ownership: the caller's bitmap is disposed when this block ends, after it has
            // been encoded.
            using (Bitmap newbitmap = bitmap)
            {
                MemoryStream memoryStream = new MemoryStream();
                newbitmap.Save(memoryStream, ImageFormat.Png);
                // Rewound because BitmapImage reads StreamSource from its current position.
                memoryStream.Seek(0, SeekOrigin.Begin);

                var imageSource = new System.Windows.Media.Imaging.BitmapImage();
                imageSource.BeginInit();
                imageSource.StreamSource = memoryStream;
                imageSource.EndInit();

                return imageSource;
            }
        }

        private static bool TryFindImageByExtension(string extension, out ImageSource source)
        {
            // A placeholder name built from the extension alone, so "docx" without its dot yields
            // "a.docx".
            using (Icon icon = FileInfoProvider.GetFileIcon("a." + extension, FileInfoProvider.IconSize.Large, false))
            {
                // Failure makes the caller cache the shared unknown-file image for this extension.
                if (icon == null)
                {
                    source = null;
                    return false;
                }
                source = CustomIcon(icon.ToBitmap());
                return true;
            }
        }
    }
}
