/*
 * Holds a natural-person debtor's income and expense figures as strings, and Description
 * attributes carry a label for each field. The four money properties send every assignment through
 * a private helper that turns commas into dots, so stored sums share one separator whatever the
 * input used. The constructors make the text fields empty and the flags false, leave pName null,
 * and start the incomes list empty. PhysicIncomes rows fill that list and compare field by field.
 * A derived class marked Obsolete adds spouse, dependent and heir lists, which start out null.
 */
using OBVEVO.Domain.DebtorFamily.Dependent;
using OBVEVO.Domain.DebtorFamily.Heirs;
using OBVEVO.Domain.DebtorFamily.Spouse;
using System;
using System.Collections.Generic;
using System.ComponentModel;

namespace OBVEVO.Domain.Debtor
{
    public class DebtorPhysicalModel
    {
        /// <summary>
        /// These backing fields hold whatever the helper returned, so assigning null stores null.
        /// </summary>
        private string m_incomeSum;
        private string m_medicationSum;
        private string m_alimonyExpenses;
        private string m_otherSum;

        /// <summary>
        /// Returns null or empty input unchanged and otherwise replaces every comma with a dot. For
        /// example, "1500,75" becomes "1500.75" and "1,2,3" becomes "1.2.3". No number parsing or
        /// checking takes place.
        /// </summary>
        private string _CourtHearingTime(string _CourtHearingTime)
        {
            if (string.IsNullOrEmpty(_CourtHearingTime))
            {
                return _CourtHearingTime;
            }
            else
            {
                return _CourtHearingTime.Replace(",", ".");
            }
        }

        /// <summary>
        /// Gives the strings empty values so readers need not check them for null. pName is the
        /// exception and stays null.
        /// </summary>
        public DebtorPhysicalModel()
        {
            months = "";
            incomeSum = "";
            reasonIncomesExpenses = "";
            unemployed = false;
            medicationSum = "";
            reasonMedicationExpenses = "";
            alimonySum = "";
            reasonAlimonyExpenses = "";
            otherSum = "";
            reasonOtherExpenses = "";
            widower = false;
            reasonWidower = "";
            deceased = false;
            incomes = new List<PhysicIncomes>();
        }

        /// <summary>
        /// Chains to the parameterless constructor first, so all the defaults are in place before
        /// deceased is overwritten.
        /// </summary>
        public DebtorPhysicalModel(bool isDeceased) : this()
        {
            deceased = isDeceased;
        }


        /// <summary>
        /// Unlike the four sum properties, months is stored as given, without comma replacement.
        /// </summary>
        [Description("Количество месяцев")]
        public string months { get; set; }

        [Description("Среднемесячный доход")]
        public string incomeSum
        {
            get
            {
                return m_incomeSum;
            }
            set
            {
                // Every assignment, including the constructor's empty string, goes through the
                // helper, so no stored sum keeps a comma.
                m_incomeSum = _CourtHearingTime(value);
            }
        }

        [Description("Основание дохода")]
        public string reasonIncomesExpenses { get; set; }

        [Description("Гражданин признан безработным")]
        public bool unemployed { get; set; }

        [Description("Затраты на лечение")]
        public string medicationSum
        {
            get
            {
                return m_medicationSum;
            }
            set
            {
                m_medicationSum = _CourtHearingTime(value);
            }
        }

        [Description("Основание затрат на лечение")]
        public string reasonMedicationExpenses { get; set; }

        [Description("Затраты на алименты")]
        public string alimonySum
        {
            get
            {
                return m_alimonyExpenses;
            }
            set
            {
                m_alimonyExpenses = _CourtHearingTime(value);
            }
        }

        [Description("Основание затрат на алименты")]
        public string reasonAlimonyExpenses { get; set; }

        [Description("прочие затраты")]
        public string otherSum
        {
            get
            {
                return m_otherSum;
            }
            set
            {
                m_otherSum = _CourtHearingTime(value);
            }
        }

        [Description("Основание затрат на алименты")]
        public string reasonOtherExpenses { get; set; }

        [Description("Гражданин признан вдовцом/вдовой")]
        public bool widower { get; set; }

        [Description("Основание для статуса вдовы/ вдовца")]
        public string reasonWidower { get; set; }

        [Description("Умерший должник")]
        public bool deceased { get; set; }

        /// <summary>
        /// The whole list can be replaced, and assigning null discards the empty list the
        /// constructor created.
        /// </summary>
        [Description("Доходы должника")]
        public IList<PhysicIncomes> incomes { get; set; }

        [Description("Название процедуры, откуда открываем свойства должника")]
        public string pName { get; set; }
    }

    /// <summary>
    /// One income record. IncomeAll is numeric while AverageIncome stays text.
    /// </summary>
    public class PhysicIncomes
    {
        public string JobOwner { get; set; }
        public double IncomeAll { get; set; }
        public string AverageIncome { get; set; }
        public int StartMonth { get; set; }
        public int EndMonth { get; set; }
        public int Year { get; set; }
        public string InfoSource { get; set; }
        public string IncomeSource { get; set; }

        /// <summary>
        /// This is an overload, not an override of object.Equals, so object-typed calls and ==
        /// still use reference equality. It compares all eight fields with exact ==, including the
        /// double IncomeAll. A null argument makes the member access throw, and the catch turns
        /// that into false.
        /// </summary>
        public bool Equals(PhysicIncomes physicIncome)
        {
            try
            {
                return this.JobOwner == physicIncome.JobOwner && this.IncomeAll == physicIncome.IncomeAll && this.AverageIncome == physicIncome.AverageIncome && this.StartMonth == physicIncome.StartMonth && this.EndMonth == physicIncome.EndMonth && this.Year == physicIncome.Year && this.InfoSource == physicIncome.InfoSource && this.IncomeSource == physicIncome.IncomeSource;
            }
            catch
            {
                return false;
            }
        }
    }

    /// <summary>
    /// Информация о должнике-физ.лице, включая информацию о его семье
    /// </summary>
    [Obsolete("Для загрузки информации по супругам подключите AMA.Debtor.Main.dll к своему проекту и используйте класс DebtorFamilyDAO для загрузки / сохранения информации о супругах")]
    public class DebtorPhysicalModelToLoad : DebtorPhysicalModel
    {
        /// <summary>
        /// Супруги должника
        /// </summary>
        public IList<Spouse> spouses { get; set; }

        /// <summary>
        /// Иждивенцы должника
        /// </summary>
        public IList<Dependent> dependents { get; set; }

        /// <summary>
        /// Наследники должника
        /// </summary>
        public IList<DebtorHeir> heirs { get; set; }
    }
}
