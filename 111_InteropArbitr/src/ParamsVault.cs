using System.Linq;

namespace Interop.Arbitr
{
	  /// <summary>
	  ///Class for parameters vault
	  /// </summary>
	  public sealed class ParamsVault : NamedParamList
    {
        /// <summary>
        /// Singleton instance holder.
        /// </summary>
        private static ParamsVault _instance;

        private ParamsVault()
        {
            _instance = this;
        }

        /// <summary>
        /// Create singleton instance and parameters holder
        /// </summary>
        public static ParamsVault Instance
        {
            // The private constructor stores itself in _instance, so only the first call creates a
            // new vault.
            get { return _instance ?? new ParamsVault(); }
        }
		
		/// <summary>
		/// Функция добавления параметра в хранилище
		/// </summary>
		/// <param name="key">Ключ элемента</param>
		/// <param name="value">Значение элемента</param>
        public void AddData(string key, object value)
        {
            // Keys stay unique: an existing key has its value replaced in place rather than a
            // second entry added.
            if (this.All(e => e.Key != key))
            {
                Add(new NamedParam(key, value));
            }
            else
            {
                this.First(e => e.Key == key).value = value;
            }
        }
		
		/// <summary>
		/// Функция очистки хранилища
		/// </summary>
        public void ClearVault()
        {
        	// Clears entries only; the single instance stays the same object.
        	Clear();
        }
    }
}
