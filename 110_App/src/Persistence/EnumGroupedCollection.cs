using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using App.Resources;

namespace Persistence {
    /// <summary>
    /// Абстрактный класс, описывающий контейнер, распределяющий файлы по значениям перечисления
    /// </summary>
    /// <typeparam name="T0">Класс, являющийся оболочкой для файла</typeparam>
    /// <typeparam name="T1">Тип перечисления, по которому будет производиться категоризация файлов</typeparam>
    public abstract class EnumGroupedCollection<T0, T1> : IGroupedCatalog<T0, T1> where T0 : class where T1 : Enum {
        /// <summary>
        /// Each enum value except the excluded one has its own list, created in the constructor and
        /// again in Clear, so indexing by such a value never misses.
        /// </summary>
        protected readonly IDictionary<T1, IList<T0>> Groups;
        /// <summary>
        /// The flat list in load order; Clear rebuilds the groups from it, so it is the only record
        /// that keeps files across a regrouping.
        /// </summary>
        private readonly List<T0> items;
        private readonly IEnumerable<T1> values;
        private readonly bool isFlags;

        public abstract bool IsLoaded { get; }

        /// <summary>
        /// Возвращает неизменяемый список всех файлов
        /// </summary>
        public IReadOnlyCollection<T0> Items {
            get {
                // Returns a read-only wrapper over the live list, so callers see later loads but
                // cannot add to it.
                return items.AsReadOnly();
            }
        }

        /// <summary>
        /// Конструктор абстрактного класса категоризации
        /// </summary>
        public EnumGroupedCollection() {
            items = new List<T0>();
            // определяем все значения указанного перечисления, исключая служебное значение
            values = Enum.GetValues(typeof(T1)).Cast<T1>().Where(key => Enum.GetName(typeof(T1), key) != StringTable.KX());
            // определяем, является ли объединяющий параметр флагом (помечен ли перечислением)
            isFlags = typeof(T1).IsDefined(typeof(FlagsAttribute), false);
            // создаем словарь, каждое значение в котором - отдельный список
            Groups = new Dictionary<T1, IList<T0>>();
            foreach (T1 value in values) {
                Groups.Add(value, new List<T0>());
            }
        }

        /// <summary>
        /// Добавляет файл в контейнер
        /// </summary>
        /// <param name="item">Файл, который необходимо добавить</param>
        public void Load22(T0 item) {
            // Grouping runs before the flat list is updated, so if GetGroupKey throws, the item is
            // in neither.
            this.AddToGroups(item);
            items.Add(item);
        }

        /// <summary>
        /// Реализация добавления файла в контейнер
        /// </summary>
        /// <param name="item">Файл, который необходимо добавить</param>
        private void AddToGroups(T0 item) {
            T1 key = this.GetGroupKey(item);
            // если объединяющий параметр - флаг, добавляем файл в список по каждому из соответствующих флагов
            if (isFlags) {
                // HasFlag is true for a zero-valued member whatever the key, so a defined zero
                // value collects every file; a key of 1|4 lands in the 1 and 4 lists.
                IEnumerable<T1> flags = values.Where(value => key.HasFlag(value));
                foreach (T1 flag in flags) {
                    // A file with several flags is stored once per matching flag, so the same file
                    // appears in several lists.
                    Groups[flag].Add(item);
                }
                // иначе добавляем файл в специфичный список
            } else {
                // Throws when the key is the excluded value or is not defined in the enum.
                Groups[key].Add(item);
            }
        }

        /// <summary>
        /// Добавляет файлы в контейнер
        /// </summary>
        /// <param name="files">Файлы, которые необходимо добавить</param>
        public void Load22(IEnumerable<T0> files) {
            foreach (T0 file in files) {
                this.Load22(file);
            }
        }

        /// <summary>
        /// Обновляет списки файлов
        /// </summary>
        public void Clear() {
            // Only the groups are dropped; items is kept, so despite its name this regroups every
            // loaded file rather than emptying the container.
            Groups.Clear();
            // заново создаем пустой список для каждого значения перечисления
            foreach (T1 value in values) {
                Groups.Add(value, new List<T0>());
            }
            // добавляем файлы заново
            foreach (T0 item in items) {
                // Keys are recomputed here, so a file whose key changed since loading moves to its
                // new lists.
                this.AddToGroups(item);
            }
        }

        /// <summary>
        /// Возвращает список файлов по указанному параметру
        /// </summary>
        /// <param name="key">Параметр, по которому сортируем файлы</param>
        /// <returns>Нужный список файлов</returns>
        public IEnumerable<T0> this[T1 key] {
            get {
                if (isFlags) {
                    // A combined key yields each matching flag's list in turn, so a file carrying
                    // two requested flags is returned twice.
                    IEnumerable<T1> flags = values.Where(value => key.HasFlag(value));
                    foreach (T1 flag in flags) {
                        foreach (T0 item in Groups[flag]) {
                            // The body runs lazily on enumeration; loading or clearing while
                            // enumerating a group list makes List throw InvalidOperationException.
                            yield return item;
                        }
                    }
                } else {
                    foreach (T0 item in Groups[key]) {
                        yield return item;
                    }
                }
            }
        }
    }
}
