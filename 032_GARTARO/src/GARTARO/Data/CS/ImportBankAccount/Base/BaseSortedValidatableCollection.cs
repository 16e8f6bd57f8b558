using System;
using System.Collections.Generic;
using System.Linq;

namespace GARTARO.Data.CS.ImportBankAccount.Base
{
    /// <summary>
    /// Holds models sorted by the flags of their validation status: each model is validated as it is added
    /// and filed under every flag its status holds; the indexer gives the models with any of the flags asked.
    /// </summary>
    public abstract class BaseSortedValidatableCollection<TModel, TStatus> where TStatus : struct, Enum
    {
        private readonly List<TModel> _models = new List<TModel>();

        /// <summary>The models filed under each flag of TStatus, in the order they were added.</summary>
        protected readonly IDictionary<TStatus, List<TModel>> _sortedModels = new Dictionary<TStatus, List<TModel>>();

        protected BaseSortedValidatableCollection()
        {
            foreach (TStatus flag in Flags)
            {
                _sortedModels.Add(flag, new List<TModel>());
            }
        }

        private static IEnumerable<TStatus> Flags => Enum.GetValues(typeof(TStatus)).Cast<TStatus>().Where(value => Convert.ToInt64(value) != 0);

        /// <summary>Whether models stand under a status that blocks the import.</summary>
        public abstract bool HasInvalidData { get; }

        public abstract TStatus Validate(TModel model);

        public IEnumerable<TModel> this[TStatus status]
        {
            get
            {
                long mask = Convert.ToInt64(status);
                return _models.Where(model => Flags.Any(flag => (Convert.ToInt64(flag) & mask) != 0 && _sortedModels[flag].Contains(model))).ToList();
            }
        }

        public void Add(TModel model)
        {
            File(model);
            _models.Add(model);
        }

        public void AddRange(IEnumerable<TModel> models)
        {
            foreach (TModel model in models)
            {
                Add(model);
            }
        }

        /// <summary>Validates every model again (after their data changed) and files them anew.</summary>
        public void UpdateStatuses()
        {
            foreach (List<TModel> group in _sortedModels.Values)
            {
                group.Clear();
            }
            foreach (TModel model in _models)
            {
                File(model);
            }
        }

        private void File(TModel model)
        {
            long status = Convert.ToInt64(Validate(model));
            foreach (TStatus flag in Flags.Where(flag => (Convert.ToInt64(flag) & status) != 0))
            {
                _sortedModels[flag].Add(model);
            }
        }
    }
}
