/*
 * Shortens text fields of subjects to per-field maximum lengths, recording the display name of
 * each field that was cut. FixLengthField in the base class does all the trimming, and each
 * checker holds its limits as public instance fields and calls it for its own fields. All calls
 * share one ArrayList passed by ref; it is created only on the first cut, so a caller that passes
 * null gets null back when nothing was shortened. LengthFieldsChecker combines the part checkers
 * and skips any it holds as null. ChiefFieldsChecker and INNFieldsChecker only carry static limits
 * that other checkers copy into instance fields when they are constructed.
 */
using System;
using System.Collections.Generic;

using GALRIRIX.Economic.Import;
using System.Collections;
using OBVEVO.Common.CS.USettings;
using GALRIRIX.Economic.Subjects.Impl;
using OBVEVO.Common.CS.Controls;

namespace GALRIRIX.Economic.Subjects
{
    public class FieldChecker_base
    {
        /// <summary>
        /// Null becomes String.Empty, so null fields come back as "" even when nothing is cut. Text
        /// within the limit is returned as is; longer text keeps its first MaxLength characters,
        /// for example "1234567" with limit 6 becomes "123456" and the name is added. The same name
        /// can be added more than once if the list is reused.
        /// </summary>
        protected static string FixLengthField(string text, string name, int MaxLength, ref ArrayList cut_fields)
        {
            if (text == null)
                return String.Empty;
            if (text.Length <= MaxLength)
                return text;
            if (cut_fields == null)
            {
                cut_fields = new ArrayList();
            }
            cut_fields.Add(name);

            return text.Remove(MaxLength, text.Length - MaxLength);
        }

    }
    public class CustomFieldsChecker : FieldChecker_base
    {
        public CustomFieldsChecker()
        {

        }

        /// <summary>
        /// Default of 255 characters; being a public field, it can be changed before Check is
        /// called.
        /// </summary>
        public int MaxLength_CustomField = 255;
        /// <summary>
        /// Every custom field value is trimmed and reported under that field's own Name; the
        /// argument must be non-null.
        /// </summary>
        public void Check(ICustomFields customFieldsPerson, ref ArrayList cur_fields)
        {
            foreach (ICustomField customField in customFieldsPerson.CustomFields)
            {
                customField.Value = FixLengthField(customField.Value, customField.Name, MaxLength_CustomField, ref cur_fields);
            }
        }
    }

    public class AddressLengthFieldsChecker : FieldChecker_base
    {
        /// <summary>
        /// Limits are in characters and can be changed on each instance before Check.
        /// </summary>
        public int MaxLength_AddresLine = 250;
        public int MaxLength_City = 60;


        public int MaxLength_Province = 250;
        public int MaxLength_ZipCode = 6;

        public AddressLengthFieldsChecker()
        {
        }

        /// <summary>
        /// Trims line, city, province and zip in that order; the address must be non-null and
        /// implement both address interfaces.
        /// </summary>
        public void Check(IAddress address, ref ArrayList cut_fields)
        {
            ((IAddressWithoutProvince)address).AddressLine = FixLengthField(((IAddressWithoutProvince)address).AddressLine, "Адрес", MaxLength_AddresLine, ref cut_fields);
            ((IAddressWithoutProvince)address).City = FixLengthField(((IAddressWithoutProvince)address).City, "Город", MaxLength_City, ref cut_fields);
            ((IAddressWithCustomProvince)address).Province = FixLengthField(((IAddressWithCustomProvince)address).Province, "Регион", MaxLength_Province, ref cut_fields);
            ((IAddressWithoutProvince)address).ZipCode = FixLengthField(((IAddressWithoutProvince)address).ZipCode, "Индекс", MaxLength_ZipCode, ref cut_fields);
        }

        /// <summary>
        /// Gives the AddressPicker text boxes the same limits, so typed input cannot exceed what
        /// Check would keep.
        /// </summary>
        public void SetMaxLengthForControls(AddressPicker ctl)
        {
            ctl.textBoxRegion.MaxLength = MaxLength_Province;
            ctl.txtCity.MaxLength = MaxLength_City;
            ctl.txtAddr.MaxLength = MaxLength_AddresLine;
            ctl.txtIndex.MaxLength = MaxLength_ZipCode;
        }

    }
    public class LegalPersonLengthFieldsChecker : FieldChecker_base
    {
        public int MaxLength_Name = 250;
        public int MaxLength_ShortName = 200;
        public int MaxLength_NameTo = 250;

        /// <summary>
        /// Trims name, short name and the name-to field, each with its own limit.
        /// </summary>
        public void Check(ILegalPerson lp, ref ArrayList cut_fields)
        {
            lp.Name = FixLengthField(lp.Name, "Наименование", MaxLength_Name, ref cut_fields);
            lp.ShortName = FixLengthField(lp.ShortName, "Сокр. наименование", MaxLength_ShortName, ref cut_fields);
            lp.NameTo = FixLengthField(lp.NameTo, "Кому", MaxLength_NameTo, ref cut_fields);
        }
    }
    public class NaturalPersonLengthFieldsChecker : FieldChecker_base
    {
        public int MaxLength_FirstName = 100;
        public int MaxLength_MiddleName = 100;
        public int MaxLength_LastName = 100;

        /// <summary>
        /// Trims last, first and middle name, each to 100 characters by default.
        /// </summary>
        public void Check(INaturalPerson np, ref ArrayList cut_fields)
        {
            np.LastName = FixLengthField(np.LastName, "Фамилия", MaxLength_LastName, ref cut_fields);
            np.FirstName = FixLengthField(np.FirstName, "Имя", MaxLength_FirstName, ref cut_fields);
            np.MiddleName = FixLengthField(np.MiddleName, "Отчество", MaxLength_MiddleName, ref cut_fields);
        }
    }
    public class ChiefFieldsChecker
    {
        public ChiefFieldsChecker()
        {
        }

        /// <summary>
        /// These statics are read once when another checker's instance fields are initialized, so
        /// changing them later does not affect checkers already created.
        /// </summary>
        public static int MaxLength_Position = 250;
        public static int MaxLength_Ogranization = 250;
        public static int MaxLength_Under = 250;
        public static int MaxLength_ChiefFirstName = 25;
        public static int MaxLength_ChiefLastName = 25;
        public static int MaxLength_ChiefMiddleName = 25;
    }

    public class INNFieldsChecker
    {
        public INNFieldsChecker()
        {
        }
        public static int MaxLength_INN = 12;
    }

    public class AdditinalDataNaturalPersonFieldsChecker : FieldChecker_base
    {

        public int MaxLength_BirthPlace = 100;

        public int MaxLength_PassportSeries = 4; //серия 
        public int MaxLength_PassportNumber = 6; //номер 
        public int MaxLength_WhoIssued = 250; //кем выдан
        public int MaxLength_Ogranization = ChiefFieldsChecker.MaxLength_Ogranization;
        public int MaxLength_Position = ChiefFieldsChecker.MaxLength_Position;
        public int MaxLength_Under = ChiefFieldsChecker.MaxLength_Under;
        
        public int MaxLength_INN = INNFieldsChecker.MaxLength_INN;

        /// <summary>
        /// Passport fields are trimmed only when a passport is present, but Chief is dereferenced
        /// without a test and must be non-null. The chief's document base is trimmed with the Under
        /// limit.
        /// </summary>
        public void Check(IAdditionalDataNaturalPerson anp, ref ArrayList cut_fields)
        {
            anp.BirthPlace = FixLengthField(anp.BirthPlace, "Место рождения", MaxLength_BirthPlace, ref cut_fields);

            if (anp.Passport!=null)
            {
                INaturalPersonPassportInfo passport = anp.Passport;
                passport.Series = FixLengthField(passport.Series, "Серия паспорта", MaxLength_PassportSeries, ref cut_fields);
                passport.Number = FixLengthField(passport.Number, "Номер паспорта", MaxLength_PassportNumber, ref cut_fields);
                passport.WhoIssued = FixLengthField(passport.WhoIssued, "Кем выдан паспорт", MaxLength_WhoIssued, ref cut_fields);
            }

            // Same base method as the unqualified calls above, written with the class name.
            anp.Organization = FieldChecker_base.FixLengthField(anp.Organization, "Организация", MaxLength_Ogranization, ref cut_fields);
            anp.Position = FieldChecker_base.FixLengthField(anp.Position, "Должность", MaxLength_Position, ref cut_fields);
            anp.Chief.DocumentBase = FixLengthField(anp.Chief.DocumentBase, "На основании", MaxLength_Under, ref cut_fields);
            anp.INN = FixLengthField(anp.INN, "ИНН", MaxLength_INN, ref cut_fields);

        }

    }

    public class AdditionalDataLegalPersonFieldsChecker : FieldChecker_base
    {
        public int MaxLength_ChiefFirstName = ChiefFieldsChecker.MaxLength_ChiefFirstName;
        public int MaxLength_ChiefLastName = ChiefFieldsChecker.MaxLength_ChiefLastName;
        public int MaxLength_ChiefMiddleName = ChiefFieldsChecker.MaxLength_ChiefMiddleName;
        public int MaxLength_INN = INNFieldsChecker.MaxLength_INN;
        public int MaxLength_KPP = 9; 

        public int MaxLength_OGRN = 15; 
        public int MaxLength_OKPO = 10; 

        public int MaxLength_OKVED = 250; 
        public int MaxLength_OKFS = 2;
        public int MaxLength_OKOPF = 2;

        public int MaxLength_RS = 20; 
        public int MaxLength_NameBank = 250; 
        public int MaxLength_BIK = 9; 
        public int MaxLength_KS = 20;
        public int MaxLength_RKC = 250; 
        public int MaxLength_Under = ChiefFieldsChecker.MaxLength_Under;
        public int MaxLength_Position = ChiefFieldsChecker.MaxLength_Position;

        /// <summary>
        /// Chief must be non-null since its fields are read directly. Identifiers are trimmed
        /// first, then the bank details.
        /// </summary>
        public void Check(IAdditionalDataLegalPerson alp, ref ArrayList cut_fields)
        {
            alp.Chief.FirstName = FieldChecker_base.FixLengthField(alp.Chief.FirstName, "Имя руководителя", MaxLength_ChiefFirstName, ref cut_fields);
            alp.Chief.LastName = FieldChecker_base.FixLengthField(alp.Chief.LastName, "Фамилия руководителя", MaxLength_ChiefLastName, ref cut_fields);
            alp.Chief.MiddleName = FieldChecker_base.FixLengthField(alp.Chief.MiddleName, "Отчество руководителя", MaxLength_ChiefMiddleName, ref cut_fields);
            alp.Chief.DocumentBase = FieldChecker_base.FixLengthField(alp.Chief.DocumentBase, "Основание", MaxLength_Under, ref cut_fields);
            alp.Chief.Position = FieldChecker_base.FixLengthField(alp.Chief.Position, "Должность", MaxLength_Position, ref cut_fields);

            alp.INN = FieldChecker_base.FixLengthField(alp.INN, "ИНН", MaxLength_INN, ref cut_fields);
            alp.KPP = FieldChecker_base.FixLengthField(alp.KPP, "КПП", MaxLength_KPP, ref cut_fields);

            alp.OGRN = FieldChecker_base.FixLengthField(alp.OGRN, "ОГРН", MaxLength_OGRN, ref cut_fields);
            alp.OKPO = FieldChecker_base.FixLengthField(alp.OKPO, "ОКПО", MaxLength_OKPO, ref cut_fields);

            alp.OKVED = FieldChecker_base.FixLengthField(alp.OKVED, "ОКВЭД", MaxLength_OKVED, ref cut_fields);
            alp.OKFS = FieldChecker_base.FixLengthField(alp.OKFS, "ОКФС", MaxLength_OKFS, ref cut_fields);
            alp.OKOPF = FieldChecker_base.FixLengthField(alp.OKOPF, "ОКОПФ", MaxLength_OKOPF, ref cut_fields);

            // Only the first bank account is trimmed; any others in the list are left unchanged.
            if (alp.BankAccounts != null && alp.BankAccounts.Count > 0)
            {
                IBankAccount ba = alp.BankAccounts[0] as IBankAccount;
                ba.RS = FieldChecker_base.FixLengthField(ba.RS, "Расчетный счет", MaxLength_RS, ref cut_fields);
                if (ba.Bank != null)
                {
                    IBank bank = ba.Bank;
                    bank.Name = FieldChecker_base.FixLengthField(bank.Name, "Название банка", MaxLength_NameBank, ref cut_fields);

                    // Bank and BankInfo are each tested for null, so a partly filled account is
                    // trimmed as far as it goes.
                    if (bank.BankInfo != null)
                    {
                        bank.BankInfo.BIK = FieldChecker_base.FixLengthField(bank.BankInfo.BIK, "БИК", MaxLength_BIK, ref cut_fields);
                        bank.BankInfo.KS = FieldChecker_base.FixLengthField(bank.BankInfo.KS, "К/C", MaxLength_KS, ref cut_fields);
                        bank.BankInfo.RKC = FieldChecker_base.FixLengthField(bank.BankInfo.RKC, "Название РКЦ", MaxLength_RKC, ref cut_fields);
                    }
                }
            }
        }

    }

    public class LengthFieldsChecker : FieldChecker_base
    {
        /// <summary>
        /// Public part checkers; any left null is skipped by Check.
        /// </summary>
        public AddressLengthFieldsChecker address_checker;
        public LegalPersonLengthFieldsChecker legal_person_checker;
        public NaturalPersonLengthFieldsChecker natural_person_checker;
        public AdditinalDataNaturalPersonFieldsChecker add_natural_person_checker;
        public AdditionalDataLegalPersonFieldsChecker add_legal_person_checker;
        public CustomFieldsChecker custom_fields_checker;

        /// <summary>
        /// Leaves every part checker null, so Check trims only note, email and phone.
        /// </summary>
        public LengthFieldsChecker()
        {

        }

        /// <summary>
        /// Leaves the additional-data and custom-field checkers null, so those parts are not
        /// trimmed.
        /// </summary>
        public LengthFieldsChecker(AddressLengthFieldsChecker address_checker, LegalPersonLengthFieldsChecker legal_person_checker, NaturalPersonLengthFieldsChecker natural_person_checker)
        {
            this.address_checker = address_checker;
            this.legal_person_checker = legal_person_checker;
            this.natural_person_checker = natural_person_checker;
        }

        public LengthFieldsChecker(
                                    AddressLengthFieldsChecker address_checker, 
                                    LegalPersonLengthFieldsChecker legal_person_checker, 
                                    NaturalPersonLengthFieldsChecker natural_person_checker,
                                    AdditionalDataLegalPersonFieldsChecker add_legal_person_checker,
                                    AdditinalDataNaturalPersonFieldsChecker add_natural_person_checker,
                                    CustomFieldsChecker custom_fields_checker
                                    )
        {
            this.address_checker = address_checker;
            this.legal_person_checker = legal_person_checker;
            this.natural_person_checker = natural_person_checker;
            this.add_legal_person_checker = add_legal_person_checker;
            this.add_natural_person_checker = add_natural_person_checker;
            this.custom_fields_checker = custom_fields_checker;
        }

        /// <summary>
        /// Builds a checker holding all six part checkers with their default limits.
        /// </summary>
        public static LengthFieldsChecker CreateForPePro()
        {
            return new LengthFieldsChecker(new AddressLengthFieldsChecker(), new LegalPersonLengthFieldsChecker(), new NaturalPersonLengthFieldsChecker(),
                                             new AdditionalDataLegalPersonFieldsChecker(), new AdditinalDataNaturalPersonFieldsChecker(), new CustomFieldsChecker());
        }

        /// <summary>
        /// Limits for the fields shared by every subject.
        /// </summary>
        public int MaxLength_Note = 255;

        public int MaxLength_EMail = 100;
        public int MaxLength_Phone = 12;
      
        /// <summary>
        /// Trims note, email and phone, then custom fields, addresses and finally the
        /// person-specific parts. em must implement IPhoned and IPostAddressed, since those casts
        /// are used without a test, and its Type decides which person checkers run.
        /// </summary>
        public void Check(ISubject em, ref ArrayList cut_fields)
        {


            em.Note = FixLengthField(em.Note, "Примечания", MaxLength_Note, ref cut_fields);
            em.Email = FixLengthField(em.Email, "email", MaxLength_EMail, ref cut_fields);
            (em as IPhoned).Phone = FixLengthField((em as IPhoned).Phone, "Телефон", MaxLength_Phone, ref cut_fields);

            if (custom_fields_checker != null)
            {
                ICustomFields customFields = em as ICustomFields;
                if (customFields != null)
                {
                    custom_fields_checker.Check(customFields, ref cut_fields);
                }
            }
            if (address_checker != null)
            {
                // The post address is always trimmed; legal and real addresses only when em
                // implements those interfaces.
                address_checker.Check(((IPostAddressed)em).Address, ref cut_fields);

                ILegalAddressed plaw = em as ILegalAddressed;
                if (plaw != null)
                {
                    address_checker.Check(plaw.LegalAddress, ref cut_fields);
                }
                IRealAddressed freal = em as IRealAddressed;
                if (freal != null)
                {
                    address_checker.Check(freal.RealAddress, ref cut_fields);
                }
            }

            // The branch follows em.Type, not em's runtime type; anything not assignable to
            // INaturalPerson is cast to ILegalPerson, which throws if em is not one.
            if (typeof(INaturalPerson).IsAssignableFrom(em.Type))
            {
                INaturalPerson np = (INaturalPerson)em;
                if (natural_person_checker != null)
                {
                    natural_person_checker.Check(np, ref cut_fields);
                }
                if (add_natural_person_checker != null)
                {
                    // np must also implement IAdditionalDataNaturalPerson, because that Check
                    // reads its members without a null test.
                    add_natural_person_checker.Check(np as IAdditionalDataNaturalPerson, ref cut_fields);
                }
            }
            else
            {
                ILegalPerson lp = (ILegalPerson)em;

                if (legal_person_checker != null)
                {
                    legal_person_checker.Check(lp, ref cut_fields);
                }
                if (add_legal_person_checker != null)
                {
                    // Likewise lp must implement IAdditionalDataLegalPerson for this Check to read
                    // its members.
                    add_legal_person_checker.Check(lp as IAdditionalDataLegalPerson, ref cut_fields);
                }
            }

        }
    }
}
