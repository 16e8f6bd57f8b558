/*
 * Reads the current manager, debtor and procedure from IMethod and turns them into the models the
 * form uses: a sender Manager with id 2 and a Procedure with id 1 that nests debtor, manager, SRO
 * and detail data. NormText flattens free-text fields, such as addresses and court names, into a
 * single line.
 */
using valvinia.evrono.Models;
using valvinia.mod.evrono;
using System.Text.RegularExpressions;

namespace valvinia.evrono.Classes
{
    public class PAUData
    {
        /// <summary>
        /// Example: a, U+200B, b, literal backslash-n, space, c, CR LF, d first becomes "a b\n
        /// c\r\nd", then "a b  c\r\nd", then "a b  c d", and finally "a b c d". Only plain spaces
        /// are collapsed, so tabs stay. Null or empty input gives "".
        /// </summary>
        public static string NormText(string s)
        {
            if (string.IsNullOrEmpty(s)) return "";
            // убрать невидимые символы
            s = Regex.Replace(s, @"[\u00AD\u200B\u200C\u200D\u2060\uFEFF]+", " ");
            // буквальные последовательности \r\n, \n, \r заменить пробелом
            s = s.Replace(@"\r\n", " ").Replace(@"\n", " ").Replace(@"\r", " ");
            // любые переводы строк / вертикаль
            s = Regex.Replace(s, @"[\r\n\u0085\u2028\u2029\v\f]+", " ");
            // сжать повторные пробелы
            s = Regex.Replace(s, @" {2,}", " ");
            return s.Trim();
        }

        public static Manager GetSenderItem(IMethod method)
        {
            EVRONOManager man = new EVRONOManager();
            // The name is joined with single spaces, so an empty patronymic leaves a trailing
            // space, as in "Ivanov Ivan ".
            man = method.Управляющий();
            Manager smanager = new Manager();
            // Fixed identifier for the sender entry, regardless of which manager is returned.
            smanager.id = 2;
            smanager.text = man.фамилия + " " + man.имя + " " + man.отчество;
            smanager.data = new ManagerData
            {
                фамилия = man.фамилия,
                имя = man.имя,
                отчество = man.отчество,
                тип = man.тип,
                ИНН = man.ИНН
            };
            return smanager;
        }

        public static Procedure GetProcedureItem(IMethod method)
        {
            // Each call queries IMethod again, so the result reflects the current state of the
            // debtor and manager.
            EVRONODebtor debt = method.Должник();
            EVRONOManager man = method.Управляющий();
            string letterAddr = method.ПолучитьАдресДляКорреспонденции();
            // Lowercased with the current culture before being stored as тип_процедуры.
            string proctype = method.ПолучитьТипПроцедуры().ToLower();

            // The ids are constants: procedure 1, debtor 0 and manager 1. Free-text fields go
            // through NormText, while identifiers and dates are copied unchanged.
            var procedureItem = new Procedure {
                id = 1,
                text = "над должником " + debt.наименование,
                data = new DebtorData {
                    id_debtor = 0,
                    Name = debt.наименование,
                    INN = debt.INN,
                    OGRN = debt.OGRN,
                    SNILS = debt.SNILS,
                    BankruptId = debt.BankruptId,
                    manager = new ManagerSRO {
                        id_manager = 1,
                        LastName = man.фамилия,
                        FirstName = man.имя,
                        MiddleName = man.отчество,
                        INN = man.ИНН,
                        SNILS = man.СНИЛС,
                        sro = new ProcedureSro {
                            RegNum = man.sro.RegNum,
                            Name = man.sro.Name,
                            INN = man.sro.INN,
                            OGRN = man.sro.OGRN,
                            Address = NormText(man.sro.Address),
                        }
                    },
                    детали = new DebtorDetail {
                        дата_рождения = debt.дата_рождения,
                        место_рождения = NormText(debt.место_рождения),
                        адрес_регистрации = NormText(debt.адрес_регистрации),
                        наименование_суда = NormText(debt.наименование_суда),
                        дата_решения = debt.дата_решения,
                        дата_заявления = debt.дата_заявления,
                        основание_введения = NormText(debt.основание_введения),
                        номер_дела = debt.номер_дела,
                        номер_сообщения_в_ефрсб = debt.номер_сообщения_в_ефрсб,
                        паспорт = new JSONDebtorPassport{
                            серия = debt.паспорт != null ? debt.паспорт.серия : default,
                            номер = debt.паспорт != null ? debt.паспорт.номер : default,
                            выдан = NormText(debt.паспорт != null ? debt.паспорт.выдан : null),
                            дата = debt.паспорт != null ? debt.паспорт.дата : default,
                            код = debt.паспорт != null ? debt.паспорт.код : default
                        },
                        PostAddress = NormText(letterAddr),
                        тип_процедуры = proctype
                    }
                }
            };

            // When the debtor has no passport, its fields take their default values and выдан
            // becomes "" through NormText(null).
            return procedureItem;
        }
    }
}
