/*
 * Holds a debtor's income and expense figures, status flags and income records, and normalizes sum
 * text when it is assigned. The constructors give every text field except pName an empty string
 * and start incomes as an empty list, so a fresh model has no nulls in those fields. PhysicIncomes
 * describes one income record, and DebtorPhysicalModelToLoad adds spouse, dependent and heir
 * lists.
 */
using OBVEVO.Domain.DebtorFamily.Spouse;
using OBVEVO.Domain.DebtorFamily.Dependent;
using OBVEVO.Domain.DebtorFamily.Heirs;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using Newtonsoft.Json;


namespace OBVEVO.Domain.Debtor
{
    public class DebtorPhysicalModel
    {
        public DebtorPhysicalModel()
        {
            months = "" ;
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
        /// Chains to the parameterless constructor first, so all defaults are set before the
        /// deceased flag is overridden.
        /// </summary>
        public DebtorPhysicalModel(bool isDeceased) : this()
        {
            deceased = isDeceased;
        }

        
        /// <summary>
        /// No JsonProperty attributes are used here, so with default serializer settings these
        /// lowercase property names become the JSON keys; Description only holds Russian labels.
        /// </summary>
        [Description("Количество месяцев")]
        public string months { get; set; }

        private string _incomeSum;
        [Description("Среднемесячный доход")]
        public string incomeSum 
        {
            get { return _incomeSum; }
            // Each sum setter routes the value through GetSumValueForJson, so no comma survives in
            // the stored text.
            set { _incomeSum = GetSumValueForJson(value); }
        }

        [Description("Основание дохода")]
        public string reasonIncomesExpenses { get; set; }

        [Description("Гражданин признан безработным")]
        public bool unemployed { get; set; }

        private string _medicationSum;
        [Description("Затраты на лечение")]
        public string medicationSum
        {
            get { return _medicationSum; }
            set { _medicationSum = GetSumValueForJson(value); }
        }

        [Description("Основание затрат на лечение")]
        public string reasonMedicationExpenses { get; set; }

        private string _alimonySum;
        [Description("Затраты на алименты")]
        public string alimonySum 
        {
            get { return _alimonySum; }
            set { _alimonySum = GetSumValueForJson(value); }
        }

        [Description("Основание затрат на алименты")]
        public string reasonAlimonyExpenses { get; set; }

        private string _otherSum;
        [Description("прочие затраты")]
        public string otherSum 
        {
            get { return _otherSum; }
            set { _otherSum = GetSumValueForJson(value); }
        }

        [Description("Основание затрат на алименты")]
        public string reasonOtherExpenses { get; set; }

        [Description("Гражданин признан вдовцом/вдовой")]
        public bool widower { get; set; }
        
        [Description("Основание для статуса вдовы/ вдовца")]
        public string reasonWidower { get; set; }

        [Description("Умерший должник")]
        public bool deceased { get; set; }

        [Description("Доходы должника")]
        public IList<PhysicIncomes> incomes { get; set; }


        [Description("Название процедуры, откуда открываем свойства должника")]
        public string pName { get; set; }

        /// <summary>
        /// Returns null or empty input unchanged and otherwise replaces every comma with a dot, so
        /// "1234,56" becomes "1234.56"; it does not check that the result is a number.
        /// </summary>
        private string GetSumValueForJson(string value)
        {
            if (string.IsNullOrEmpty(value))
            {
                return value;
            }
            else
            {
                return value.Replace(",", ".");
            }
        }
    }

    /// <summary>
    /// One income record: a period from StartMonth to EndMonth in Year, a total kept as a double
    /// and an average kept as text.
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
        /// Compares all eight fields, using exact double equality for IncomeAll. A null argument
        /// throws inside the try and is caught, which gives false. This overload does not override
        /// object.Equals, so List.Contains, dictionaries and == still use reference equality.
        /// </summary>
        public bool Equals(PhysicIncomes physicIncome)
        {
            try
            {
                return JobOwner == physicIncome.JobOwner && IncomeAll == physicIncome.IncomeAll &&
                       AverageIncome == physicIncome.AverageIncome && StartMonth == physicIncome.StartMonth &&
                       EndMonth == physicIncome.EndMonth && Year == physicIncome.Year &&
                       InfoSource == physicIncome.InfoSource && IncomeSource == physicIncome.IncomeSource;
            }
            catch
            {
                return false;
            }
        }
    }

    /// <summary>
    /// Marked obsolete; its message points spouse loading and saving to another class. The three
    /// lists have no initializer and stay null until assigned.
    /// </summary>
    [Obsolete("Для загрузки информации по супругам подключите AMA.Debtor.Main.dll к своему проекту и используйте класс DebtorFamilyDAO для загрузки / сохранения информации о супругах")]
    public class DebtorPhysicalModelToLoad : DebtorPhysicalModel
    {
        public IList<Spouse> spouses { get; set; }
        public IList<Dependent> dependents { get; set; }
        public IList<DebtorHeir> heirs { get; set; }
    }
}
