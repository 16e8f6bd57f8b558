/*
 * Builds a five-section payment schedule: four sections for invoice kinds 11 to 14, then a summary
 * across every invoice. Both public entry points read invoices, their lines and a Guid-to-bool
 * flag map from the database. They drop entries whose flag is false, attach each invoice's lines,
 * and optionally merge invoices before formatting. Merging runs after lines are attached because
 * merged invoices inherit their parts' lines and get no Id of their own. Amounts are divided by 1
 * or 1000, and the matching format string is applied throughout.
 */
using GARTARO.DBHelpers;
using AmaCore;
using App.Core;
using App.Data4;
using App.Forms2;
using App.Resources;
using CreditorRegistry;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text.RegularExpressions;

namespace Reports2
{
  public class ReportBuilder2
  {
    /// <summary>
    /// Reads through the shared DbConnectionManager connection, which this method neither opens nor
    /// disposes. The inThousands argument picks both the divisor and the format. Pattern merging
    /// runs before duplicate merging when both settings are on, so duplicate merging can fold
    /// already-merged invoices together.
    /// </summary>
    public static ScheduleSet BuildReport(ManagerProcedureDataSet.ManagerProcedureRow row, bool inThousands, DateTime reportDate)
    {
      RecordHelper.IsJointOwnershipInDb(row.IdentifierValue0);
      int divisor = 1;
      string format = StringTable.AmountFormat();
      if (inThousands)
      {
        divisor = 1000;
        format = StringTable.ThousandsAmountFormat();
      }
      Guid recordId = row.IdentifierValue4;
      PlanReader reader = new PlanReader(DbConnectionManager.Connection);
      List<Invoice> invoices = reader.GetMeasureRecords(recordId, reportDate);
      List<InvoiceLine> lines = reader.GetPlanRecords(recordId, reportDate);
      Dictionary<Guid, bool> flags = reader.GetFlagsById(recordId);
      //Вначале фильтрация по удаленным счетам
      RemoveHiddenLines(lines, flags);
      RemoveHiddenInvoices(invoices, flags);
      //потом уже объединение сообщений
      AttachLines(invoices, lines);
      if (AppConfig.Current().ShowConfirmDialogs)
      {
        invoices = MergeByPatterns(invoices);

      }
      if (AppConfig.Current().ShowSidePanel)
      {
        invoices = MergeDuplicates(invoices);
      }

      List<ReportSection> sections = new List<ReportSection>();
      // Sections always come out in kind order 11, 12, 13, 14, followed by the summary section.
      sections.Add(BuildSection(invoices, 11, format, divisor));
      sections.Add(BuildSection(invoices, 12, format, divisor));
      sections.Add(BuildSection(invoices, 13, format, divisor));
      sections.Add(BuildSection(invoices, 14, format, divisor));
      //Суммарная информация
      sections.Add(BuildSummarySection(invoices, format, divisor));
      ScheduleSet result = new ScheduleSet();
      result.Sections = sections.ToArray();
      return result;
    }

    /// <summary>
    /// Same pipeline as BuildReport, but it opens its own connection from configuration. It takes
    /// the thousands switch from context.IsEligibleForTenancy and the record id from
    /// context.RecordId.
    /// </summary>
    public static ScheduleSet BuildReportFromRequest(
      PersonalPropertyContext context,
      DateTime reportDate)
    {
      int divisor = 1;
      string format = StringTable.AmountFormat();
      if (context.IsEligibleForTenancy)
      {
        divisor = 1000;
        format = StringTable.ThousandsAmountFormat();
      }
      List<Invoice> invoices;
      List<InvoiceLine> lines;
      Dictionary<Guid, bool> flags;
      // The connection is disposed as soon as the three reads finish, so all filtering, merging
      // and formatting run on in-memory lists.
      using (IDbConnection main_db_connect = DbConnectionUtils.GetAndOpenConnectionByConfig())
      {
        PlanReader reader = new PlanReader(main_db_connect);
        invoices = reader.GetMeasureRecords(context.RecordId, reportDate);
        lines = reader.GetPlanRecords(context.RecordId, reportDate);
        flags = reader.GetFlagsById(context.RecordId);
      }
      //Вначале фильтрация по удаленным счетам
      RemoveHiddenLines(lines, flags);
      RemoveHiddenInvoices(invoices, flags);
      //потом уже объединение сообщений
      AttachLines(invoices, lines);
      if (AppConfig.Current().ShowConfirmDialogs)
      {
        invoices = MergeByPatterns(invoices);
      }
      if (AppConfig.Current().ShowSidePanel)
      {
        invoices = MergeDuplicates(invoices);
      }

      List<ReportSection> list = new List<ReportSection>()
      {
          BuildSection(invoices, 11, format, divisor),
          BuildSection(invoices, 12, format, divisor),
          BuildSection(invoices, 13, format, divisor),
          BuildSection(invoices, 14, format, divisor),
          //Суммарная информация
          BuildSummarySection(invoices, format, divisor)
      };
      ScheduleSet obj = new ScheduleSet();
      obj.Sections = list.ToArray();
      return obj;
    }

    /// <summary>
    /// Removes a line when its DiscountId is set and the flag map holds false for that id. Lines
    /// with no DiscountId, or whose id is absent from the map, are kept.
    /// </summary>
    private static void RemoveHiddenLines(
      List<InvoiceLine> lines,
      Dictionary<Guid, bool> flags)
    {
      // Walking backwards lets RemoveAt shift only entries that were already visited.
      for (int index = lines.Count - 1; index >= 0; --index)
      {
        Guid? guid1 = lines[index].DiscountId;
        if (guid1.HasValue)
        {
          Guid? guid2 = lines[index].DiscountId;
          Guid guid3 = guid2.Value;
          if (flags.ContainsKey(guid3))
          {
            bool flag = flags[guid3];
            guid2 = lines[index].DiscountId;
            Guid key = guid2.Value;
            if (!flag && !flags[key])
              lines.RemoveAt(index);
          }
        }
      }
    }

    /// <summary>
    /// Removes an invoice when its ParentId is set and maps to false in the flags. A null ParentId
    /// or an unknown key leaves the invoice in place.
    /// </summary>
    private static void RemoveHiddenInvoices(List<Invoice> invoices, Dictionary<Guid, bool> flags)
    {
      for (int index = invoices.Count - 1; index >= 0; --index)
      {
        if (invoices[index].ParentId.HasValue)
        {
          Guid guid = invoices[index].ParentId.Value;
          if (flags.ContainsKey(guid))
          {
            if (!flags[guid])
              invoices.RemoveAt(index);
          }
        }
      }
    }

    /// <summary>
    /// Replaces each invoice's Lines with the lines whose ProductId equals the invoice Id, sorted
    /// by AddedOn. A line matching no invoice is dropped from the report.
    /// </summary>
    private static void AttachLines(List<Invoice> list, List<InvoiceLine> lstOut)
    {
      foreach (Invoice invoice in list)
      {
        // The local copy gives each lambda its own invoice to compare against.
        Invoice item = invoice;
        item.Lines = lstOut.Where((InvoiceLine line) => line.ProductId == item.Id).OrderBy((InvoiceLine line) => line.AddedOn).ToList<InvoiceLine>();
      }
    }

    /// <summary>
    /// Only kind-11 invoices with non-empty Notes are candidates. The patterns are tried in the
    /// order first, second, third, and the first one that matches decides the group. The group
    /// holds every invoice with the same Kind, Number and Currency whose Notes match that same
    /// pattern, case-insensitively. The hash set records invoices already folded into a group, so
    /// later members are skipped instead of emitted again.
    /// </summary>
    private static List<Invoice> MergeByPatterns(List<Invoice> list)
    {
      var patterns = new { ThirdPattern = StringTable.ThirdMergePattern(), SecondPattern = StringTable.SecondMergePattern(), FirstPattern = StringTable.FirstMergePattern() };
      List<Invoice> list2 = new List<Invoice>();
      HashSet<Invoice> hashSet = new HashSet<Invoice>();
      foreach (Invoice mTowork in list)
      {
        if (!hashSet.Contains(mTowork))
        {
          List<Invoice> source = null;
          if (mTowork.Kind == 11 && !string.IsNullOrEmpty(mTowork.Notes))
          {
            if (Regex.IsMatch(mTowork.Notes, patterns.FirstPattern, RegexOptions.IgnoreCase))
            {
              source = list.Where((Invoice item) =>
              {
                return !string.IsNullOrEmpty(item.Notes) && item.Kind == mTowork.Kind && item.Number == mTowork.Number &&
                item.Currency == mTowork.Currency && Regex.IsMatch(item.Notes, patterns.FirstPattern, RegexOptions.IgnoreCase);
              }).ToList<Invoice>();
            }
            else if (Regex.IsMatch(mTowork.Notes, patterns.SecondPattern, RegexOptions.IgnoreCase))
            {
              source = list.Where((Invoice item) =>
              {
                return !string.IsNullOrEmpty(item.Notes) && item.Kind == mTowork.Kind && item.Number == mTowork.Number &&
                item.Currency == mTowork.Currency && Regex.IsMatch(item.Notes, patterns.SecondPattern, RegexOptions.IgnoreCase);
              }).ToList<Invoice>();
            }
            else if (Regex.IsMatch(mTowork.Notes, patterns.ThirdPattern, RegexOptions.IgnoreCase))
            {
              source = list.Where((Invoice item) =>
              {
                return !string.IsNullOrEmpty(item.Notes) && item.Kind == mTowork.Kind && item.Number == mTowork.Number &&
                item.Currency == mTowork.Currency && Regex.IsMatch(item.Notes, patterns.ThirdPattern, RegexOptions.IgnoreCase);
              }).ToList<Invoice>();
            }
          }
          // The group includes the current invoice itself, so a count of one means there is
          // nothing to merge and the invoice passes through unchanged.
          if (source != null && source.Count<Invoice>() > 1)
          {
            // Status survives only if every part shares it. Mixed statuses give an empty string.
            string text = source.All((Invoice item) =>
            {
              return item.Status == mTowork.Status;
            }) ? mTowork.Status : string.Empty;
            // The merged invoice gets the key fields, the summed Total, the latest IssuedOn, and
            // all parts' lines re-sorted by AddedOn. Id and ParentId are not copied.
            Invoice mTmp = new Invoice();
            mTmp.Number = mTowork.Number;
            mTmp.Currency = mTowork.Currency;
            mTmp.Kind = mTowork.Kind;
            mTmp.Notes = mTowork.Notes;
            mTmp.Status = text;
            mTmp.Total = source.Sum((Invoice item) =>
            {
              return item.Total;
            });
            mTmp.IssuedOn = source.Max((Invoice item) =>
            {
              return item.IssuedOn;
            });
            foreach (Invoice part in source)
            {
              mTmp.Lines.AddRange(part.Lines);
            }
            mTmp.Lines = mTmp.Lines.OrderBy((InvoiceLine item) =>
            {
              return item.AddedOn;
            }).ToList<InvoiceLine>();
            list2.Add(mTmp);
            foreach (Invoice used in source)
            {
              hashSet.Add(used);
            }
          }
          else
          {
            list2.Add(mTowork);
            hashSet.Add(mTowork);
          }
        }
      }
      // OrderBy is stable, so invoices with equal IssuedOn keep their first-seen order.
      return list2.OrderBy((Invoice item) =>
      {
        return item.IssuedOn;
      }).ToList<Invoice>();
    }


    /// <summary>
    /// Groups invoices of any kind that agree exactly on Kind, Number, Currency and Notes, with two
    /// null Notes counting as equal. Each group of two or more is merged the same way as in
    /// MergeByPatterns.
    /// </summary>
    private static List<Invoice> MergeDuplicates(List<Invoice> list)
    {
      List<Invoice> list2 = new List<Invoice>();
      HashSet<Invoice> hashSet = new HashSet<Invoice>();
      foreach (Invoice mTowork in list)
      {
        if (!hashSet.Contains(mTowork))
        {
          // The query is lazy, so Count, All, Sum, Max and the loops each re-scan the whole list.
          // This is quadratic in the number of invoices.
          IEnumerable<Invoice> source = list.Where((Invoice item) =>
          {
            return item.Kind == mTowork.Kind && item.Number == mTowork.Number && 
            item.Currency == mTowork.Currency && item.Notes == mTowork.Notes;
          });
          if (source.Count<Invoice>() > 1)
          {
            string text = source.All((Invoice item) =>
            {
              return item.Status == mTowork.Status;
            }) ? mTowork.Status : string.Empty;
            Invoice mTmp = new Invoice();
            mTmp.Number = mTowork.Number;
            mTmp.Currency = mTowork.Currency;
            mTmp.Kind = mTowork.Kind;
            mTmp.Notes = mTowork.Notes;
            mTmp.Status = text;
            mTmp.Total = source.Sum((Invoice item) =>
            {
              return item.Total;
            });
            mTmp.IssuedOn = source.Max((Invoice item) =>
            {
              return item.IssuedOn;
            });
            foreach (Invoice part in source)
            {
              mTmp.Lines.AddRange(part.Lines);
            }
            mTmp.Lines = mTmp.Lines.OrderBy((InvoiceLine item) =>
            {
              return item.AddedOn;
            }).ToList<InvoiceLine>();
            list2.Add(mTmp);
            foreach (Invoice used in source)
            {
              hashSet.Add(used);
            }
          }
          else
          {
            list2.Add(mTowork);
            hashSet.Add(mTowork);
          }
        }
      }
      return list2.OrderBy((Invoice item) =>
      {
        return item.IssuedOn;
      }).ToList<Invoice>();
    }

    /// <summary>
    /// Formats one invoice as a row. Fax and Country are parallel lists of day-merged line dates
    /// and amounts, joined with the same separator so they align entry by entry. Phone is the
    /// unpaid remainder and PostalCode is the full total. For example, Total 5000 with lines of
    /// 1200 and 800 and divisor 1000 formats 3 for Phone and 5 for PostalCode.
    /// </summary>
    private static AddressForm BuildRow(Invoice invoice, string format, int divisor)
    {
      var settings = new { Format = format, Divisor = divisor };
      AddressForm form = new AddressForm();
      List<InvoiceLine> lstMessageFinish = MergeLinesByDate(invoice.Lines);
      string text = string.Join(StringTable.CachedString745(), lstMessageFinish.Select((InvoiceLine item) =>
      {
        return item.AddedOn.ToString(StringTable.DateFormat());
      }));
      form.Fax = text;
      form.Website = invoice.Currency;
      form.City = invoice.Notes;
      form.Line2 = invoice.Number;
      // Summing the raw lines gives the same figure as summing the day-merged ones, because
      // merging only adds amounts together.
      form.Phone = string.Format(settings.Format, (invoice.Total - invoice.Lines.Sum((InvoiceLine item) =>
      {
        return item.Amount;
      })) / settings.Divisor);
      form.Region = invoice.Status;
      string text2 = string.Join(StringTable.CachedString745(), lstMessageFinish.Select((InvoiceLine item) =>
      {
        return string.Format(settings.Format, item.Amount / settings.Divisor);
      }));
      form.Country = text2;
      form.PostalCode = string.Format(settings.Format, invoice.Total / settings.Divisor);
      return form;
    }


    /// <summary>
    /// Collapses lines that fall on the same calendar date into one. That line carries the summed
    /// Amount and the first line's AddedOn. For example, 100 at 10:00 and 50 at 15:00 on one day
    /// become 150 at 10:00. Only Amount and AddedOn are set on a combined line.
    /// </summary>
    private static List<InvoiceLine> MergeLinesByDate(List<InvoiceLine> list)
    {
      List<InvoiceLine> list2 = new List<InvoiceLine>();
      foreach (var group in list.GroupBy((InvoiceLine item)=> item.AddedOn.Date, (InvoiceLine item)=> item))
      {
        if (group.Count<InvoiceLine>() == 1)
        {
          list2.Add(group.First<InvoiceLine>());
        }
        else if (group.Count<InvoiceLine>() > 1)
        {
          InvoiceLine mt = new InvoiceLine();
          mt.Amount = group.Sum((InvoiceLine item) =>
          {
            return item.Amount;
          });
          mt.AddedOn = group.First<InvoiceLine>().AddedOn;
          list2.Add(mt);
        }
      }
      return list2.OrderBy((InvoiceLine item) =>
      {
        return item.AddedOn;
      }).ToList<InvoiceLine>();
    }

    /// <summary>
    /// Builds the section for one invoice kind, accumulating the planned total and the paid line
    /// amounts as rows are added. A kind with no invoices yields an empty Items list and three
    /// formatted zeros.
    /// </summary>
    private static ReportSection BuildSection(List<Invoice> invoices, int kind, string format, int divisor)
    {
      var filter = new { Status = kind };
      ReportSection section = new ReportSection();
      section.Items = new List<AddressForm>();
      section.Kind = filter.Status;
      decimal planned = 0M;
      decimal paid = 0M;
      int index = 0;
      foreach (Invoice invoice in invoices.Where((Invoice item) =>
      {
        return item.Kind == filter.Status;
      }))
      {
        planned += invoice.Total;
        paid += invoice.Lines.Sum((InvoiceLine item) =>
        {
          return item.Amount;
        });
        AddressForm form;
        section.Items.Add(form = BuildRow(invoice, format, divisor));
        // Line1 numbers rows from 1 within each section, in the order the invoices appear in the
        // list.
        var number = ++index;
        form.Line1 = (number).ToString();
        
      }
      // Division happens on decimals, so thousands keep their fraction: 1500 planned with divisor
      // 1000 gives 1.5 before formatting.
      decimal num = planned - paid;
      section.PlannedAmount = string.Format(format, planned / divisor);
      section.PaidAmount = string.Format(format, paid / divisor);
      section.RemainingAmount = string.Format(format, num / divisor);
      return section;
    }

    /// <summary>
    /// Totals every invoice in the list, including kinds outside 11 to 14, without adding any rows.
    /// Kind 0 marks this section as the summary. With planned 8000, paid 3000 and divisor 1000, it
    /// formats 8, 3 and 5.
    /// </summary>
    private static ReportSection BuildSummarySection(List<Invoice> list, string strTemplate, int divideValue)
    {
      ReportSection obj = new ReportSection();
      obj.Items = new List<AddressForm>();
      obj.Kind = 0;
      decimal planned = 0.0M;
      decimal paid = 0.0M;
      foreach (Invoice invoice in list)
      {
        planned += invoice.Total;
        paid += invoice.Lines.Sum((InvoiceLine item) =>
        {
          return item.Amount;
        });
      }
      decimal picked = planned - paid;
      obj.PlannedAmount = string.Format(strTemplate, planned / divideValue);
      obj.PaidAmount = string.Format(strTemplate, paid / divideValue);
      obj.RemainingAmount = string.Format(strTemplate, picked / divideValue);
      return obj;
    }
  }
}
