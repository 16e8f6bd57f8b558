/*
 * Builds the КонкурснаяМасса report model from a list of items. Totals are computed for each
 * top-level item group and split into an extrafloating section and a floating section. These are
 * copied into a tree of groups, categories and subcategories, where each node carries included and
 * excluded balance and market values. BuildFromProcedure loads the items for one procedure and
 * lets AssetsTotals.CalculateGroupKm do the grouping, while BuildReport takes items and groups
 * from a shared ManagerReportPreviewDataBuffer and groups them with the private CalculateGroupKm
 * below. Both then build a grand total and a deposit total and map everything the same way, and no
 * state is kept between calls.
 */
using GARTARO.ReportPreviewPersonal.Models;
using GARTARO.ReportPreviewPersonal.Report.Models;
using OBVEVO.Common;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using static OBVEVO.Data.DBCommon;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Linq;

namespace App.Payments
{
    /// <summary>
    /// Holds only static methods and no fields, so calls are independent. Each call reads the
    /// Settings.Instance singleton again while it builds a model.
    /// </summary>
    internal class AssetReportBuilder
    {
        /// <summary>
        /// Конкурсная масса.
        /// </summary>
        /// <param name="procedure">Procedure row of interest</param>
        /// <returns> report model</returns>
        public static КонкурснаяМасса BuildFromProcedure(ManagerProcedureDS.ManagerProcedureRow procedure)
        {
            // Loads a fresh item list for the procedure by its manproc_id. Unlike BuildReport,
            // nothing here comes from the shared preview buffer.
            var oItemListDS = ItemListBO.GetList(procedure.manproc_id);
            // Grouping for this entry point is done by AssetsTotals.CalculateGroupKm, not by the
            // private CalculateGroupKm of this class. Changes to the buffer-based grouping below
            // therefore do not reach this path.
            var lsAssetsTotals = AssetsTotals.CalculateGroupKm(procedure.manproc_id, oItemListDS);
            // Picks the extrafloating section out of the flat list of group totals. Every later
            // use of this value, including the grand total, depends on this selection.
            var ExtrafloatingAssets = AssetsTotals.ExtrafloatingAssets(lsAssetsTotals);
            // Picks the floating section from the same list that the extrafloating section was
            // taken from.
            var FloatingAssets = AssetsTotals.FloatingAssets(lsAssetsTotals);
            // This node has Guid.Empty as its id and the fixed name "Всего имущества", so it
            // matches no stored group. It exists only to carry the grand total for
            // Итоговая_стоимость.
            var AllItems = new AssetsTotals(Guid.Empty, "Всего имущества", AssetsType.ASSETS, AssetsTag.None);
            // Deposit totals are built straight from the whole item list, not from the group tree.
            // They are therefore a separate figure and are not nested under AllItems.
            var DepositTotals = AssetsTotals.CreateDepositTotals(oItemListDS);
            // Both sections must be attached before the initializer below reads the Itog values of
            // AllItems. If these two calls moved after the initializer, the grand total would be
            // read without them.
            AllItems.AddSubGroup(ExtrafloatingAssets);
            // Second and last subgroup of AllItems. Only these two sections make up the grand
            // total, and DepositTotals is not added.
            AllItems.AddSubGroup(FloatingAssets);
            // Maps the totals tree to the model at three depths: groups (i), categories (ii) and
            // subcategories (iii). Every name has "<br/>" replaced by a space, so
            // "Основные<br/>средства" becomes "Основные средства". Балансовая_стоимость always
            // comes from ItogBalancedInc or ItogBalancedExc. Рыночная_стоимость comes from the
            // ItogoMarketPlace values when TakeSoldPrice is set and from the ItogEstimated values
            // when it is not. Each ToList materializes its level right away, so the model does not
            // depend on the totals objects after this returns.
            var result = new КонкурснаяМасса()
            {
                Внеоборотные_активы = new Активы()
                {
                    Наименование = ExtrafloatingAssets.grpName.Replace("<br/>", " "),
                    Группы_объектов = ExtrafloatingAssets.SubGroup.Select(i => new Группа_объектов_КМ()
                    {
                        Наименование = i.grpName.Replace("<br/>", " "),
                        Стоимость_в_группе_КМ = new СведенияОСтоимости()
                        {
                            Включается = new СтоимостьОбъекта()
                            {
                                Балансовая_стоимость = i.ItogBalancedInc,
                                Рыночная_стоимость = OBVEVO.Common.Settings.Instance.TakeSoldPrice ? i.ItogoMarketPlaceInc : i.ItogEstimatedInc
                            },
                            Исключается = new СтоимостьОбъекта()
                            {
                                Балансовая_стоимость = i.ItogBalancedExc,
                                Рыночная_стоимость = OBVEVO.Common.Settings.Instance.TakeSoldPrice ? i.ItogoMarketPlaceExc : i.ItogEstimatedExc
                            }
                        },
                        Категории_объектов = i.SubGroup.Select(ii => new Категория_объектов_КМ()
                        {
                            Наименование_категории = ii.grpName.Replace("<br/>", " "),
                            Стоимость_в_группе_КМ = new СведенияОСтоимости()
                            {
                                Включается = new СтоимостьОбъекта()
                                {
                                    Балансовая_стоимость = ii.ItogBalancedInc,
                                    Рыночная_стоимость = OBVEVO.Common.Settings.Instance.TakeSoldPrice ? ii.ItogoMarketPlaceInc : ii.ItogEstimatedInc
                                },
                                Исключается = new СтоимостьОбъекта()
                                {
                                    Балансовая_стоимость = ii.ItogBalancedExc,
                                    Рыночная_стоимость = OBVEVO.Common.Settings.Instance.TakeSoldPrice ? ii.ItogoMarketPlaceExc : ii.ItogEstimatedExc
                                }
                            },
                            Подкатегории_объектов_КМ = ii.SubGroup.Select(iii => new Подкатегория_объектов_КМ()
                            {
                                Наименование_категории = iii.grpName.Replace("<br/>", " "),
                                Стоимость_в_группе_КМ = new СведенияОСтоимости()
                                {
                                    Включается = new СтоимостьОбъекта()
                                    {
                                        Балансовая_стоимость = iii.ItogBalancedInc,
                                        Рыночная_стоимость = OBVEVO.Common.Settings.Instance.TakeSoldPrice ? iii.ItogoMarketPlaceInc : iii.ItogEstimatedInc
                                    },
                                    Исключается = new СтоимостьОбъекта()
                                    {
                                        Балансовая_стоимость = iii.ItogBalancedExc,
                                        Рыночная_стоимость = OBVEVO.Common.Settings.Instance.TakeSoldPrice ? iii.ItogoMarketPlaceExc : iii.ItogEstimatedExc
                                    }
                                }
                            }).ToList()
                        }).ToList()
                    }).ToList(),
                    Стоимость_активов = new СведенияОСтоимости()
                    {
                        Включается = new СтоимостьОбъекта()
                        {
                            Балансовая_стоимость = ExtrafloatingAssets.ItogBalancedInc,
                            Рыночная_стоимость = OBVEVO.Common.Settings.Instance.TakeSoldPrice ? ExtrafloatingAssets.ItogoMarketPlaceInc : ExtrafloatingAssets.ItogEstimatedInc
                        },
                        Исключается = new СтоимостьОбъекта()
                        {
                            Балансовая_стоимость = ExtrafloatingAssets.ItogBalancedExc,
                            Рыночная_стоимость = OBVEVO.Common.Settings.Instance.TakeSoldPrice ? ExtrafloatingAssets.ItogoMarketPlaceExc : ExtrafloatingAssets.ItogEstimatedExc
                        }
                    }
                },
                Оборотные_активы = new Активы()
                {
                    Наименование = FloatingAssets.grpName.Replace("<br/>", " "),
                    Группы_объектов = FloatingAssets.SubGroup.Select(i => new Группа_объектов_КМ()
                    {
                        Наименование = i.grpName.Replace("<br/>", " "),
                        Стоимость_в_группе_КМ = new СведенияОСтоимости()
                        {
                            Включается = new СтоимостьОбъекта()
                            {
                                Балансовая_стоимость = i.ItogBalancedInc,
                                Рыночная_стоимость = OBVEVO.Common.Settings.Instance.TakeSoldPrice ? i.ItogoMarketPlaceInc : i.ItogEstimatedInc
                            },
                            Исключается = new СтоимостьОбъекта()
                            {
                                Балансовая_стоимость = i.ItogBalancedExc,
                                Рыночная_стоимость = OBVEVO.Common.Settings.Instance.TakeSoldPrice ? i.ItogoMarketPlaceExc : i.ItogEstimatedExc
                            }
                        },
                        Категории_объектов = i.SubGroup.Select(ii => new Категория_объектов_КМ()
                        {
                            Наименование_категории = ii.grpName.Replace("<br/>", " "),
                            Стоимость_в_группе_КМ = new СведенияОСтоимости()
                            {
                                Включается = new СтоимостьОбъекта()
                                {
                                    Балансовая_стоимость = ii.ItogBalancedInc,
                                    Рыночная_стоимость = OBVEVO.Common.Settings.Instance.TakeSoldPrice ? ii.ItogoMarketPlaceInc : ii.ItogEstimatedInc
                                },
                                Исключается = new СтоимостьОбъекта()
                                {
                                    Балансовая_стоимость = ii.ItogBalancedExc,
                                    Рыночная_стоимость = OBVEVO.Common.Settings.Instance.TakeSoldPrice ? ii.ItogoMarketPlaceExc : ii.ItogEstimatedExc
                                }
                            },
                            Подкатегории_объектов_КМ = ii.SubGroup.Select(iii => new Подкатегория_объектов_КМ()
                            {
                                Наименование_категории = iii.grpName.Replace("<br/>", " "),
                                Стоимость_в_группе_КМ = new СведенияОСтоимости()
                                {
                                    Включается = new СтоимостьОбъекта()
                                    {
                                        Балансовая_стоимость = iii.ItogBalancedInc,
                                        Рыночная_стоимость = OBVEVO.Common.Settings.Instance.TakeSoldPrice ? iii.ItogoMarketPlaceInc : iii.ItogEstimatedInc
                                    },
                                    Исключается = new СтоимостьОбъекта()
                                    {
                                        Балансовая_стоимость = iii.ItogBalancedExc,
                                        Рыночная_стоимость = OBVEVO.Common.Settings.Instance.TakeSoldPrice ? iii.ItogoMarketPlaceExc : iii.ItogEstimatedExc
                                    }
                                }
                            }).ToList()
                        }).ToList()
                    }).ToList(),
                    Стоимость_активов = new СведенияОСтоимости()
                    {
                        Включается = new СтоимостьОбъекта()
                        {
                            Балансовая_стоимость = FloatingAssets.ItogBalancedInc,
                            Рыночная_стоимость = OBVEVO.Common.Settings.Instance.TakeSoldPrice ? FloatingAssets.ItogoMarketPlaceInc : FloatingAssets.ItogEstimatedInc
                        },
                        Исключается = new СтоимостьОбъекта()
                        {
                            Балансовая_стоимость = FloatingAssets.ItogBalancedExc,
                            Рыночная_стоимость = OBVEVO.Common.Settings.Instance.TakeSoldPrice ? FloatingAssets.ItogoMarketPlaceExc : FloatingAssets.ItogEstimatedExc
                        }
                    }
                },
                Итоговая_стоимость = new СведенияОСтоимости()
                {
                    Включается = new СтоимостьОбъекта()
                    {
                        Балансовая_стоимость = AllItems.ItogBalancedInc,
                        Рыночная_стоимость = OBVEVO.Common.Settings.Instance.TakeSoldPrice ? AllItems.ItogoMarketPlaceInc : AllItems.ItogEstimatedInc
                    },
                    Исключается = new СтоимостьОбъекта()
                    {
                        Балансовая_стоимость = AllItems.ItogBalancedExc,
                        Рыночная_стоимость = OBVEVO.Common.Settings.Instance.TakeSoldPrice ? AllItems.ItogoMarketPlaceExc : AllItems.ItogEstimatedExc
                    }
                },
                Итоговая_стоимость_в_залоге = new СведенияОСтоимости()
                {
                    Включается = new СтоимостьОбъекта()
                    {
                        Балансовая_стоимость = DepositTotals.ItogBalancedInc,
                        Рыночная_стоимость = OBVEVO.Common.Settings.Instance.TakeSoldPrice ? DepositTotals.ItogoMarketPlaceInc : DepositTotals.ItogEstimatedInc
                    },
                    Исключается = new СтоимостьОбъекта()
                    {
                        Балансовая_стоимость = DepositTotals.ItogBalancedExc,
                        Рыночная_стоимость = OBVEVO.Common.Settings.Instance.TakeSoldPrice ? DepositTotals.ItogoMarketPlaceExc : DepositTotals.ItogEstimatedExc
                    }
                },
            };
            // Returns a fully materialized model: the grand total, the deposit total, and both
            // sections with their nested lists.
            return result;
        }

        /// <summary>
        /// Создаёт данные для отчёта Конкурсная масса
        /// </summary>
        /// <param name="oManagerReportPreviewDataBuffer">Shared data buffer.</param>
        /// <returns>Конкурсная масса</returns>
        public static КонкурснаяМасса BuildReport(ManagerReportPreviewDataBuffer oManagerReportPreviewDataBuffer)
        {
            // The items come from the buffer that the caller already filled, so this path does no
            // loading of its own.
            var oItemListDS = oManagerReportPreviewDataBuffer.ItemListDS;
            // Uses the private CalculateGroupKm below. That method applies the debtor-debt filter,
            // zeroes the unit counts for two groups, and skips the NDS group when AVAT is off, all
            // before the sections are picked.
            var lsAssetsTotals = CalculateGroupKm(oManagerReportPreviewDataBuffer, oItemListDS);
            // Selection works as in BuildFromProcedure, but on the list built from the buffer. If
            // AVAT is off, the NDS group was already left out of that list.
            var ExtrafloatingAssets = AssetsTotals.ExtrafloatingAssets(lsAssetsTotals);
            // The floating section is taken from the same buffer-based list.
            var FloatingAssets = AssetsTotals.FloatingAssets(lsAssetsTotals);

            // Same synthetic root as in BuildFromProcedure: its id is Guid.Empty and it exists
            // only to carry the grand total.
            var AllItems = new AssetsTotals(Guid.Empty, "Всего имущества", AssetsType.ASSETS, AssetsTag.None);
            // The deposit totals again use the full item list from the buffer. They are
            // independent of the group filtering done in CalculateGroupKm.
            var DepositTotals = AssetsTotals.CreateDepositTotals(oItemListDS);
            // Attaches the extrafloating section. This must happen before the initializer reads
            // the totals of AllItems.
            AllItems.AddSubGroup(ExtrafloatingAssets);
            // Attaches the floating section. After this, AllItems holds exactly the two sections.
            AllItems.AddSubGroup(FloatingAssets);
            // The mapping matches BuildFromProcedure field for field: names have "<br/>" replaced
            // by a space, balance values come from ItogBalanced, and market values depend on
            // TakeSoldPrice. A change to the model's shape has to be made in both methods to keep
            // the two reports alike.
            var result = new КонкурснаяМасса()
            {
                Внеоборотные_активы = new Активы()
                {
                    Наименование = ExtrafloatingAssets.grpName.Replace("<br/>", " "),
                    Группы_объектов = ExtrafloatingAssets.SubGroup.Select(i => new Группа_объектов_КМ()
                    {
                        Наименование = i.grpName.Replace("<br/>", " "),
                        Стоимость_в_группе_КМ = new СведенияОСтоимости()
                        {
                            Включается = new СтоимостьОбъекта()
                            {
                                Балансовая_стоимость = i.ItogBalancedInc,
                                Рыночная_стоимость = OBVEVO.Common.Settings.Instance.TakeSoldPrice ? i.ItogoMarketPlaceInc : i.ItogEstimatedInc
                            },
                            Исключается = new СтоимостьОбъекта()
                            {
                                Балансовая_стоимость = i.ItogBalancedExc,
                                Рыночная_стоимость = OBVEVO.Common.Settings.Instance.TakeSoldPrice ? i.ItogoMarketPlaceExc : i.ItogEstimatedExc
                            }
                        },
                        Категории_объектов = i.SubGroup.Select(ii => new Категория_объектов_КМ()
                        {
                            Наименование_категории = ii.grpName.Replace("<br/>", " "),
                            Стоимость_в_группе_КМ = new СведенияОСтоимости()
                            {
                                Включается = new СтоимостьОбъекта()
                                {
                                    Балансовая_стоимость = ii.ItogBalancedInc,
                                    Рыночная_стоимость = OBVEVO.Common.Settings.Instance.TakeSoldPrice ? ii.ItogoMarketPlaceInc : ii.ItogEstimatedInc
                                },
                                Исключается = new СтоимостьОбъекта()
                                {
                                    Балансовая_стоимость = ii.ItogBalancedExc,
                                    Рыночная_стоимость = OBVEVO.Common.Settings.Instance.TakeSoldPrice ? ii.ItogoMarketPlaceExc : ii.ItogEstimatedExc
                                }
                            },
                            Подкатегории_объектов_КМ = ii.SubGroup.Select(iii => new Подкатегория_объектов_КМ()
                            {
                                Наименование_категории = iii.grpName.Replace("<br/>", " "),
                                Стоимость_в_группе_КМ = new СведенияОСтоимости()
                                {
                                    Включается = new СтоимостьОбъекта()
                                    {
                                        Балансовая_стоимость = iii.ItogBalancedInc,
                                        Рыночная_стоимость = OBVEVO.Common.Settings.Instance.TakeSoldPrice ? iii.ItogoMarketPlaceInc : iii.ItogEstimatedInc
                                    },
                                    Исключается = new СтоимостьОбъекта()
                                    {
                                        Балансовая_стоимость = iii.ItogBalancedExc,
                                        Рыночная_стоимость = OBVEVO.Common.Settings.Instance.TakeSoldPrice ? iii.ItogoMarketPlaceExc : iii.ItogEstimatedExc
                                    }
                                }
                            }).ToList()
                        }).ToList()
                    }).ToList(),
                    Стоимость_активов = new СведенияОСтоимости()
                    {
                        Включается = new СтоимостьОбъекта()
                        {
                            Балансовая_стоимость = ExtrafloatingAssets.ItogBalancedInc,
                            Рыночная_стоимость = OBVEVO.Common.Settings.Instance.TakeSoldPrice ? ExtrafloatingAssets.ItogoMarketPlaceInc : ExtrafloatingAssets.ItogEstimatedInc
                        },
                        Исключается = new СтоимостьОбъекта()
                        {
                            Балансовая_стоимость = ExtrafloatingAssets.ItogBalancedExc,
                            Рыночная_стоимость = OBVEVO.Common.Settings.Instance.TakeSoldPrice ? ExtrafloatingAssets.ItogoMarketPlaceExc : ExtrafloatingAssets.ItogEstimatedExc
                        }
                    }
                },
                Оборотные_активы = new Активы()
                {
                    Наименование = FloatingAssets.grpName.Replace("<br/>", " "),
                    Группы_объектов = FloatingAssets.SubGroup.Select(i => new Группа_объектов_КМ()
                    {
                        Наименование = i.grpName.Replace("<br/>", " "),
                        Стоимость_в_группе_КМ = new СведенияОСтоимости()
                        {
                            Включается = new СтоимостьОбъекта()
                            {
                                Балансовая_стоимость = i.ItogBalancedInc,
                                Рыночная_стоимость = OBVEVO.Common.Settings.Instance.TakeSoldPrice ? i.ItogoMarketPlaceInc : i.ItogEstimatedInc
                            },
                            Исключается = new СтоимостьОбъекта()
                            {
                                Балансовая_стоимость = i.ItogBalancedExc,
                                Рыночная_стоимость = OBVEVO.Common.Settings.Instance.TakeSoldPrice ? i.ItogoMarketPlaceExc : i.ItogEstimatedExc
                            }
                        },
                        Категории_объектов = i.SubGroup.Select(ii => new Категория_объектов_КМ()
                        {
                            Наименование_категории = ii.grpName.Replace("<br/>", " "),
                            Стоимость_в_группе_КМ = new СведенияОСтоимости()
                            {
                                Включается = new СтоимостьОбъекта()
                                {
                                    Балансовая_стоимость = ii.ItogBalancedInc,
                                    Рыночная_стоимость = OBVEVO.Common.Settings.Instance.TakeSoldPrice ? ii.ItogoMarketPlaceInc : ii.ItogEstimatedInc
                                },
                                Исключается = new СтоимостьОбъекта()
                                {
                                    Балансовая_стоимость = ii.ItogBalancedExc,
                                    Рыночная_стоимость = OBVEVO.Common.Settings.Instance.TakeSoldPrice ? ii.ItogoMarketPlaceExc : ii.ItogEstimatedExc
                                }
                            },
                            Подкатегории_объектов_КМ = ii.SubGroup.Select(iii => new Подкатегория_объектов_КМ()
                            {
                                Наименование_категории = iii.grpName.Replace("<br/>", " "),
                                Стоимость_в_группе_КМ = new СведенияОСтоимости()
                                {
                                    Включается = new СтоимостьОбъекта()
                                    {
                                        Балансовая_стоимость = iii.ItogBalancedInc,
                                        Рыночная_стоимость = OBVEVO.Common.Settings.Instance.TakeSoldPrice ? iii.ItogoMarketPlaceInc : iii.ItogEstimatedInc
                                    },
                                    Исключается = new СтоимостьОбъекта()
                                    {
                                        Балансовая_стоимость = iii.ItogBalancedExc,
                                        Рыночная_стоимость = OBVEVO.Common.Settings.Instance.TakeSoldPrice ? iii.ItogoMarketPlaceExc : iii.ItogEstimatedExc
                                    }
                                }
                            }).ToList()
                        }).ToList()
                    }).ToList(),
                    Стоимость_активов = new СведенияОСтоимости()
                    {
                        Включается = new СтоимостьОбъекта()
                        {
                            Балансовая_стоимость = FloatingAssets.ItogBalancedInc,
                            Рыночная_стоимость = OBVEVO.Common.Settings.Instance.TakeSoldPrice ? FloatingAssets.ItogoMarketPlaceInc : FloatingAssets.ItogEstimatedInc
                        },
                        Исключается = new СтоимостьОбъекта()
                        {
                            Балансовая_стоимость = FloatingAssets.ItogBalancedExc,
                            Рыночная_стоимость = OBVEVO.Common.Settings.Instance.TakeSoldPrice ? FloatingAssets.ItogoMarketPlaceExc : FloatingAssets.ItogEstimatedExc
                        }
                    }
                },
                Итоговая_стоимость = new СведенияОСтоимости()
                {
                    Включается = new СтоимостьОбъекта()
                    {
                        Балансовая_стоимость = AllItems.ItogBalancedInc,
                        Рыночная_стоимость = OBVEVO.Common.Settings.Instance.TakeSoldPrice ? AllItems.ItogoMarketPlaceInc : AllItems.ItogEstimatedInc
                    },
                    Исключается = new СтоимостьОбъекта()
                    {
                        Балансовая_стоимость = AllItems.ItogBalancedExc,
                        Рыночная_стоимость = OBVEVO.Common.Settings.Instance.TakeSoldPrice ? AllItems.ItogoMarketPlaceExc : AllItems.ItogEstimatedExc
                    }
                },
                Итоговая_стоимость_в_залоге = new СведенияОСтоимости()
                {
                    Включается = new СтоимостьОбъекта()
                    {
                        Балансовая_стоимость = DepositTotals.ItogBalancedInc,
                        Рыночная_стоимость = OBVEVO.Common.Settings.Instance.TakeSoldPrice ? DepositTotals.ItogoMarketPlaceInc : DepositTotals.ItogEstimatedInc
                    },
                    Исключается = new СтоимостьОбъекта()
                    {
                        Балансовая_стоимость = DepositTotals.ItogBalancedExc,
                        Рыночная_стоимость = OBVEVO.Common.Settings.Instance.TakeSoldPrice ? DepositTotals.ItogoMarketPlaceExc : DepositTotals.ItogEstimatedExc
                    }
                },
            };
            // Returns the model. Apart from the data source and the grouping routine, it has the
            // same structure as BuildFromProcedure.
            return result;
        }

        /// <summary>
        /// Конкурсная масса.
        /// </summary>
        private static IList CalculateGroupKm(ManagerReportPreviewDataBuffer oManagerReportPreviewDataBuffer, ItemListDS itemListDS)
        {
            // The list is declared as List of AssetsTotals but returned as a non-generic IList,
            // which is the form the ExtrafloatingAssets and FloatingAssets callers receive.
            var result = new List<AssetsTotals>();
            // Keeps only top-level groups, meaning those with a null parent_group_id, and drops
            // the group with the PERSONAL system id. The rest is ordered by kind and then by
            // report_order_by, so the result lists groups in report order. The query is deferred
            // and only runs when the foreach below enumerates it.
            var orderedItemGroups = oManagerReportPreviewDataBuffer
                .GetNotPersonalItemGroups()
                .Where(row => row.Isparent_group_idNull() && row.group_id != DBCommon.GetGuid(DBCommon.SystemItemGroups.PERSONAL))
                .OrderBy(row => row.kind)
                .ThenBy(row => row.report_order_by);
            //Копия для того чтобы пере использовать в расчетах
            //Хотя сам расчет не должен менять никаких данных - просто суммирует и тем самым нет необходимости в копировании
            ItemGroupDS itemGroupDsCopy = new ItemGroupDS();
            // The copy is made from the unfiltered non-personal groups, so it still holds the
            // child groups that the top-level query drops. This copy, not the filtered sequence,
            // is what CalculateSubGroupKm receives to build the nested levels.
            itemGroupDsCopy.ItemGroup.Merge(oManagerReportPreviewDataBuffer.GetNotPersonalItemGroups().CopyToDataTable());
            // Builds one AssetsTotals per top-level group, in the order set above.
            foreach (var group in orderedItemGroups)
            {
                // The group's kind value is cast directly to AssetsType. The section methods later
                // use this type to decide where the group belongs.
                var oAssetsTotals = new AssetsTotals(group.group_id, group.name, (AssetsType)group.kind, AssetsTag.None);
                // The debtor-debt group is computed from the buffer's debt rows instead of from
                // the item list.
                if (oAssetsTotals.grpId == DBCommon.GetGuid(DBCommon.SystemItemGroups.DeptorsDebt))
                {
                    // Keeps only the debt rows where not_included is false. Rows marked as not
                    // included add nothing to the totals.
                    EnumerableRowCollection<DeptorsDebtDS.DeptorsDebtRow> deptorsDebts = oManagerReportPreviewDataBuffer
                        .DebtorsDebtDS.DeptorsDebt.Where(debt => !debt.not_included);
                    // CopyToDataTable throws when its source has no rows, so the copy is only made
                    // when at least one debt is left. With no debts, the group keeps the values it
                    // was constructed with and still goes through the subgroup step.
                    if (deptorsDebts.Count() > 0)
                    {
                        // A new DeptorsDebtDS is created so that CalculateAssets sees only the
                        // filtered rows and not the full DebtorsDebtDS from the buffer.
                        var deptorsDebtsProcurated = new DeptorsDebtDS();
                        // Merge copies the filtered rows into the new set's DeptorsDebt table.
                        deptorsDebtsProcurated.DeptorsDebt.Merge(deptorsDebts.CopyToDataTable());
                        // Computes this group's totals from the filtered debts alone.
                        oAssetsTotals.CalculateAssets(deptorsDebtsProcurated);
                    }
                }
                else
                {
                    // Every other top-level group computes its totals from the shared item list.
                    oAssetsTotals.CalculateAssets(itemListDS);
                }

                // Runs for every group, including the debtor-debt group when it has no debts. It
                // uses the same item list and the copied group table to fill the nested
                // categories.
                AssetsTotals.CalculateSubGroupKm(itemListDS, itemGroupDsCopy, oAssetsTotals);

                // The movement-expenses group and the debtor-debt group must not report unit
                // counts. This check comes after both calculation steps, so whatever they stored
                // is discarded.
                if (oAssetsTotals.grpId == DBCommon.GetGuid(DBCommon.SystemItemGroups.MOVEMENT_EXPENSES) ||
                    oAssetsTotals.grpId == DBCommon.GetGuid(DBCommon.SystemItemGroups.DeptorsDebt))
                {
                    // Clears the included unit count.
                    oAssetsTotals.UnitInc = 0;
                    // Clears the excluded unit count too, so both counts read zero in the report.
                    oAssetsTotals.UnitExc = 0;
                }

                // When OBVEVO.Common.Settings.Instance.AVAT is off, the EXTRAFLOATING group is still calculated
                // but never added to the result. ExtrafloatingAssets then receives a list without
                // that group.
                if (!OBVEVO.Common.Settings.Instance.AVAT && oAssetsTotals.grpId == DBCommon.GetGuid(DBCommon.SystemItemGroups.NDS))
                {
                    // When AVAT is off, the group with the NDS system id is left out of the result
                    // even though its totals were already computed above. It then does not appear
                    // in either section or in the grand total.
                    continue;
                }
                else
                {
                    // Every group not skipped is added in query order. This order is kept in the
                    // section lists and in the report.
                    result.Add(oAssetsTotals);
                }
            }
            // The list may be empty if no top-level groups pass the filter. It may also lack the
            // NDS group when AVAT is off.
            return result;
        }
    }
}
