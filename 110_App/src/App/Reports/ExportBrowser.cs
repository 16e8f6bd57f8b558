/*
 * A WebBrowser control is exposed to its own page as ObjectForScripting, and that page drives a
 * report export. Start raises Started and navigates to the export page. Through IAliasHolder the
 * page can read the source data as JSON and the text at HtmlPath, add content fragments, and call
 * Capture. Capture wraps the fragments in header and footer HTML and saves them as temporary files
 * through ImageHtmlWriter. It then raises Completed with their paths, or deletes them and raises
 * Cancelled or Failed, and always raises Finished. FileDialogBase supplies unique file paths, and
 * CreditorBuilderBase loads the procedure, debtor and manager rows that it serializes.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using App.Core;
using App.Data5;
using App.Resources;
using App.Sync;
using CreditorRegistry;
using DataAccess;
using DataSync;
using Persistence;

namespace App.Reports
{
    /// <summary>
    /// ComVisible is needed because WebBrowser refuses an ObjectForScripting whose type is not
    /// COM-visible, and the constructor assigns this instance.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public class ExportBrowser : System.Windows.Forms.WebBrowser, IAliasHolder
    {
        public delegate bool CancelPredicate();

        /// <summary>
        /// Single joins all fragments into one document; Multiple writes one document per fragment.
        /// </summary>
        public enum ExportMode
        {
            Single = 0,
            Multiple = 1
        }

        public class StartedEventArgs : EventArgs
        {
            public readonly string Title;

            public StartedEventArgs(string title)
            {
                this.Title = title;
            }
        }

        public class ProgressEventArgs : EventArgs
        {
            public readonly int Total;

            /// <summary>
            /// Capture passes a single instance through all its events and changes it with
            /// WithMessage and WithIndex, so a handler that keeps a reference will see later
            /// values.
            /// </summary>
            public ProgressEventArgs(int total, int index, string message = null)
            {
                this.Total = total;
                this.Index = index;
                this.Message = message;
            }

            public ProgressEventArgs WithMessage(string message)
            {
                this.Message = message;
                return this;
            }

            public ProgressEventArgs WithIndex(int index)
            {
                this.Index = index;
                return this;
            }

            public int Index { get; private set; }

            public string Message { get; private set; }
        }

        public class CompletedEventArgs : EventArgs
        {
            public readonly string[] Files;

            public CompletedEventArgs(string[] files)
            {
                this.Files = files;
            }
        }

        public class FailedEventArgs : EventArgs
        {
            public readonly Exception Error;

            public FailedEventArgs(Exception error)
            {
                this.Error = error;
            }
        }

        private const string PageBreak = "<br clear=all style='mso-special-character:line-break;page-break-before:always;mso-break-type:section-break'>";
        private const string HeadEnd = "</head><body>";
        private const string BodyEnd = "</body></html>";
        /// <summary>
        /// Polled after each saved file; if the constructor receives null, it uses NeverCancel
        /// instead.
        /// </summary>
        protected readonly CancelPredicate CancelCheck;
        protected readonly IWorksheetMap Source;
        /// <summary>
        /// Declared with new so that, inside this class, Location means the resolver taken from the
        /// source and not the inherited control position.
        /// </summary>
        protected new readonly IFormulaResolver Location;
        protected readonly string HtmlPath;
        protected readonly string Title;
        protected readonly ExportMode Mode;
        private string headerHtml;
        private string footerHtml;
        protected readonly ImageHtmlWriter Writer = new ImageHtmlWriter();
        /// <summary>
        /// Content fragments in the order AddFile received them; they are never cleared, so a
        /// second Capture also writes the earlier fragments.
        /// </summary>
        protected readonly List<string> Files = new List<string>();

        public event EventHandler<StartedEventArgs> Started;
        public event EventHandler<ProgressEventArgs> Progress;
        public event EventHandler Cancelled;
        public event EventHandler<FailedEventArgs> Failed;
        public event EventHandler<CompletedEventArgs> Completed;
        public event EventHandler Finished;

        public ExportBrowser(IWorksheetMap source, string htmlPath, string title = null, CancelPredicate cancelCheck = null, ExportMode mode = ExportMode.Single)
        {
            this.Source = source;
            this.HtmlPath = htmlPath;
            this.Location = source.GetSheetColumn();
            this.Title = title;
            this.CancelCheck = cancelCheck ?? new CancelPredicate(this.NeverCancel);
            this.Mode = mode;
            ObjectForScripting = (object)this;
        }

        private bool NeverCancel()
        {
            return false;
        }

        /// <summary>
        /// Lazily read from the path that GetConfigFolder returns and then cached; an empty file is
        /// re-read on every access because of the IsNullOrEmpty check.
        /// </summary>
        protected virtual string HeaderHtml
        {
            get
            {
                if (string.IsNullOrEmpty(this.headerHtml))
                {
                    this.headerHtml = File.ReadAllText(StoragePaths.GetConfigFolder());
                }
                return this.headerHtml;
            }
        }

        protected virtual string FooterHtml
        {
            get
            {
                if (string.IsNullOrEmpty(this.footerHtml))
                {
                    this.footerHtml = File.ReadAllText(StoragePaths.GetReportsFolder());
                }
                return this.footerHtml;
            }
        }

        /// <summary>
        /// Two steps per output file: one file in Single mode gives 2, and three fragments in
        /// Multiple mode give 6. Only SaveHtml advances CurrentIndex, once per file, so progress
        /// reaches 1 of 2 or 3 of 6.
        /// </summary>
        protected int StepCount
        {
            get
            {
                int num = 1;
                if (this.Mode == ExportMode.Multiple)
                {
                    num = this.Files.Count;
                }
                return num * 2;
            }
        }

        protected int CurrentIndex { get; set; }

        /// <summary>
        /// Uses int.MaxValue as the total and 0 as the index, because the file count is not known
        /// until fragments arrive.
        /// </summary>
        public void Start()
        {
            EventHandler<StartedEventArgs> eventHandler = this.Started;
            if (eventHandler != null)
            {
                eventHandler((object)this, new StartedEventArgs(string.IsNullOrEmpty(this.Title) ? StringTable.DefaultExportTitle() : this.Title));
            }
            Navigate(StoragePaths.GetExportFolder());
            EventHandler<ProgressEventArgs> progress = this.Progress;
            if (progress == null)
                return;
            progress((object)this, new ProgressEventArgs(int.MaxValue, 0, StringTable.ExportPreparingMessage()));
        }

        /// <summary>
        /// Returns the source's creditor data as JSON; the page reaches this method through
        /// IAliasHolder.GetAlias.
        /// </summary>
        public string Finish()
        {
            return this.Source.GetSheetName();
        }

        public string ReadLastSequence()
        {
            return this.Source.GetSheetTitle();
        }

        public string GetProcessedCount()
        {
            return File.ReadAllText(this.HtmlPath);
        }

        public void AddFile(string value)
        {
            this.Files.Add(value);
        }

        /// <summary>
        /// A return from a cancel branch still runs the finally block, so Finished is raised on
        /// every path. If a Completed handler throws, the catch deletes the files and raises Failed
        /// as well.
        /// </summary>
        public new void Capture()
        {
            ProgressEventArgs result = new ProgressEventArgs(this.StepCount, this.CurrentIndex, null);
            List<string> list = new List<string>();
            try
            {
                EventHandler<ProgressEventArgs> eventHandler = this.Progress;
                if (eventHandler != null)
                {
                    eventHandler((object)this, result.WithMessage(StringTable.ExportWritingMessage()));
                }
                string html;
                switch (this.Mode)
                {
                    case ExportMode.Single:
                        // With no fragments, string.Join returns an empty string, so one document
                        // that holds only the wrappers is still saved.
                        html = this.BuildHtml(string.Join(StringTable.SectionSeparator(), this.Files));
                        list.Add(this.SaveHtml(html, result));
                        // The file just saved is already in the list, so a cancel also removes it.
                        if (this.CancelCheck())
                        {
                            this.DeleteFiles(list, result);
                            EventHandler cancelled = this.Cancelled;
                            if (cancelled != null)
                            {
                                cancelled((object)this, null);
                            }
                            return;
                        }
                        break;
                    // With no fragments, no file is written and Completed is raised with an empty
                    // array.
                    case ExportMode.Multiple:
                        foreach (string file in this.Files)
                        {
                            html = this.BuildHtml(file);
                            list.Add(this.SaveHtml(html, result));
                            if (this.CancelCheck())
                            {
                                this.DeleteFiles(list, result);
                                EventHandler cancelled = this.Cancelled;
                                if (cancelled != null)
                                {
                                    cancelled((object)this, null);
                                }
                                return;
                            }
                        }
                        break;
                }
                // Reached only when nothing was cancelled; the array holds the saved paths in the
                // order they were written.
                EventHandler<CompletedEventArgs> completed = this.Completed;
                if (completed != null)
                {
                    completed((object)this, new CompletedEventArgs(list.ToArray()));
                }
            }
            catch (Exception ex)
            {
                this.DeleteFiles(list, result);
                EventHandler<FailedEventArgs> failed = this.Failed;
                if (failed != null)
                {
                    failed((object)this, new FailedEventArgs(ex));
                }
            }
            finally
            {
                EventHandler finished = this.Finished;
                if (finished != null)
                {
                    finished((object)this, null);
                }
            }
        }

        /// <summary>
        /// Explicit IAliasHolder members route the page's calls to the public methods: Lock starts
        /// the export, SetAlias adds a fragment, and Unlock runs Capture.
        /// </summary>
        string IAliasHolder.GetAlias()
        {
            return this.Finish();
        }

        string IAliasHolder.GetKind()
        {
            return this.ReadLastSequence();
        }

        string IAliasHolder.GetOwner()
        {
            return this.GetProcessedCount();
        }

        void IAliasHolder.SetAlias(string value)
        {
            this.AddFile(value);
        }

        void IAliasHolder.Unlock()
        {
            this.Capture();
        }

        void IAliasHolder.Lock()
        {
            this.Start();
        }

        /// <summary>
        /// The order is fixed: header, footer, title script start, content, title script end.
        /// </summary>
        private string BuildHtml(string content)
        {
            StringBuilder stringBuilder = new StringBuilder();
            stringBuilder.Append(this.HeaderHtml);
            stringBuilder.Append(this.FooterHtml);
            stringBuilder.Append(StringTable.TitleScriptStart());
            stringBuilder.Append(content);
            stringBuilder.Append(StringTable.TitleScriptEnd());
            return stringBuilder.ToString();
        }

        /// <summary>
        /// ResolveReference gives a fresh, unique path under the temp folder. No images are passed,
        /// so ExportWriter.WriteDocument skips WriteImages here.
        /// </summary>
        private string SaveHtml(string html, ProgressEventArgs progress)
        {
            string path_string = this.Location.ResolveReference(StringTable.HtmlExtension());
            string data_path = Path.GetDirectoryName(path_string);
            string data_file_name = Path.GetFileName(path_string);
            string text = this.Writer.WriteDocument(html, data_path, data_file_name, null);
            EventHandler<ProgressEventArgs> eventHandler = this.Progress;
            // With no Progress subscriber, the method returns before the increment, so
            // CurrentIndex only advances while someone is listening.
            if (eventHandler == null)
            {
                return text;
            }
            ExportBrowser sender = this;
            ProgressEventArgs args = progress.WithMessage(StringTable.SavedFilePrefix() + data_file_name);
            int num = this.CurrentIndex + 1;
            this.CurrentIndex = num;
            eventHandler((object)sender, args.WithIndex(num));
            return text;
        }

        private void DeleteFiles(List<string> files, ProgressEventArgs progress)
        {
            foreach (string item in files)
            {
                this.DeleteFile(item, progress);
            }
        }

        /// <summary>
        /// Reports each deletion through the shared progress args, then removes the folder only if
        /// deleting the file left it empty.
        /// </summary>
        private void DeleteFile(string path, ProgressEventArgs progress)
        {
            EventHandler<ProgressEventArgs> eventHandler = this.Progress;
            if (eventHandler != null)
            {
                eventHandler((object)this, progress.WithMessage(StringTable.DeletingFilePrefix() + path));
            }
            if (File.Exists(path))
            {
                File.Delete(path);
            }
            string directoryName = Path.GetDirectoryName(path);
            if (Directory.Exists(directoryName) && !Directory.EnumerateFileSystemEntries(directoryName).Any<string>())
            {
                EventHandler<ProgressEventArgs> eventHandler2 = this.Progress;
                if (eventHandler2 != null)
                {
                    eventHandler2((object)this, progress.WithMessage(StringTable.DeletingDirectoryPrefix() + directoryName));
                }
                Directory.Delete(directoryName);
            }
        }
    }

    public class ImageHtmlWriter : ExportWriter
    {
        /// <summary>
        /// Creates the image folder and makes sure the HTML has the charset meta tag. It adds a
        /// script reference before the head end tag once. It then writes a script file that lists
        /// the document name and each image key, saving each image as a PNG named by its key.
        /// </summary>
        protected override void WriteImages(ref string html, IDictionary<string, PageImage> images, string folder, string filePath)
        {
            Directory.CreateDirectory(folder);
            if (!html.Contains(StringTable.MetaCharsetTag()))
                html = Regex.Replace(html, StringTable.MetaCharsetPattern(), StringTable.MetaCharsetTag());
            // The check for the script file name keeps a second call on the same HTML from adding
            // another script tag. Regex.Replace changes every match of the head end tag.
            if (!html.Contains(StringTable.ImageScriptFileName()) && html.Contains(StringTable.HeadEndTag()))
            {
                string head = StringTable.ScriptTagStart() + folder + StringTable.ScriptTagMiddle() + folder + StringTable.ScriptTagEnd();
                html = Regex.Replace(html, StringTable.HeadEndTag(), head + StringTable.HeadEndTag());
            }
            using (StreamWriter streamWriter = File.CreateText(Path.Combine(folder, StringTable.ImageScriptFileName())))
            {
                streamWriter.WriteLine(StringTable.ImageScriptBegin());
                streamWriter.WriteLine(StringTable.ImageScriptTitlePrefix() + Path.GetFileName(filePath) + StringTable.ImageScriptLineEnd());
                int num = 0;
                // num starts at 0 and rises once per image, in the dictionary's enumeration order,
                // and becomes the id in each image's markup.
                foreach (KeyValuePair<string, PageImage> image in images)
                {
                    string key = image.Key;
                    string path = Path.Combine(folder, key);
                    image.Value.Image.Save(path, ImageFormat.Png);
                    this.ReplaceImage(key, path, ref html, image.Value.Size, num++);
                    streamWriter.WriteLine(StringTable.ImageScriptItemPrefix() + key + StringTable.ImageScriptLineEnd());
                }
                streamWriter.WriteLine(StringTable.ImageScriptFooter());
                streamWriter.WriteLine(StringTable.ImageScriptEnd());
            }
        }

        protected virtual void ReplaceImage(string key, string path, ref string html, Size size, int index)
        {
            // The key goes into the pattern as it is, and every match is replaced with the same
            // markup; when nothing matches, the HTML is left unchanged.
            Regex regex = new Regex(StringTable.ImageTagStart() + key + StringTable.ImageTagEnd());
            if (regex.IsMatch(html))
            {
                string markup = StringTable.ImagePlaceholderPrefix() + this.BuildImageMarkup(path, size.Width, size.Height, index.ToString());
                html = regex.Replace(html, markup);
            }
        }

        private string BuildImageMarkup(string path, int width, int height, string id)
        {
            id = string.Format(StringTable.ImageIdFormat(), id);
            // A negative half of the height uses integer division: a height of 75 gives an offset
            // of -37.
            int num = -(height / 2);
            return StringTable.ImageMarkupStart() + id + StringTable.ImageMarkupMiddle() + id + StringTable.ImageMarkupSource() + path + StringTable.ImageMarkupSourceEnd()
                + string.Format(StringTable.ImageWidthFormat(), width)
                + string.Format(StringTable.ImageHeightFormat(), height)
                + StringTable.ImageStyleStart()
                + string.Format(StringTable.ImageOffsetFormat(), num)
                + StringTable.ImageMarkupEnd();
        }

        public ImageHtmlWriter() { }
    }

    public abstract class FileDialogBase : IFormulaResolver
    {
        public abstract string GetSavedDirectory();

        public FileDialogBase(string folder, string name)
        {
            this.Folder = folder;
            this.Name = name;
        }

        /// <summary>
        /// ResolveFormula builds under GetSavedDirectory, and ResolveReference builds under the
        /// system temp path. Both sanitize Folder and Name, and only the name has spaces turned
        /// into underscores.
        /// </summary>
        public string ResolveFormula(string extension)
        {
            return this.BuildUniquePath(this.GetSavedDirectory(), DocumentStorage.SanitizeFileName(this.Folder), this.ReplaceSpaces(DocumentStorage.SanitizeFileName(this.Name)), extension);
        }

        public string ResolveReference(string extension)
        {
            return this.BuildUniquePath(Path.GetTempPath(), DocumentStorage.SanitizeFileName(this.Folder), this.ReplaceSpaces(DocumentStorage.SanitizeFileName(this.Name)), extension);
        }

        public string Folder { get; protected set; }

        public string Name { get; protected set; }

        private string BuildUniquePath(string root, string folder, string name, string extension)
        {
            // Path.HasExtension counts any dot in the last segment, so a name such as "v1.2" is
            // rejected because ".2" counts as an extension.
            if (Path.HasExtension(name))
            {
                throw new ArgumentException(StringTable.ExtensionNotAllowedMessage());
            }
            name = Path.ChangeExtension(name, extension);
            string path = Path.Combine(new string[]
            {
                root,
                folder,
                name
            });
            // The target directory is created before the uniqueness check, so it exists even if
            // the caller never writes the file.
            Directory.CreateDirectory(Path.Combine(root, folder));
            return this.MakeUnique(path);
        }

        private string ReplaceSpaces(string value)
        {
            return value.Replace(' ', '_');
        }

        /// <summary>
        /// Returns the path unchanged if it is free. Otherwise it counts from 1, rewriting an
        /// existing sequence suffix or inserting one before the extension, until File.Exists is
        /// false.
        /// </summary>
        private string MakeUnique(string path)
        {
            if (!File.Exists(path))
            {
                return path;
            }
            int number = 0;
            string extension = Path.GetExtension(path);
            Regex regex = new Regex(StringTable.SequenceSuffixPattern());
            do
            {
                number++;
                if (regex.IsMatch(path))
                {
                    path = regex.Replace(path, string.Format(StringTable.SequenceSuffixFormat(), number));
                }
                else
                {
                    path = path.Replace(extension, string.Format(StringTable.SequenceSuffixWithExtensionFormat(), number, extension));
                }
            }
            while (File.Exists(path));
            return path;
        }
    }

    /// <summary>
    /// The constructor loads all three rows at once, so a derived builder always has procedure,
    /// debtor and manager set. GetSheetName and GetSheetTitle serialize the derived class's data
    /// and payload with Json.NET.
    /// </summary>
    public abstract class CreditorBuilderBase<T0, T1> : IWorksheetMap
    {
        protected DebtorTable.DebtorRow debtor;
        protected ManagerDataSet.ManagerRow manager;
        protected ManagerProcedureDataSet.ManagerProcedureRow procedure;

        public abstract IFormulaResolver GetSheetColumn();
        public abstract T1[] GetCreditorData();
        public abstract T0 GetPayload();

        public CreditorBuilderBase(Guid id)
        {
            this.Load(id);
        }

        /// <summary>
        /// The procedure must load first, because the debtor and manager ids are read from it;
        /// whichever row is missing first stops construction with an exception.
        /// </summary>
        private void Load(Guid id)
        {
            this.procedure = ProcedureService.LoadByIdentifier(id).ManagerProcedures.FirstOrDefault<ManagerProcedureDataSet.ManagerProcedureRow>();
            if (this.procedure == null)
            {
                throw new Exception(StringTable.ProcedureNotFoundMessage());
            }
            this.debtor = DebtorRepository.LoadDebtorDefault(this.procedure.DebtorId).Debtors.FirstOrDefault<DebtorTable.DebtorRow>();
            if (this.debtor == null)
            {
                throw new Exception(StringTable.DebtorNotFoundMessage());
            }
            this.manager = DebtorRepository2.LoadById(this.procedure.ManagerId).Managers.FirstOrDefault<ManagerDataSet.ManagerRow>();
            if (this.manager == null)
            {
                throw new Exception(StringTable.ManagerNotFoundMessage());
            }
        }

        /// <summary>
        /// Returns null by default; derived builders may override it to supply images.
        /// </summary>
        public virtual Dictionary<string, PageImage> GetSheetTable()
        {
            return null;
        }

        public string GetSheetName()
        {
            return Newtonsoft.Json.JsonConvert.SerializeObject(this.GetCreditorData());
        }

        public string GetSheetTitle()
        {
            return Newtonsoft.Json.JsonConvert.SerializeObject(this.GetPayload());
        }
    }
}

namespace App.Data5
{
    public abstract class ExportWriter
    {
        protected abstract void WriteImages(ref string _data, IDictionary<string, PageImage> _pics, string pic_destination, string path);

        /// <summary>
        /// An image folder is made only when there are images, named after the file without its
        /// extension plus a suffix. The document is then written as UTF-8, replacing any existing
        /// file, and its full path is returned.
        /// </summary>
        public virtual string WriteDocument(string _data, string pic_destination, string file_name,
            IDictionary<string, PageImage> legal_pics = null)
        {
            if (legal_pics != null && legal_pics.Count > 0)
            {
                ProgressDialog.LogMessage(StringTable.SavingImagesMessage());
                string path = Path.Combine(pic_destination,
                    Path.GetFileNameWithoutExtension(file_name) + StringTable.ImageFolderSuffix());
                this.WriteImages(ref _data, legal_pics, path, file_name);
                ProgressDialog.LogMessage(StringTable.ImagesSavedMessage());
            }
            ProgressDialog.LogMessage(StringTable.SavingDocumentMessage());
            Directory.CreateDirectory(pic_destination);
            string text = Path.Combine(pic_destination, file_name);
            using (StreamWriter streamWriter = new StreamWriter(text, false, Encoding.UTF8))
            {
                streamWriter.Write(_data);
            }
            ProgressDialog.LogMessage(StringTable.DocumentSavedMessage());
            return text;
        }
    }

    /// <summary>
    /// Size is kept apart from Image and is the size used for the markup that ImageHtmlWriter
    /// builds.
    /// </summary>
    public sealed class PageImage
    {
        public Image Image { get; set; }

        public Size Size { get; set; }
    }
}
