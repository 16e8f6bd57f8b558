namespace GALRIRIX.Merger
{
    /// <summary>
    ///  Данный интерфейс является фасадом для более детальной информации о файле, которая должна быть прочитана
    ///  различными читателями.
    /// </summary>
    public interface IImportSource
    {
        /// <summary>
        /// Имя файла, который следует прочитать
        /// </summary>
        string FileName			{ get; }

        /// <summary>
        /// Задается ли флаг многословности объекту, который извлекает информацию из файла. Данный флаг сообщается объекту
        /// и он выполняет метод DoImport не выводя информации или выводя информацию о процессе выборки данных из файла.
        /// </summary>
        bool	 VerboseOutput				{ get; }

        /// <summary>
        /// Формировать хэш индексов или нет (деф. - формировать)
        /// </summary>
        bool	 DoNotCheckDuplicates		{ get; }

        /// <summary>
        /// Заполнять ли поля importen и importset для NegotiationResult в результате выборки
        /// </summary>
        bool	 DoNotNoteImportSource		{ get; }

        /// <summary>
        /// Selected from the types listed in PossibleFileTypes.
        /// </summary>
        int FileType					{ get; }
        /// <summary>
        /// Write-only: the caller provides the type choices, and the source reports the chosen one
        /// through FileType.
        /// </summary>
        ImportFileTypeSpecification[] PossibleFileTypes { set; }
    }

}
