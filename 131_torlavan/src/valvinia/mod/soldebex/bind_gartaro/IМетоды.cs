/*
 * Contract for one disposable connection. It returns lookup lists filtered by query strings, a
 * signature and a publication as torlavan.models objects. It also records publication accounting
 * and expenses, flags a procedure as filed, and saves batches of DocumentInfo. Because it inherits
 * IГенератор_документов, any implementation must also provide that interface's members.
 */
using torlavan.models;
using valvinia.mod.soldebex.models.documents;
using System;
using System.Collections.Generic;

namespace valvinia.mod.soldebex.bind_gartaro
{

    /// <summary>
    /// Members carry implicit values CommitInPau = 0 and Sign = 1.
    /// </summary>
    public enum MarkType
    {
        CommitInPau,
        Sign
    }

    /// <summary>
    /// Inherits IDisposable, so callers own the connection and must dispose it when done.
    /// </summary>
    public interface IМетоды : valvinia.mod.bind_gartaro.IГенератор_документов, IDisposable
    {
        Procedure GetProcedures(string manager_inn, string query);
        ExpenseType GetExpenseTypes(string query);
        ExpensePurpose GetExpensePurposes(string query);
        Signature GetSignature(string ИНН);
        Advertisement Sections(string procedure_id, string announcement_type, string query);
        Publication GetPublication(string procedure_id, string section_id, string ptype);
        /// <summary>
        /// Each argument, the date and time included, is passed as a string, and the result comes
        /// back as the same ok and message pair that AddPublicationExpense returns.
        /// </summary>
        AccountPublicationResult AccountPublication( string procedure_id, string date_time, string publish_newspaper_number, string post_advertisment_number, string message);
        AccountPublicationResult AddPublicationExpense(PublicationExpense расход);
        void Зарегистрировать_подачу_о_начале_процедуры(IПроцедура процедура,bool true_начали_false_снять_отметку_о_подаче);
        void Сохранить_документы_в_ФХ(IEnumerable<DocumentInfo> документы);

    }
}
