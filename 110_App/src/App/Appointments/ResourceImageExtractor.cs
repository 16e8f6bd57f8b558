namespace App.Appointments
{
    /// <summary>
    /// Вспомогательный класс для работы с текстом и картинками
    /// </summary>
    internal class ResourceImageExtractor
    {
        private static readonly log4net.ILog _log = log4net.LogManager.GetLogger(typeof(ResourceImageExtractor));

        /// <summary>
        /// Сохраняет картинку в отдельном файле.
        /// </summary>
        /// <returns>Имя файла с картинкой.</returns>
        public static string SaveEmbeddedImage()
        {
            // The file name is fixed, so every call writes to the same temp path and overwrites
            // the previous image.
            string t_path = System.IO.Path.Combine(System.IO.Path.GetTempPath(), App.Resources.StringTable.FrameImageFileName());

            System.Reflection.Assembly t_assembly = System.Reflection.Assembly.GetExecutingAssembly();

            // Выборка имени ресурса из текущей сборки
            string t_resName = System.Linq.Enumerable.FirstOrDefault(t_assembly.GetManifestResourceNames(),
                t_rName => t_rName.Contains(App.Resources.StringTable.FrameImageResourceName())
            );

            // Формирование картинки рамки. Параметры качества по умолчанию.
            System.Drawing.Bitmap t_image = new System.Drawing.Bitmap(t_assembly.GetManifestResourceStream(t_resName));

            // Сохранить ресурс в файле
            t_image.Save(t_path);
            return t_path;
        }

        /// <summary>
        /// Удаляет переданный файл.
        /// </summary>
        /// <param name="pFileName">Имя файла.</param>
        public static void DeleteIfExists(string pFileName)
        {
            // The existence check lets callers pass a name that was never created; Delete can
            // still throw if the file is locked or access is denied.
            if (!System.IO.File.Exists(pFileName))
                return;

            System.IO.File.Delete(pFileName);
        }
    }
}
