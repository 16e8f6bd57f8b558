/*
 * Holds every field singleton in static arrays and indexes them by their GetProcessedCount char.
 * The static constructor builds the arrays and the key table before any instance or static member
 * is used. Register publishes eleven of the arrays as named rule groups, and FindColumn and
 * GetField resolve a key to its field. Key 'G' is handled apart from the table.
 */
using System;
using System.Collections;
using App.Addressing;
using App.Import2;
using System.Collections.Generic;
using App.Calendar.Services;
using App.Resources;

namespace App.Controls
{
    public class FieldRegistry: global::PersonalPropertyReports.ModuleProvider
    {
        /// <summary>
        /// Created on the first GetRegistry call; the constructor is public, so other instances can
        /// also exist.
        /// </summary>
        private static FieldRegistry instance = null;

        /// <summary>
        /// Boxed char keys mapped to ITextDocument values, filled once in the static constructor
        /// and only read afterwards.
        /// </summary>
        private static Hashtable fieldsByKey;

        public static global::App.Import2.ITextDocument[] CoreFields;

        public static global::App.Import2.ITextDocument[] ExtraFields;

        public static global::App.Import2.ITextDocument[] ContactFields;

        public static global::App.Import2.ITextDocument[] FullAddressFields;

        public static global::App.Import2.ITextDocument[] PersonFields;

        public static global::App.Import2.ITextDocument[] DocumentFields;

        public static global::App.Import2.ITextDocument[] OrganizationFields;

        public static global::App.Import2.ITextDocument[] ReferenceFields;

        public static global::App.Import2.ITextDocument[] RegistrationFields;

        public static global::App.Import2.ITextDocument[] IdentityFields;

        public static global::App.Import2.ITextDocument[] BirthFields;

        public static global::App.Import2.ITextDocument[] ProfileFields;

        public static global::App.Import2.ITextDocument[] NameFields;

        public static global::App.Import2.ITextDocument[] DefaultFieldsList;
     
        #region Часть класса "X" формируемая инструментом

        /// <summary>
        /// Creates the instance on first use, and later calls return the same object.
        /// </summary>
        public static FieldRegistry GetRegistry()
        {
            if (instance == null)
            {
                instance = new FieldRegistry();
            }
            return instance;
        }
        /// <summary>
        /// Reports no module types, as an empty array rather than null.
        /// </summary>
        protected override Type[] GetModuleTypes()
        {
            return new Type[0];
        }
        /// <summary>
        /// The static constructor has filled every array before any instance exists, so no group
        /// receives a null array. Group order follows the Add calls. Each group's name comes from
        /// StringTable, and some names are reused by two groups.
        /// </summary>
        protected override void Register(global::PersonalPropertyReports.Registry2 registry)
        {
            List<global::PersonalPropertyReports.RuleGroup> groups = new List<global::PersonalPropertyReports.RuleGroup>();
            groups.Add(new global::PersonalPropertyReports.RuleGroup(StringTable.dPm(), CoreFields));
            groups.Add(new global::PersonalPropertyReports.RuleGroup(StringTable.dPN(), PersonFields));
            groups.Add(new global::PersonalPropertyReports.RuleGroup(StringTable.BxZ(), DocumentFields));
            groups.Add(new global::PersonalPropertyReports.RuleGroup(StringTable.BCw(), OrganizationFields));
            groups.Add(new global::PersonalPropertyReports.RuleGroup(StringTable.Bwk(), RegistrationFields));
            groups.Add(new global::PersonalPropertyReports.RuleGroup(StringTable.Mw(), IdentityFields));
            groups.Add(new global::PersonalPropertyReports.RuleGroup(StringTable.Bww(), BirthFields));
            groups.Add(new global::PersonalPropertyReports.RuleGroup(StringTable.Bwq(), ProfileFields));
            groups.Add(new global::PersonalPropertyReports.RuleGroup(StringTable.Bwh(), NameFields));
            groups.Add(new global::PersonalPropertyReports.RuleGroup(StringTable.BxZ(), FullAddressFields));
            groups.Add(new global::PersonalPropertyReports.RuleGroup(StringTable.Bwh(), ExtraFields));
            registry.Groups = groups.ToArray();
        }
        /// <summary>
        /// Delegates to the static lookup, so every instance shares the same table.
        /// </summary>
        public override global::App.Import2.ITextDocument FindColumn(char key)
        {
            return GetField(key);
        }
        /// <summary>
        /// For an unknown key the Hashtable indexer yields null, and null is returned.
        /// </summary>
        public static global::App.Import2.ITextDocument GetField(char key)
        {
            if (key != 'G')
            {
                return (global::App.Import2.ITextDocument)fieldsByKey[key];
            }
            // 'G' never reaches the table. Each call builds a new ValueListField with the
            // parameterless constructor, so callers neither share it nor receive
            // ValueListField.Instance.
            global::App.Import2.ITextDocument field = new global::App.Calendar.Services.ValueListField();
            return field;
        }
        #endregion
        #region Часть класса "X" формируемая вручную
        /// <summary>
        /// Runs once, before the first use of the class. An exception here, such as a duplicate
        /// key, makes every later use of FieldRegistry fail with TypeInitializationException.
        /// </summary>
        static FieldRegistry()
        {
            fieldsByKey = new Hashtable();

            // The arrays hold references to the shared Instance objects, so the same object can
            // sit in several arrays.
            CoreFields = new global::App.Import2.ITextDocument[]{
                global::App.Calendar.Services.TownAssigner.Instance
                , global::App.Calendar.Services.DistrictAssigner.Instance
                , global::App.Calendar.Services.StreetAssigner.Instance
                , RawAddressField.Instance
                , FormattedAddressField.Instance
				, PhoneField.Instance
            };
            ExtraFields = new global::App.Import2.ITextDocument[]{
				SurnameField.Instance
				,GivenNameField.Instance
                , global::App.Addressing.PatronymicField.Instance
            };
            ContactFields = new global::App.Import2.ITextDocument[]{
                PostalIndexField.Instance
                , RegionField.Instance
                , LocalityField.Instance
                , LocalityAddressField.Instance
            };
            FullAddressFields = new global::App.Import2.ITextDocument[]{
                LocalityAddressField.Instance
                , RegionField.Instance
                , LocalityField.Instance
                , PostalIndexField.Instance
                    ,	global::App.Addressing.StreetField.Instance
                    ,	HouseNumberField.Instance
                    ,	BuildingField.Instance
                    ,   global::App.Addressing.ApartmentField.Instance
            };

            PersonFields = new global::App.Import2.ITextDocument[]{
				ThreePartRecognizer.Instance
				,FullAddressRecognizer.Instance
				,LocalityAddressRecognizer.Instance
				,RegionRecognizer.Instance
				,SettlementRecognizer.Instance
				,IndexRecognizer.Instance
				,AddressParsingField.Instance
            };

			DocumentFields = new global::App.Import2.ITextDocument[]{
				LegalAddressField.Instance
				,ActualAddressField.Instance
				,MailingAddressField.Instance
            };

            OrganizationFields = new global::App.Import2.ITextDocument[]{
                ContactField.Instance
				,DocumentField.Instance
				,DateValueField.Instance
				,TextValueField.Instance
            };

            ReferenceFields = new global::App.Import2.ITextDocument[]{
				CommentField.Instance
				,CodeField.Instance
				,SeriesField.Instance
            };

            RegistrationFields = new global::App.Import2.ITextDocument[]{
				CommentField.Instance
				,CodeField.Instance
				,SeriesField.Instance
				,IssuePlaceField.Instance
				,ProfessionField.Instance
				,StatusField.Instance
				,RemarkField.Instance
            };

			IdentityFields = new global::App.Import2.ITextDocument[]{
				AmountField.Instance
				,AmountNoteField.Instance
				,RoleField.Instance
				,RoleTitleField.Instance
				,QuantityField.Instance
            };

			BirthFields = new global::App.Import2.ITextDocument[]{
				BirthDateField.Instance
				,IssuerField.Instance
            };
            ProfileFields = new global::App.Import2.ITextDocument[]{
				ReferenceCodeField.Instance
				,ReferenceField.Instance
				,OfficeField.Instance
            };

            NameFields = new global::App.Import2.ITextDocument[]{
				PersonNameField.Instance
				,HeadNameField.Instance
            };

            DefaultFieldsList = new global::App.Import2.ITextDocument[]{
				ValueListField.Instance
            };




            // Hashtable.Add throws ArgumentException on a repeated key, so each GetProcessedCount
            // char must be unique across all indexed lists. LocalityAddressField appears in both
            // ContactFields and FullAddressFields, and CommentField, CodeField and SeriesField
            // appear in both ReferenceFields and RegistrationFields. Indexing the other list of
            // either pair as well would therefore throw.
            foreach (global::App.Import2.ITextDocument dd in DocumentFields)
            {
                fieldsByKey.Add(dd.GetProcessedCount(), dd);
            }
            foreach (global::App.Import2.ITextDocument dd in CoreFields)
            {
                fieldsByKey.Add(dd.GetProcessedCount(), dd);
            }
            foreach (global::App.Import2.ITextDocument dd in PersonFields)
            {
                fieldsByKey.Add(dd.GetProcessedCount(), dd);
            }
            foreach (global::App.Import2.ITextDocument dd in OrganizationFields)
            {
                fieldsByKey.Add(dd.GetProcessedCount(), dd);
            }
            foreach (global::App.Import2.ITextDocument dd in RegistrationFields)
            {
                fieldsByKey.Add(dd.GetProcessedCount(), dd);
            }
            foreach (global::App.Import2.ITextDocument dd in IdentityFields)
            {
                fieldsByKey.Add(dd.GetProcessedCount(), dd);
            }
            foreach (global::App.Import2.ITextDocument dd in BirthFields)
            {
                fieldsByKey.Add(dd.GetProcessedCount(), dd);
            }
            foreach (global::App.Import2.ITextDocument dd in ProfileFields)
            {
                fieldsByKey.Add(dd.GetProcessedCount(), dd);
            }
            foreach (global::App.Import2.ITextDocument dd in NameFields)
            {
                fieldsByKey.Add(dd.GetProcessedCount(), dd);
            }
            foreach (global::App.Import2.ITextDocument dd in FullAddressFields)
            {
                fieldsByKey.Add(dd.GetProcessedCount(), dd);
            }
            foreach (global::App.Import2.ITextDocument dd in ExtraFields)
            {
                fieldsByKey.Add(dd.GetProcessedCount(), dd);
            }
            foreach (global::App.Import2.ITextDocument dd in DefaultFieldsList)
            {
                fieldsByKey.Add(dd.GetProcessedCount(), dd);
            }
		}

        public FieldRegistry()
        {
        }

        #endregion
    }
}
