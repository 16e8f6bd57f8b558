/*
 * Supplies the fixed options for the rating drop-downs, chosen by document kind and two flags.
 * Each option pairs a display Label with a Code and a Level, and ToString returns the Label so
 * list controls show it. GetItems builds a new array on every call from a switch. Seven kinds
 * share one set of lists, IndividualDisqualification has its own, and any other kind throws.
 */
namespace App.Data5
{
    using System;
    using App.DocumentScanning;
    using App.Resources;

    public class LookupItem
    {
        /// <summary>
        /// Code alone does not identify an option: several entries share a Code and differ only in
        /// Level.
        /// </summary>
        public byte Code { get; set; }

        public byte Level { get; set; }

        public string Label { get; set; }

        public override string ToString()
        {
            return Label;
        }
        /// <summary>
        /// isMinimal is checked before isExtend, so passing both gives the minimal list.
        /// </summary>
        public static LookupItem[] GetItems(DatabaseHelpers.DocumentKind type, bool isMinimal = false, bool isExtend = false)
        {
            switch (type)
            {
                // These seven kinds fall through to one shared block.
                case DatabaseHelpers.DocumentKind.Arbitation:
                case DatabaseHelpers.DocumentKind.Bankruptcy:
                case DatabaseHelpers.DocumentKind.Disqualification:
                case DatabaseHelpers.DocumentKind.CreditOrganization:
                case DatabaseHelpers.DocumentKind.Crediting:
                case DatabaseHelpers.DocumentKind.Industrial:
                case DatabaseHelpers.DocumentKind.PaymentGateway:
                    {
                        // Minimal list: five options coded 11 to 15, all at Level 0.
                        if (isMinimal)
                        {
                            return new LookupItem[]
                            {
                                new LookupItem { Label = StringTable.RatingOption1(), Code = 11, Level = 0 },
                                new LookupItem { Label = StringTable.RatingOption2(), Code = 12, Level = 0 },
                                new LookupItem { Label = StringTable.RatingOption3(), Code = 13, Level = 0 },
                                new LookupItem { Label = StringTable.RatingOption4(), Code = 14, Level = 0 },
                                new LookupItem { Label = StringTable.RatingOption5(), Code = 15, Level = 0 }
                            };
                        }

                        // Extended list: options 6 to 9 carry Code 10 with Levels 1 to 4, and
                        // options 10 to 13 take Code 3 with Levels 1 to 4. For example, option 7
                        // is (10, 2) here but (3, 2) in the default list.
                        if (isExtend)
                        {
                            return new LookupItem[]
                            {
                                new LookupItem { Label = StringTable.RatingOption1(), Code = 1, Level = 1 },
                                new LookupItem { Label = StringTable.RatingOption2(), Code = 2, Level = 1 },
                                new LookupItem { Label = StringTable.RatingOption6(), Code = 10, Level = 1 },
                                new LookupItem { Label = StringTable.RatingOption7(), Code = 10, Level = 2 },
                                new LookupItem { Label = StringTable.RatingOption8(), Code = 10, Level = 3 },
                                new LookupItem { Label = StringTable.RatingOption9(), Code = 10, Level = 4 },
                                new LookupItem { Label = StringTable.RatingOption10(), Code = 3, Level = 1 },
                                new LookupItem { Label = StringTable.RatingOption11(), Code = 3, Level = 2 },
                                new LookupItem { Label = StringTable.RatingOption12(), Code = 3, Level = 3 },
                                new LookupItem { Label = StringTable.RatingOption13(), Code = 3, Level = 4 }
                            };
                        }

                        // Default list: options 1 and 2 at Level 1, then options 6 to 9 under Code
                        // 3 with Levels 1 to 4.
                        return new LookupItem[]
                        {
                            new LookupItem { Label = StringTable.RatingOption1(), Code = 1, Level = 1 },
                            new LookupItem { Label = StringTable.RatingOption2(), Code = 2, Level = 1 },
                            new LookupItem { Label = StringTable.RatingOption6(), Code = 3, Level = 1 },
                            new LookupItem { Label = StringTable.RatingOption7(), Code = 3, Level = 2 },
                            new LookupItem { Label = StringTable.RatingOption8(), Code = 3, Level = 3 },
                            new LookupItem { Label = StringTable.RatingOption9(), Code = 3, Level = 4 }
                        };
                    }

                // This kind has no extended list, so isExtend is ignored.
                case DatabaseHelpers.DocumentKind.IndividualDisqualification:
                    {
                        // Same as the shared minimal list without option 5: four entries coded 11
                        // to 14.
                        if (isMinimal)
                        {
                            return new LookupItem[]
                            {
                                new LookupItem { Label = StringTable.RatingOption1(), Code = 11, Level = 0 },
                                new LookupItem { Label = StringTable.RatingOption2(), Code = 12, Level = 0 },
                                new LookupItem { Label = StringTable.RatingOption3(), Code = 13, Level = 0 },
                                new LookupItem { Label = StringTable.RatingOption4(), Code = 14, Level = 0 }
                            };
                        }

                        // Same six entries as the shared default list.
                        return new LookupItem[]
                        {
                            new LookupItem { Label = StringTable.RatingOption1(), Code = 1, Level = 1 },
                            new LookupItem { Label = StringTable.RatingOption2(), Code = 2, Level = 1 },
                            new LookupItem { Label = StringTable.RatingOption6(), Code = 3, Level = 1 },
                            new LookupItem { Label = StringTable.RatingOption7(), Code = 3, Level = 2 },
                            new LookupItem { Label = StringTable.RatingOption8(), Code = 3, Level = 3 },
                            new LookupItem { Label = StringTable.RatingOption9(), Code = 3, Level = 4 }
                        };
                    }
            }

            // Reached for every kind not listed above, whatever the flags.
            throw new Exception(StringTable.UnsupportedRecordTypeMessage());
        }
    }
}
