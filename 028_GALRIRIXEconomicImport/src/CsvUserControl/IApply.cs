namespace GALRIRIX.Economic.Import.CsvUserControl {
    
    /// <summary>
    /// Provides interface for classes that has Apply and Save methods
    /// </summary>
    public interface IApply {
        
        /// <summary>
        /// Соglasuet changes in form with the settings
        /// Metod uses for exchanging settings between MDI window and your form.
        /// </summary>
        void Apply();
        /// <summary>
        /// Save of settings (sharing your Settings with MDI window)
        /// </summary>
        void Save();
    }
}
