/*
 * Wraps one file path, sorts the file into raster or vector by its extension, and loads raster
 * files into an in-memory Image when the object is built. The constructor first splits the path
 * into fileName and directory, then reads Format. Format compares the extension once and caches
 * the answer in the format field. Only a raster result causes the file to be read and Picture to
 * be filled. SaveCopy copies the file into another directory, adding a timestamp to the name on a
 * clash, and then points fileName and directory at the copy, so FullPath and all later calls refer
 * to the copy.
 */
using App.Resources;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using log4net;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.Globalization;
using System.IO;
using System.Runtime.InteropServices;

namespace AppointmentSync
{

    [ComVisible(true)]
    public class ImageFile
    {

        /// <summary>
        /// Shared by all instances and filled on the first read of SupportedExtensions; every
        /// caller gets this same list object, so a change made by one caller is seen by the others.
        /// </summary>
        private static List<string> extensions = null;

        public string fileName;

        public string directory;

        /// <summary>
        /// Stays 0 until Format is first read; FileFormat has no member with value 0, so 0 means
        /// the extension has not been examined yet.
        /// </summary>
        private ImageFile.FileFormat format;

        private Image picture;

        private static readonly ILog logger = LogManager.GetLogger(typeof(ImageFile));

        public static List<string> SupportedExtensions
        {
            get
            {
                if (extensions == null)
                {
                    extensions = new List<string>(new string[] { StringTable.RTFExtension(), StringTable.BMPExtension(), StringTable.TXTExtension(), StringTable.TSExtension(), StringTable.XLSExtension(), StringTable.DOCXExtension(), StringTable.XLSXExtension() });
                }
                return extensions;
            }
        }
        public string FullPath
        {
            get
            {
                return Path.Combine(directory, fileName);
            }
        }
        private ImageFile.FileFormat StoredFormat
        {
            get
            {
                return format;
            }
            set
            {
                format = value;
            }
        }
        public ImageFile.FileFormat Format
        {
            get
            {
                ImageFile.FileFormat fileType;
                // A non-zero stored value means an earlier read already classified the file, so
                // the extension comparison below runs at most once per instance.
                if (this.StoredFormat != 0)
                {
                    fileType = this.StoredFormat;
                }
                else
                {
                    string str = Path.GetExtension(fileName).Replace(StringTable.SeparatorMark(), StringTable.ExtensionFiller()).ToLower();
                    // CompareString with textCompare false is a binary, case-sensitive match,
                    // which is why both the extension and the ImageFormat names are lowercased;
                    // besides the ImageFormat names, the short forms jpg, ico and tif and the TS
                    // extension also count as raster.
                    if (Operators.CompareString(str, StringTable.TSExtensionWithPoint(), false) == 0 || Operators.CompareString(str, ImageFormat.Bmp.ToString().ToLower(), false) == 0 || Operators.CompareString(str, ImageFormat.Emf.ToString().ToLower(), false) == 0 || Operators.CompareString(str, ImageFormat.Exif.ToString().ToLower(), false) == 0 || Operators.CompareString(str, ImageFormat.Gif.ToString().ToLower(), false) == 0 || Operators.CompareString(str, ImageFormat.Icon.ToString().ToLower(), false) == 0 || Operators.CompareString(str, ImageFormat.Jpeg.ToString().ToLower(), false) == 0 || Operators.CompareString(str, ImageFormat.MemoryBmp.ToString().ToLower(), false) == 0 || Operators.CompareString(str, ImageFormat.Png.ToString().ToLower(), false) == 0 || Operators.CompareString(str, ImageFormat.Wmf.ToString().ToLower(), false) == 0
                        || Operators.CompareString(str, ImageFormat.Tiff.ToString().ToLower(), false) == 0 || Operators.CompareString(str, "jpg", false) == 0 || Operators.CompareString(str, "ico", false) == 0 || Operators.CompareString(str, "tif", false) == 0)
                    {
                        this.StoredFormat = ImageFile.FileFormat.Raster;
                        fileType = ImageFile.FileFormat.Raster;
                    }
                    else
                    {
                        // Any extension not matched above is treated as Vector, and the
                        // constructor never opens such files.
                        this.StoredFormat = ImageFile.FileFormat.Vector;
                        fileType = ImageFile.FileFormat.Vector;
                    }
                }
                return fileType;
            }
        }

        private Image StoredPicture
        {
            get
            {
                return picture;
            }
            set
            {
                picture = value;
            }
        }
        public Image Picture
        {
            get
            {
                Image image;
                // Stays null for vector files and for raster files whose loading failed in the
                // constructor, so callers must check for null.
                if (this.StoredPicture != null)
                {
                    image = this.StoredPicture;
                }
                else
                {
                    image = null;
                }
                return image;
            }
        }
        public void SaveCopy(string targetDirectory)
        {
            string str = this.fileName;
            // Only a name clash in the target directory changes the name: copying report.bmp where
            // report.bmp already exists produces the base name, NameSeparator, the current short
            // date, NameSeparator, the long time and then the original extension.
            if (File.Exists(Path.Combine(targetDirectory, this.fileName)))
            {
                // The short date text may contain path separators for some cultures, so the date
                // and time separators are replaced.
                str = Path.GetFileNameWithoutExtension(this.fileName) + StringTable.NameSeparator()
                    + DateAndTime.Now.ToShortDateString().Replace(CultureInfo.CurrentCulture.DateTimeFormat.DateSeparator, StringTable.SeparatorMark()) + StringTable.NameSeparator() +
                    DateAndTime.Now.ToLongTimeString().Replace(StringTable.TimeSeparator(), StringTable.SeparatorMark()) + Path.GetExtension(this.fileName);
            }
            // File.Copy does not overwrite, so it throws if the timestamped name also exists, for
            // example after two copies within the same second; FullPath is read here before the
            // fields below change, so the source is still the original file.
            File.Copy(this.FullPath, Path.Combine(targetDirectory, str));
            // After these two assignments the instance describes the copy, not the source.
            this.directory = targetDirectory;
            this.fileName = str;
        }
        public ImageFile(string path)
        {
            FileStream fileStream = null;
            try
            {
                this.fileName = Path.GetFileName(path);
                this.directory = Path.GetDirectoryName(path);
                // fileName must already be set at this point because Format classifies the file by
                // fileName's extension.
                if (this.Format == ImageFile.FileFormat.Raster)
                {
                    fileStream = new FileStream(path, FileMode.Open, FileAccess.Read);
                    // Copying the whole file into a MemoryStream lets the Image outlive the file
                    // stream, so the file itself is not held open after loading.
                    MemoryStream memoryStream = new MemoryStream();
                    fileStream.CopyTo(memoryStream);
                    memoryStream.Position = 0;
                    this.StoredPicture = Image.FromStream(memoryStream);
                    // The file stream is closed right after loading; the Image keeps its own
                    // in-memory copy open for as long as it is used.
                    fileStream.Close();
                }
                return;
            }
            catch (Exception ex)
            {
                // Any failure, such as a missing file or data that is not an image, is only logged
                // at Debug level with the path; the object is still created, with Picture left
                // null.
                ProjectData.SetProjectError(ex);
                Exception exception = ex;
                logger.Debug(StringTable.ImageLoadingError() + path);
                ProjectData.ClearProjectError();
                return;
            }
            finally
            {
                // Runs on both paths: after a successful load the stream is already closed and
                // only gets disposed, and when an exception left it open it is closed and disposed
                // here.
                if (fileStream != null)
                {
                    if (!fileStream.CanRead)
                    {
                        fileStream.Dispose();
                    }
                    else
                    {
                        fileStream.Close();
                        fileStream.Dispose();
                    }
                }
            }
        }
        public override string ToString()
        {
            return fileName;
        }

        /// <summary>
        /// Numbered from 1 so that the default value 0 of the format field can mean that the format
        /// is not yet determined.
        /// </summary>
        public enum FileFormat
        {
            Raster = 1,
            Vector = 2
        }
    }
}
