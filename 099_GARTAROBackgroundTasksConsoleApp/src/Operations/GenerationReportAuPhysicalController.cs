/*
 * Turns a procedure's personal report into a Word document and records its lifecycle status.
 * Report data, section settings, preview options and the manager's signature come from the
 * manager-procedure and manager rows, which are held in one-entry caches. File names, procedure
 * folders and signature bytes are cached per procedure id for the controller's lifetime.
 * GenerateReport writes the HTML template to a temp folder, saves the signature as a linked image
 * and has a shared hidden Word instance convert the page, then copies the result into the
 * procedure's report folder. CatchAction then stamps dates, locks or unlocks that file, fills
 * attachments, saves through the DAO and deletes the procedure's temp files. Dispose quits and
 * releases the Word instance.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Text;
using System.Text.RegularExpressions;
using GARTARO.BackgroundTasks.ConsoleApp.Core;
using GARTARO.MassReport.Data;
using OBVEVO.Reports.BO;
using Newtonsoft.Json;
using OBVEVO.Common;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using OBVEVO.Domain.FileStorage;
using OBVEVO.Domain.MassReport;
using OBVEVO.SharpUtils;
using Word = Microsoft.Office.Interop.Word;
using Attachment = OBVEVO.Domain.MassReport.Attachment;
using OBVEVO.Reports;
using ManagerProcedureRow = OBVEVO.Data.ManagerProcedureDS.ManagerProcedureRow;
using ManagerRow = OBVEVO.Data.ManagerDS.ManagerRow;

namespace GARTARO.BackgroundTasks.ConsoleApp.Core.Operations
{
    public class GenerationReportAuPhysicalController : IDisposable
    {
        private readonly MassReportDAO _massReportDAO;
        /// <summary>
        /// Created lazily by GetWordApplication and shared by every conversion; KillWordObject
        /// quits and releases it.
        /// </summary>
        private Word.Application _aWord;
        /// <summary>
        /// One-entry cache holding the row for the last requested procedure id; it is replaced when
        /// a different id is asked for.
        /// </summary>
        private ManagerProcedureRow manProcRow;
        /// <summary>
        /// One-entry cache of the last manager row, replaced the same way by manager id.
        /// </summary>
        private ManagerRow managerRow;
        /// <summary>
        /// Optional progress callback; SendMessage does nothing when it is null.
        /// </summary>
        private readonly Action<string> _sendMessage;
        /// <summary>
        /// Per-id caches kept for the controller's lifetime and never refreshed, so a cached file
        /// name keeps the year and quarter of its first computation.
        /// </summary>
        private readonly Dictionary<Guid, string> reportNameCache = new Dictionary<Guid, string>();
        private readonly Dictionary<Guid, string> procedureFolderCache = new Dictionary<Guid, string>();
        private readonly Dictionary<Guid, byte[]> signImageCache = new Dictionary<Guid, byte[]>();

        public GenerationReportAuPhysicalController(MassReportDAO massReportDAO, Action<string> sendMessage = null )
        {
            _massReportDAO = massReportDAO;
            _sendMessage = sendMessage;
        }

        private ManagerProcedureRow GetCurrentManProcRow( Guid manProcId )
        {
            // The row is fetched again when the cached one is null or belongs to another id.
            // FirstOrDefault gives null for an unknown id, which the public data methods turn into
            // a null or empty result.
            if ( manProcRow == null || manProcRow.manproc_id != manProcId )
            {
                manProcRow = ManagerProcedureBO.GetByManProcId( manProcId ).ManagerProcedure.FirstOrDefault();
            }
            return manProcRow;
        }

        private ManagerRow GetCurrentManagerRow( Guid managerId )
        {
            if ( managerRow == null || managerRow.manager_id != managerId )
            {
                managerRow = ManagerBO.GetById( managerId ).Manager.FirstOrDefault();
            }
            return managerRow;
        }

        public string GetProcedureFolderPath( Guid manProcId )
        {
            if ( !procedureFolderCache.ContainsKey( manProcId ) )
            {
                // Resolved once per procedure id. ChangeDocumentEditability reads this cache but
                // falls back to a direct lookup without adding to it.
                procedureFolderCache.Add( manProcId, FileStorageBO.GetProcedureFolderPath( manProcId ) );
            }
            return procedureFolderCache[ manProcId ];
        }

        public Word.Application GetWordApplication()
        {
            if ( _aWord == null )
            {
                // Started on first use and kept hidden; later calls return the same instance.
                _aWord = new Word.Application
                {
                    Visible = false
                };
            }
            return _aWord;
        }

        private byte[] GetSignImageCacheData(OBVEVO.Domain.MassReport.PrintParams printParams )
        {
            if ( !signImageCache.ContainsKey( printParams.ManProcId ) )
            {
                // Goes through both one-entry row caches, so the rows fetched here also become the
                // current rows for the other methods.
                var managerRow = GetCurrentManagerRow( GetCurrentManProcRow( printParams.ManProcId ).manager_id );

                if ( managerRow != null && !managerRow.Issign_imageNull() )
                {
                    signImageCache.Add( printParams.ManProcId, managerRow.sign_image );
                }
                else
                {
                    // Returning without caching means a manager with no signature is looked up
                    // again on the next call.
                    return null;
                }
            }
            return signImageCache[ printParams.ManProcId ];
        }

        public GenerationReport PreparePersonalReportData( Guid manProcId )
        {
            var manProcRow = GetCurrentManProcRow( manProcId );

            if ( manProcRow == null )
            {
                return null;
            }

            GenerationReport report = new GenerationReport();

            try
            {
                // Builds the report model as of the current time. Its attachment list is flattened
                // into Attachment records and stored as JSON beside the model.
                var reportModel = GARTARO.ReportPreviewPersonal.Report.ManagerReportData.PreparePersonal( manProcRow, DateTime.Now );

                List<Attachment> attachments = new List<Attachment>();

                MapAttachedReports( reportModel.Приложения_к_отчету.ToList(), attachments );

                report.ManProcId = manProcId;
                report.ProcedureId = manProcRow.procedure_id;
                report.ManagerId = manProcRow.manager_id;
                report.AttachmentsJson = JsonConvert.SerializeObject( attachments );
                report.ReportModel = reportModel;
            }
            catch ( Exception ex )
            {
                // Any failure while building the model or the attachments discards the partly
                // filled report, so callers get null both for an unknown id and for an error.
                Logs<GenerationReportAuPhysicalController>.Error( $"Произошла ошибка при сборе данных по отчету {report.DebtorName} ({report.ProcedureShortName})", ex );
                report = null;
            }

            return report;
        }

        public string GetSectionSettings( Guid manProcId )
        {
            var manProcRow = GetCurrentManProcRow( manProcId );

            if ( manProcRow == null )
            {
                return String.Empty;
            }

            // The stored settings string is returned as is; a missing row and a null column both
            // give an empty string.
            if ( !manProcRow.Ismanager_report_personal_settingsNull() )
            {
                return manProcRow.manager_report_personal_settings;
            }

            return String.Empty;
        }

        public string GetReportPreviewOptions( Guid manProcId )
        {
            var manProcRow = GetCurrentManProcRow( manProcId );

            if ( manProcRow == null )
            {
                return String.Empty;
            }

            // The settings are computed from the row and serialized to JSON for the caller.
            return JsonConvert.SerializeObject( GARTARO.ReportPreviewPersonal.Report.Helpers.ManagerReportSettingHelper.GetManagerReportSettings( manProcRow ) );
        }

        public string GetManagerSign( Guid manProcId )
        {
            var manprocRow = GetCurrentManProcRow( manProcId );

            if ( manprocRow == null )
            {
                return string.Empty;
            }

            var managerRow = GetCurrentManagerRow( manprocRow.manager_id );

            if ( managerRow == null || managerRow.Issign_imageNull() )
            {
                return string.Empty;
            }

            try
            {
                // The raw image bytes are returned Base64-encoded. An unknown procedure, a missing
                // manager or a null signature gives an empty string.
                return Convert.ToBase64String( managerRow.sign_image );
            }
            catch ( Exception ex )
            {
                Logs<GenerationReportAuPhysicalController>.Error( "Ошибка при получении подписи АУ: {0}", ex );
                return string.Empty;
            }
        }

        public string GenerateReport( OBVEVO.Domain.MassReport.PrintParams printParams, string resultFolder = null )
        {
            // The name is computed before the try block, so a failure looking up the debtor or the
            // procedure reaches the caller instead of being logged here.
            var fileName = GetFileName( printParams.ManProcId );

            try
            {
                Logs<GenerationReportAuPhysicalController>.Info( "Начали генерировать отчет - " + fileName );

                // Produces the converted document in the temp report folder, or an empty string
                // when any conversion step fails.
                var tempPath = GenerateDocReportFromHtml( printParams );
                // Without an explicit folder the document goes to the procedure's report folder,
                // the same place ChangeDocumentEditability locks and unlocks.
                if ( string.IsNullOrEmpty( resultFolder ) )
                {
                    //получаем путь к папке c процедурами
                    resultFolder = Path.Combine( GetProcedureFolderPath( printParams.ManProcId ), AMAFileStorageExtension.GetFolderName( AMAFileStorage.Report ) );
                }

                var path = Path.Combine( resultFolder, fileName + ".doc" );

                // The old file is removed only when a new one exists. Its attributes are reset
                // first because a report stored read-only would otherwise block the delete.
                if ( File.Exists( path ) && File.Exists( tempPath ) )
                {
                    File.SetAttributes( path, FileAttributes.Normal );
                    File.Delete( path );
                }

                // With an empty temp path this copy throws, so a failed conversion ends in the
                // catch below and returns an empty string.
                File.Copy( tempPath, path, true );

                Logs<GenerationReportAuPhysicalController>.Info( "Закончили генерировать отчет - " + fileName );

                return path;
            }
            catch ( Exception ex )
            {
                Logs<GenerationReportAuPhysicalController>.Error( "Произошла ошибка при генерации отчета - " + fileName, ex );
                return string.Empty;
            }
        }

        /// <summary>
        /// A status of None only records intent, so nothing is generated or saved. Any other status
        /// stamps the dates, sets the file lock, fills attachments, saves the report and then
        /// removes temp files.
        /// </summary>
        public void CatchAction( Report report, ReportStatus actionStatus, Guid authorId )
        {
            try
            {
                if ( actionStatus != ReportStatus.None )
                {
                    // MakeReport sets FileName and the status dates that the save persists.
                    // Attachments are filled before saving, and temp files are removed only after
                    // the save succeeds.
                    MakeReport( report, actionStatus );

                    AddAttachmentsIfNot( report );

                    _massReportDAO.CreateOrUpdate( report, authorId, null );

                    ClearTempFiles( report.ManProcId );
                }
            }
            catch ( Exception )
            {
                throw;
            }
        }

        /// <summary>
        /// Формирование данных для отчета
        /// </summary>
        private void MakeReport( Report report, ReportStatus newStatus )
        {
            // The reporting period is the quarter QuarterHelper gives for the current time,
            // recalculated on every status change.
            var currentQuarter = QuarterHelper.GetQuarterByDate( DateTime.Now );
            var makeEditable = newStatus == ReportStatus.Stored;

            report.Status = newStatus;

            // An existing name is kept, so a report saved again in a later quarter keeps the file
            // it was created with.
            if ( string.IsNullOrEmpty( report.FileName ) )
            {
                report.FileName = GetFileName( report.ManProcId );
            }

            // StoredDate is overwritten on every action other than None, not just when storing.
            report.StoredDate = DateTime.Now;
            report.PeriodStartDate = currentQuarter.StartDate;
            report.PeriodEndDate = currentQuarter.EndDate;

            // Only Stored unlocks the file. Every other status makes the stored .doc read-only.
            ChangeDocumentEditability( report, makeEditable );

            // The dates rely on the numeric order of ReportStatus. Any status at or after
            // Ready gets a ready date, and so on, so reordering the enum changes which
            // dates are set.
            if ( newStatus >= ReportStatus.Ready )
            {
                report.ReadyDate = DateTime.Now;
            }

            if ( newStatus >= ReportStatus.Approved )
            {
                report.ApproveDate = DateTime.Now;
            }

            // Unlike the other dates, SentDate is set only for Sent itself.
            if ( newStatus == ReportStatus.Sent )
            {
                report.SentDate = DateTime.Now;
            }
        }

        /// <summary>
        /// Изменение доступности редактирования файла отчета
        /// </summary>
        /// <param name="report">Данные по отчету</param>
        /// <param name="makeEditable">Если true - выполняется перевод в режим редактирования. Иначе - в режим "только для чтения"</param>
        private void ChangeDocumentEditability( Report report, bool makeEditable )
        {
            //получаем путь к папке c процедурами
            var procedureFolderPath = procedureFolderCache.ContainsKey( report.ManProcId )
                                          ? procedureFolderCache[ report.ManProcId ]
                                          : FileStorageBO.GetProcedureFolderPath( report.ManProcId );

            //получить путь к файлу отчета в папке отчетов
            var path = Path.Combine( Path.Combine( procedureFolderPath, AMAFileStorageExtension.GetFolderName( AMAFileStorage.Report ) ), report.FileName + ".doc" );

            try
            {
                // The path is the procedure's report folder plus FileName.doc. A report written
                // elsewhere through GenerateReport's resultFolder is not found here, and nothing
                // changes.
                if ( File.Exists( path ) )
                {
                    if ( makeEditable )
                    {
                        File.SetAttributes( path, FileAttributes.Normal );
                    }
                    else
                    {
                        // SetAttributes replaces all attributes, so ReadOnly here also clears any
                        // others, and Normal above clears ReadOnly.
                        File.SetAttributes( path, FileAttributes.ReadOnly );
                    }
                }
            }
            catch ( Exception )
            {
                throw;
            }
        }

        private void AddAttachmentsIfNot( Report report )
        {
            // Attachments are built only when none were stored, so a list recorded at an earlier
            // step is not recomputed.
            if ( string.IsNullOrEmpty( report.AttachmentsJson ) )
            {
                var attachments = new List<Attachment>();

                // Queried directly rather than through the one-entry cache, so the cached current
                // row is left unchanged.
                var manProcRow = ManagerProcedureBO.GetByManProcId( report.ManProcId ).ManagerProcedure.FirstOrDefault();

                var attachedDocumentList = new List<GARTARO.ReportPreviewPersonal.Report.Models.ПриложенныйДокумент>();

                if ( manProcRow != null )
                {
                    attachedDocumentList = GARTARO.ReportPreviewPersonal.Report.ManagerReportData.AttachedDocsCollect( manProcRow, DateTime.Now ).ToList();
                }
                else
                {
                    // When the row is missing, the collection is built from the id alone.
                    attachedDocumentList = GARTARO.ReportPreviewPersonal.Report.ManagerReportData.AttachedDocsCollect( report.ManProcId, DateTime.Now );
                }

                MapAttachedReports( attachedDocumentList, attachments );

                report.AttachmentsJson = JsonConvert.SerializeObject( attachments );
            }
        }

        private void ClearTempFiles( Guid manProcId )
        {
            string manProcIdString = manProcId.ToString();

            // Temp entries are found by the procedure id in their names, which covers the id.html
            // file and the id_files folder made by GenerateDocReportFromHtml.
            var tempPathInfo = new DirectoryInfo( Path.Combine( Path.GetTempPath(), AMAFileStorageExtension.GetFolderName( AMAFileStorage.Report ) ) );

            // If the temp folder does not exist, GetFiles throws and the outer catch ends the
            // cleanup without error.
            try
            {
                // перебираем все файлы
                foreach ( var file in tempPathInfo.GetFiles( $"*{manProcIdString}*", SearchOption.AllDirectories ) )
                {
                    // Each deletion has its own try, so a locked file is skipped without stopping
                    // the loop.
                    try
                    {
                        file.Delete();
                    }
                    catch
                    {
                        //Если в процессе удаления файла, он будет занять каким-то процессом, то просто пропускаем его и переходим к следующему 
                    }
                }

                // перебираем все подкаталоги
                foreach ( var directory in tempPathInfo.GetDirectories( $"*{manProcIdString}*", SearchOption.AllDirectories ) )
                {
                    try
                    {
                        // The list is built before any deletion, so a matching folder nested in an
                        // earlier one may already be gone; a failed delete of it is ignored by the
                        // catch.
                        if ( directory.Exists )
                        {
                            // The delete is recursive, so contents whose names lack the id, such
                            // as the saved signature image, go with the folder.
                            directory.Delete( true );
                        }
                    }
                    catch
                    {
                        //Если в процессе удаления папки, она будет занять каким-то процессом, то просто игнорируем ошибку
                    }
                }
            }
            catch
            {
                //Если папка не найдена, она будет занять каким-то процессом, то просто игнорируем ошибку
            }
        }

        private void MapAttachedReports( List<GARTARO.ReportPreviewPersonal.Report.Models.ПриложенныйДокумент> manProcAttachmentList, List<Attachment> reportAttachments )
        {
            // Appends to the caller's list in source order, one Attachment per document.
            foreach ( var attachment in manProcAttachmentList )
            {
                Attachment reportAttachment = new Attachment();

                reportAttachment.NumberInList = attachment.Номер_по_порядку;

                // A document with supplements gets its name and then one dash-prefixed line per
                // supplement. A name "Act" with supplements "A" and "B" gives "Act", "-A", "-B",
                // each line ending in a newline, the last one included.
                if ( attachment.Дополнения_к_документу != null && attachment.Дополнения_к_документу.Count > 0 )
                {
                    StringBuilder sb = new StringBuilder();

                    sb.AppendLine( attachment.Наименование );

                    foreach ( var subAttachment in attachment.Дополнения_к_документу )
                    {
                        sb.AppendLine( "-" + subAttachment.Наименование );
                    }

                    reportAttachment.DocumentName = sb.ToString();
                }
                else
                {
                    // Without supplements the name is copied with no trailing newline.
                    reportAttachment.DocumentName = attachment.Наименование;
                }

                reportAttachments.Add( reportAttachment );
            }
        }

        private string GetFileName( Guid manProcId )
        {
            // Computed once per procedure id. The date parts come from the first call, so a
            // controller that lives across a quarter boundary keeps the earlier name.
            if ( !reportNameCache.ContainsKey( manProcId ) )
            {
                var manprocRow = GetCurrentManProcRow( manProcId );

                // The first debtor row for the procedure supplies the name.
                var debtorRow = DeptorBO.GetByManprocId( manProcId, null ).Deptor[ 0 ];
                var shortProcName = DBCommon.GetShortCurrentProcedureName( DBCommon.GetProcedureType( manprocRow.procedure_id, null ) );

                // Last name, an underscore, then the first letters of the first and middle names.
                // Last name "Abc", first "Def" and middle "Ghi" give "Abc_DG"; with a null middle
                // name the result is "Abc_D".
                var debtorName = string.Format( "{0}_{1}{2}", debtorRow.last_name, debtorRow.first_name[ 0 ], debtorRow.Ismiddle_nameNull() ? string.Empty : debtorRow.middle_name[ 0 ].ToString() );

                // QuarterHelper's quarter part is increased by one to give the number written
                // before "кв".
                var curNumQuarter = 1 + (int)QuarterHelper.GetQuarterPart( DateTime.Now );

                // Year, quarter number with "кв", debtor name and short procedure name are joined
                // by underscores, for example "<year>_2кв_Abc_DG_<short name>".
                var fileName = string.Format( "{0}_{1}кв_{2}_{3}", DateTime.Now.Year, curNumQuarter, debtorName, shortProcName );

                reportNameCache.Add( manProcId, fileName );
            }

            return reportNameCache[ manProcId ];
        }

        public void SendMessage( string messageText )
        {
            _sendMessage?.Invoke( messageText );
        }

        private string GenerateDocReportFromHtml(OBVEVO.Domain.MassReport.PrintParams printParams )
        {
            var resultDocFileName = string.Empty;

            try
            {
                // Work happens in a report subfolder of the system temp directory. All procedures
                // share it, and the procedure id in each name tells their files apart.
                var tempPath = Path.Combine( Path.GetTempPath(), AMAFileStorageExtension.GetFolderName( AMAFileStorage.Report ) );
                if ( !Directory.Exists( tempPath ) )
                {
                    Directory.CreateDirectory( tempPath );
                }

                // An empty result here or below makes GenerateReport's copy fail, so it returns an
                // empty string.
                if ( !Directory.Exists( tempPath ) )
                {
                    return string.Empty;
                }

                // The procedure's report folder is created ahead of GenerateReport copying into
                // it.
                string path = Path.Combine( GetProcedureFolderPath( printParams.ManProcId ), AMAFileStorageExtension.GetFolderName( AMAFileStorage.Report ) );

                if ( !Directory.Exists( path ) )
                {
                    Directory.CreateDirectory( path );
                }

                if ( !Directory.Exists( path ) )
                {
                    return string.Empty;
                }

                var docPathId = printParams.ManProcId.ToString();

                if ( File.Exists( Path.Combine( tempPath, docPathId + ".doc" ) ) )
                {
                    File.Delete( Path.Combine( tempPath, docPathId + ".doc" ) );
                }

                // The signature image is saved here. The shapes link to the same folder because
                // ReplaceImgTagsToWordTags is given the temp path plus the id and appends
                // "_files".
                var filesFolder = Path.Combine( tempPath, string.Format( "{0}_files", docPathId ) );

                if ( !Directory.Exists( filesFolder ) )
                {
                    Directory.CreateDirectory( filesFolder );
                }

                // Left at its default unless a signature is saved; in that case the shapes are
                // built with zero width and height.
                var propSize = new Size();

                SaveImagesToTempFolder(printParams, filesFolder, ref propSize );

                // Template is changed in place on printParams, so the caller's object holds the
                // converted HTML afterwards.
                printParams.Template = ReplaceImgTagsToWordTags( printParams.Template, Path.Combine( tempPath, docPathId ), filesFolder, propSize );
                // Adds the VML and Office namespaces to every "<html" occurrence so the v: and o:
                // shape tags are recognised.
                printParams.Template = Regex.Replace( printParams.Template, "<html", "<html xmlns:v=\"urn:schemas-microsoft-com:vml\" xmlns:o=\"urn:schemas-microsoft-com:office:office\"" );

                // The links are added only once: a template that already mentions filelist.xml is
                // left as is, and one without a <style> tag gets none. Every <style> occurrence
                // receives the prefix.
                if ( !(printParams.Template.Contains( "filelist.xml" )) && printParams.Template.Contains( "<style>" ) )
                {
                    string metaString = "<link rel=\"file-list\" href=\"" + filesFolder + "\\filelist.xml\">";
                    metaString += "<link rel=\"edit-time-data\" href=\"" + filesFolder + "\\editdata.mso\">";
                    metaString += "<!--[if !mso]><style>v\\:* {behavior:url(#default#vml);}</style><![endif]-->";
                    printParams.Template = Regex.Replace( printParams.Template, "<style>", metaString + "<style>" );
                }

                string pathFileName = Path.Combine( tempPath, docPathId + ".html" );
                // The HTML is written with StreamWriter's default UTF-8 encoding before Word opens
                // it.
                using ( StreamWriter sw = new StreamWriter( pathFileName ) )
                {
                    sw.Write( printParams.Template );
                }

                // The shared Word instance does the conversion, and its result path is returned.
                // Any exception above leaves the result empty.
                resultDocFileName = ComBO.HtmlToWordTransitive( pathFileName, GetWordApplication() );
            }
            catch ( Exception ex )
            {
                Logs<GenerationReportAuPhysicalController>.Error( "Ошибка при переводе html в word: {0}", ex );
            }

            return resultDocFileName;
        }

        private void SaveImagesToTempFolder(OBVEVO.Domain.MassReport.PrintParams printParams, string folderName, ref Size propSize )
        {
            try
            {
                // Only the manager signature is handled; its tag is found by the single-quoted
                // data-src attribute.
                var imageNames = new List<string>
                {
                    "manager_sign.png"
                };

                // The shape is fit inside a 110 by 110 box, while the PNG itself is saved at the
                // source size.
                var width = 110;
                var height = 110;

                Image image = null;

                foreach ( var imageName in imageNames )
                {
                    var imageTagRegex = new Regex( "<img data-src='" + imageName + "'(.*?) />" );

                    if ( imageTagRegex.Match( printParams.Template ).Success )
                    {
                        if ( imageName == "manager_sign.png" )
                        {
                            // The second call hits the signature cache filled by the first, so the
                            // row lookup happens once.
                            if ( GetSignImageCacheData(printParams) != null )
                            {
                                using ( Stream stream = new MemoryStream( GetSignImageCacheData(printParams) ) )
                                using ( Image source = Image.FromStream( stream ) )
                                {
                                    // The decoded image is copied into a Bitmap that does not
                                    // depend on the stream, so the later Save works after the
                                    // stream is disposed.
                                    image = new Bitmap( source );
                                }
                            }
                        }

                        if ( image != null )
                        {
                            var path = Path.Combine( folderName, imageName );
                            var ratio = 0d;

                            // The size is computed only while still unset, so a size already
                            // passed in by the caller is kept.
                            if ( propSize == default( Size ) )
                            {
                                propSize = GeneratorUtil.ProportionalScaleImage( image, width, height, ref ratio );
                            }

                            // The file takes the same image name that is passed to
                            // CreateShapeTagById, so the shape and the saved PNG line up.
                            image.Save( path, ImageFormat.Png );
                        }
                    }
                }
            }
            catch ( Exception ex )
            {
                // Errors are only logged; the caller goes on and builds shapes with whatever size
                // it has.
                Logs<GenerationReportAuPhysicalController>.Error( "Ошибка при сохранении изображений во временную папку: {0}", ex );
            }
        }

        private string ReplaceImgTagsToWordTags( string content, string fileName, string folderName, Size propSize, bool isPDF = false )
        {
            // Newlines become spaces first because '.' in these patterns does not match a newline,
            // so a tag or container split over lines would otherwise not match.
            var resultHtml = PrepareText( content );

            try
            {
                var imageNames = new List<string>
                {
                    "manager_sign.png"
                };
                // Counter that gives each container shape its own id.
                int globalId = 0;

                foreach ( var imageName in imageNames )
                {
                    if ( imageName != "manager_sign.png" )
                    {
                        continue;
                    }

                    //for images in div
                    var imageContainerRegex = new Regex( @"(<div class=""manager-sign-img-container"")(.*?)(</div>)", RegexOptions.None );

                    if ( imageContainerRegex.IsMatch( resultHtml ) )
                    {
                        // Each signature container div, from its opening tag to the first </div>,
                        // is swapped for one shape with the next id.
                        foreach ( Match imageContainer in imageContainerRegex.Matches( resultHtml ) )
                        {
                            var shape = GeneratorUtil.CreateShapeTagById( imageName, propSize.Width, propSize.Height, globalId.ToString(), fileName + "_files" );
                            globalId++;
                            // PDF output drops the o:title attribute. Within this class isPDF is
                            // left at false.
                            if ( isPDF )
                            {
                                var removeOTitleRegex = new Regex( @"o:title=""(.*?)""" );
                                shape = removeOTitleRegex.Replace( shape, string.Empty );
                            }
                            resultHtml = resultHtml.Replace( imageContainer.Value, shape );
                        }
                    }

                    //for simple images
                    var pattern = "<img data-src='" + imageName + "'(.*?) />";
                    var imageTagRegex = new Regex( pattern );

                    // Presence is tested on the original content, but replacement runs on the
                    // flattened text.
                    if ( imageTagRegex.Match( content ).Success )
                    {
                        var imageValue = "<br/>" + GeneratorUtil.CreateShapeTagById( imageName, propSize.Width, propSize.Height, globalId.ToString(), fileName + "_files" );
                        globalId++;
                        if ( isPDF )
                        {
                            var removeOTitleRegex = new Regex( @"o:title=""(.*?)""" );
                            imageValue = removeOTitleRegex.Replace( imageValue, string.Empty );
                        }
                        // Regex.Replace swaps every matching tag for the same shape string, so all
                        // simple signature images share one id.
                        resultHtml = Regex.Replace( resultHtml, pattern, imageValue );
                    }
                }
            }
            catch ( Exception ex )
            {
                // On failure the flattened text is returned with whatever replacements were
                // already made.
                Logs<GenerationReportAuPhysicalController>.Error( "Ошибка при замене тегов: {0}", ex );
            }

            return resultHtml;
        }

        private string PrepareText( string sourceText )
        {
            return sourceText.Replace( "\n", " " ).Trim();
        }

        public string ConvertReportToPdf( string reportPath, Word.Application wordApp )
        {
            // GetTempFileName creates an empty file, which becomes the conversion target. The path
            // is returned only when the conversion succeeds.
            var pdfPath = Path.GetTempFileName();

            return ComBO.TryConvertDocToPdf( reportPath, pdfPath, wordApp ) ? pdfPath : string.Empty;
        }

        public void KillWordObject()
        {
            try
            {
                // Quit and release sit in separate try blocks, so the release is still attempted
                // when Quit fails.
                _aWord?.Quit( Type.Missing, Type.Missing, Type.Missing );
            }
            catch
            {
                //ignored
            }
            try
            {
                Marshal.ReleaseComObject( _aWord );
            }
            catch
            {
                //ignored
            }
        }

        public void Dispose()
        {
            // Disposing is how a caller ends the shared Word instance.
            KillWordObject();
        }
    }
}
