/*
 * Pairs a code string with its description, and ParseCode maps the code onto a member of any enum
 * type, falling back to that enum's default.
 */
namespace Efrsb.Messages {
    /// <remarks/>
    public class CodedEntry {
        
        private string codeField;
        
        private string descriptionField;
        
        /// <remarks/>
        public string Code {
            get {
                return this.codeField;
            }
            set {
                this.codeField = value;
            }
        }
        
        /// <remarks/>
        public string Description {
            get {
                return this.descriptionField;
            }
            set {
                this.descriptionField = value;
            }
        }
        
        /// <summary>
        /// Разбор кода в значение перечисления
        /// </summary>
        public TEnum ParseCode<TEnum>() where TEnum : struct {
            // The struct constraint alone still admits int or DateTime, so this runtime check
            // rejects non-enum types.
            if (!typeof(TEnum).IsEnum) {
                throw new System.ArgumentException(global::App.Resources.StringTable.EnumTypeExpected());
            }
            
            if (!string.IsNullOrEmpty(this.Code)) {
                // The match against member names is exact and case-sensitive, so "1" or a
                // different casing finds no name and skips parsing.
                string name = System.Linq.Enumerable.FirstOrDefault(
                    System.Enum.GetNames(typeof(TEnum)),
                    item => item == this.Code);
                if (name != null) {
                    TEnum value;
                    if (System.Enum.TryParse<TEnum>(name, true, out value)) {
                        return value;
                    }
                }
            }
            
            // A null, empty or unmatched code returns the enum's zero value.
            return default(TEnum);
        }
    }
}
