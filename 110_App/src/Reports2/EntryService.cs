/*
 * Builds the ordered list of plan sections (a heading plus optional text items) for a manager
 * procedure. All three BuildPlan overloads follow the same rule. If the procedure already holds
 * non-empty PlanJson, that stored plan is deserialized and returned as it is. Otherwise the
 * lower-cased ownership code chooses between the seven-section standard plan and the nine-section
 * extended plan. Any other code throws. The Guid overload loads the procedure and clears its
 * stored JSON, so the row overload always builds the default plan for it.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using App.Core;
using App.Data4;
using App.Forms2;
using App.Resources;
using BankCards;
using CreditorRegistry;
using DataSync;

namespace Reports2
{
    internal class EntryService
    {
        /// <summary>
        /// Reads the ownership code from the asset type found for ProcedureTypeId, and reads the
        /// stored plan from the row itself.
        /// </summary>
        public static PlanSection[] BuildPlan(ManagerProcedureDataSet.ManagerProcedureRow procedure, DateTime date)
        {
            // The DB-null check runs first, so the PlanJson accessor is read only when the column
            // holds a value; an empty string is treated the same as null.
            if (!procedure.IsPlanJsonNull() && !string.IsNullOrEmpty(procedure.PlanJson))
            {
                // A stored plan wins whatever the ownership code is, and its sections come back in
                // stored order rather than sorted by Position.
                return Newtonsoft.Json.JsonConvert.DeserializeObject<List<PlanSection>>(procedure.PlanJson).ToArray();
            }

            string procedureKind = RecordHelper.GetOwnershipCode(RecordHelper.FindAssetType(procedure.ProcedureTypeId, null));

            // The debtor is built for every default plan, but only the standard branch reads it,
            // for the postal code in section 7.
            Customer debtor = DeclarationBuilder.BuildFromRequest(procedure, null);

            List<PlanSection> sections = new List<PlanSection>();

            // Only the lower-cased code is compared, so "ABC" and "abc" pick the same branch.
            string kind = procedureKind.ToLower();
            if (kind == StringTable.LocalText578())
            {
                sections = BuildStandardSections(debtor).ToList();
            }
            else if (kind == StringTable.LocalText580() || kind == StringTable.AlternateProcedureKind())
            {
                sections = BuildExtendedSections().ToList();
            }
            else
            {
                // The message carries the code as it was read, not the lower-cased copy.
                throw new System.Exception(string.Format(StringTable.UnknownProcedureKindFormat(), procedureKind));
            }

            return sections.ToArray();
        }

        /// <summary>
        /// Same rules as the row overload, but the stored JSON comes from context.OwnerLink and the
        /// ownership code from context.Occupancy directly.
        /// </summary>
        public static PlanSection[] BuildPlan(PersonalPropertyContext context, DateTime date)
        {
            if (!context.OwnerLink.IsPlanJsonNull() && !string.IsNullOrEmpty(context.OwnerLink.PlanJson))
            {
                return Newtonsoft.Json.JsonConvert.DeserializeObject<List<PlanSection>>(context.OwnerLink.PlanJson).ToArray();
            }

            string procedureKind = RecordHelper.GetOwnershipCode(context.Occupancy);

            Customer debtor = DeclarationBuilder.BuildFromContext(context, null);

            List<PlanSection> sections = new List<PlanSection>();

            string kind = procedureKind.ToLower();
            if (kind == StringTable.LocalText578())
            {
                sections = BuildStandardSections(debtor).ToList();
            }
            else if (kind == StringTable.LocalText580() || kind == StringTable.AlternateProcedureKind())
            {
                sections = BuildExtendedSections().ToList();
            }
            else
            {
                throw new System.Exception(string.Format(StringTable.UnknownProcedureKindFormat(), procedureKind));
            }
            return sections.ToArray();
        }

        /// <summary>
        /// Clearing PlanJson on the loaded row makes the row overload skip the stored-plan branch
        /// and rebuild the default plan; only the first loaded procedure row is used.
        /// </summary>
        public static PlanSection[] BuildPlan(Guid procedureId, DateTime date)
        {
            ManagerProcedureDataSet data = ProcedureService.LoadByIdentifier(procedureId);
            data.ManagerProcedure[0].PlanJson = string.Empty;
            return BuildPlan(data.ManagerProcedure[0], date);
        }

        /// <summary>
        /// Seven sections at positions 1 to 7; positions 2 and 5 use the Common headings that the
        /// extended plan also uses, and only section 7 carries items.
        /// </summary>
        private static PlanSection[] BuildStandardSections(Customer debtor)
        {
            List<PlanSection> sections = new List<PlanSection>();
            sections.Add(new PlanSection
            {
                Position = 1,
                Heading = StringTable.StandardPlanStep1()
            });

            sections.Add(new PlanSection
            {
                Position = 2,
                Heading = StringTable.CommonPlanStep2()
            });

            sections.Add(new PlanSection
            {
                Position = 3,
                Heading = StringTable.StandardPlanStep3()
            });

            sections.Add(new PlanSection
            {
                Position = 4,
                Heading = StringTable.StandardPlanStep4()
            });

            sections.Add(new PlanSection
            {
                Position = 5,
                Heading = StringTable.CommonPlanStep5()
            });

            sections.Add(new PlanSection
            {
                Position = 6,
                Heading = StringTable.StandardPlanStep6()
            });


            sections.Add(new PlanSection
            {
                Position = 7,
                Heading = StringTable.StandardPlanStep7(),
                Items = new List<PlanItem>
                {
                    new PlanItem
                    {
                        // Only this item depends on the debtor: its postal code is formatted into
                        // the item template.
                        Text = string.Format(StringTable.StandardPlanStep7ItemFormat(), debtor.get_PostalCode()),
                    },
                    new PlanItem
                    {
                        Text = StringTable.StandardPlanStep7Item2(),
                    },

                    new PlanItem
                    {
                        Text = StringTable.StandardPlanStep7Item3()
                    }
                }
            });

            return sections.ToArray();
        }

        /// <summary>
        /// Nine sections at positions 1 to 9, none with items and none needing the debtor;
        /// CommonPlanStep5 sits at position 6 here but at position 5 in the standard plan.
        /// </summary>
        private static PlanSection[] BuildExtendedSections()
        {
            List<PlanSection> sections = new List<PlanSection>
            {
                new PlanSection
                {
                    Position = 1,
                    Heading = StringTable.ExtendedPlanStep1()
                },
                new PlanSection
                {
                    Position = 2,
                    Heading = StringTable.CommonPlanStep2()
                },
                new PlanSection
                {
                    Position = 3,
                    Heading = StringTable.ExtendedPlanStep3()
                },
                new PlanSection
                {
                    Position = 4,
                    Heading = StringTable.ExtendedPlanStep4()
                },
                new PlanSection
                {
                    Position = 5,
                    Heading = StringTable.ExtendedPlanStep5()
                },
                new PlanSection
                {
                    Position = 6,
                    Heading = StringTable.CommonPlanStep5()
                },
                new PlanSection
                {
                    Position = 7,
                    Heading = StringTable.ExtendedPlanStep7()
                },
                new PlanSection
                {
                    Position = 8,
                    Heading = StringTable.ExtendedPlanStep8()
                },
                new PlanSection
                {
                    Position = 9,
                    Heading = StringTable.ExtendedPlanStep9()
                }
            };

            return sections.ToArray();
        }
    }
}
