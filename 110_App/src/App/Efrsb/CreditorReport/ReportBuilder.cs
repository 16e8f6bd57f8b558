/*
 * Builds report settings objects through static factories and reads report values for a client out
 * of its ResourceFilter. ReportBuilder is a mutable holder: each factory fills a different subset
 * of its fields, and ToString renders all of them through one format string. ReportReader looks up
 * one stored string per method, using keys from StringTable. Rows and options are deserialized
 * from JSON, and date, time and kind strings go through DateParser. DateParser falls back to null,
 * DateTime.MinValue or StudyForm.FullTime when a string is blank or does not parse.
 */
namespace App.Efrsb.CreditorReport
{
    public class ReportBuilder
    {
        private string title;

        private string subtitle;

        /// <summary>
        /// Starts as an empty list, so a builder made with new or CreateWithTitle already has a
        /// Columns list to join in ToString.
        /// </summary>
        private System.Collections.Generic.List<string> columns = new System.Collections.Generic.List<string>();

        private string footer;

        /// <summary>
        /// Null means no page size was given; of the factories, only CreateWithFooterAndPageSize
        /// sets it.
        /// </summary>
        private System.Nullable<int> pageSize;

        public string Title
        {
            get
            {
                return this.title;
            }
            set
            {
                this.title = value;
            }
        }

        public string Subtitle
        {
            get
            {
                return this.subtitle;
            }
            set
            {
                this.subtitle = value;
            }
        }

        public System.Collections.Generic.List<string> Columns
        {
            get
            {
                return this.columns;
            }
            set
            {
                this.columns = value;
            }
        }

        public string Footer
        {
            get
            {
                return this.footer;
            }
            set
            {
                this.footer = value;
            }
        }

        public System.Nullable<int> PageSize
        {
            get
            {
                return this.pageSize;
            }
            set
            {
                this.pageSize = value;
            }
        }

        public static ReportBuilder CreateWithTitle(string title)
        {
            ReportBuilder builder = new ReportBuilder();
            builder.Title = title;
            return builder;
        }

        /// <summary>
        /// The selectors are copied into a new list, so later changes to the caller's array do not
        /// reach Columns. For example, CreateWithColumns("a", "b") gives Columns [a, b], while a
        /// null array gives an empty list rather than null.
        /// </summary>
        public static ReportBuilder CreateWithColumns(params string[] selectors)
        {
            ReportBuilder builder = new ReportBuilder();
            ReportBuilder target = builder;
            // ToList is only called when selectors is non-null, and the null branch is replaced by
            // an empty list on the next step.
            System.Collections.Generic.List<string> columnList = (selectors != null) ? System.Linq.Enumerable.ToList<string>(selectors) : null;
            if ((columnList == null))
            {
                columnList = new System.Collections.Generic.List<string>();
            }
            target.Columns = columnList;
            return builder;
        }

        public static ReportBuilder CreateWithTitleAndColumns(string title, params string[] selectors)
        {
            ReportBuilder builder = new ReportBuilder();
            builder.Title = title;
            ReportBuilder target = builder;
            System.Collections.Generic.List<string> columnList = (selectors != null) ? System.Linq.Enumerable.ToList<string>(selectors) : null;
            if ((columnList == null))
            {
                columnList = new System.Collections.Generic.List<string>();
            }
            target.Columns = columnList;
            return builder;
        }

        public static ReportBuilder CreateWithTitleSubtitleAndColumns(string title, string subtitle, params string[] selectors)
        {
            ReportBuilder builder = new ReportBuilder();
            builder.Title = title;
            builder.Subtitle = subtitle;
            ReportBuilder target = builder;
            System.Collections.Generic.List<string> columnList = (selectors != null) ? System.Linq.Enumerable.ToList<string>(selectors) : null;
            if ((columnList == null))
            {
                columnList = new System.Collections.Generic.List<string>();
            }
            target.Columns = columnList;
            return builder;
        }

        /// <summary>
        /// Unlike the other factories, this one takes title after footer and pageSize, because the
        /// params array has to be the last parameter.
        /// </summary>
        public static ReportBuilder CreateWithFooterAndPageSize(string footer, int pageSize, string title, params string[] selectors)
        {
            ReportBuilder builder = new ReportBuilder();
            builder.Footer = footer;
            // Wrapping the int gives PageSize a value, which ToString then prints instead of
            // leaving that slot empty.
            builder.PageSize = new System.Nullable<int>(pageSize);
            builder.Title = title;
            ReportBuilder target = builder;
            System.Collections.Generic.List<string> columnList = (selectors != null) ? System.Linq.Enumerable.ToList<string>(selectors) : null;
            if ((columnList == null))
            {
                columnList = new System.Collections.Generic.List<string>();
            }
            target.Columns = columnList;
            return builder;
        }

        /// <inheritdoc/>
        public override string ToString()
        {
            // Arguments fill format slots 0 to 4 as Title, Subtitle, Footer, PageSize and the
            // columns joined with the LocalText487 separator. A null string or unset PageSize
            // formats as empty text.
            return string.Format(global::App.Resources.StringTable.ReportFormat(), new object[] { this.Title, this.Subtitle, this.Footer, this.PageSize, string.Join(global::App.Resources.StringTable.LocalText487(), this.Columns) });
        }
    }

    /// <summary>
    /// Each method reads the client's ResourceFilter under a StringTable key and either returns the
    /// stored string or converts it.
    /// </summary>
    public class ReportReader
    {
        public static string GetTitle(global::App.Lists.BankruptClient client)
        {
            return client.ResourceFilter.GetValue(global::App.Resources.StringTable.TitleKey());
        }

        public static string GetSubtitle(global::App.Lists.BankruptClient client)
        {
            return client.ResourceFilter.GetValue(global::App.Resources.StringTable.LocalText702());
        }

        public static string GetFooterText(global::App.Lists.BankruptClient client)
        {
            // Unlike GetFooter, this does not return the stored text. The value under the
            // message-type key is parsed into a category by FormatHelper.ParseCategory, and that
            // category's title comes from MessageTypeExtensions.GetTitle.
            return MessageTypeExtensions.GetTitle(FormatHelper.ParseCategory(client.ResourceFilter.GetValue(global::App.Resources.StringTable.MessageTypeKey())));
        }

        public static string GetFooter(global::App.Lists.BankruptClient client)
        {
            return client.ResourceFilter.GetValue(global::App.Resources.StringTable.FooterKey());
        }

        public static string GetNote(global::App.Lists.BankruptClient client)
        {
            return client.ResourceFilter.GetValue(global::App.Resources.StringTable.NoteKey());
        }

        public static string GetCaption(global::App.Lists.BankruptClient client)
        {
            return client.ResourceFilter.GetValue(global::App.Resources.StringTable.CaptionKey());
        }

        public static System.Collections.Generic.List<ReportSummary> GetRows(global::App.Lists.BankruptClient client)
        {
            // Rows are stored as a JSON array of ReportSummary objects and deserialized with
            // Json.NET. JSON text of null yields a null list rather than an empty one.
            return Newtonsoft.Json.JsonConvert.DeserializeObject<System.Collections.Generic.List<ReportSummary>>(client.ResourceFilter.GetValue(global::App.Resources.StringTable.RowsKey()));
        }

        public static DataRecord GetHeader(global::App.Lists.BankruptClient client)
        {
            // The start date needs both a date and a time entry. If the date is blank or invalid
            // the result is null, while a bad or missing time keeps the parsed date unchanged.
            System.Nullable<System.DateTime> startDate = DateParser.ParseDateWithTime(client.ResourceFilter.GetValue(global::App.Resources.StringTable.StartDateKey()), client.ResourceFilter.GetValue(global::App.Resources.StringTable.StartTimeKey()));
            // One record date is shared by CreatedOn and UpdatedOn, each combined with its own
            // time entry. If the date does not parse, both become DateTime.MinValue rather than
            // null, because ApplyTimeOfDay returns a plain DateTime.
            System.Nullable<System.DateTime> recordDate = DateParser.ParseDate(client.ResourceFilter.GetValue(global::App.Resources.StringTable.RecordDateKey()));
            DataRecord record = new DataRecord();
            record.StartDate = startDate;
            record.Title = client.ResourceFilter.GetValue(global::App.Resources.StringTable.RecordTitleKey());
            record.CreatedOn = DateParser.ApplyTimeOfDay(recordDate, client.ResourceFilter.GetValue(global::App.Resources.StringTable.CreatedTimeKey()));
            record.UpdatedOn = DateParser.ApplyTimeOfDay(recordDate, client.ResourceFilter.GetValue(global::App.Resources.StringTable.UpdatedTimeKey()));
            record.Code = client.ResourceFilter.GetValue(global::App.Resources.StringTable.CodeKey());
            record.ExpiresOn = DateParser.ParseDate(client.ResourceFilter.GetValue(global::App.Resources.StringTable.ExpiresOnKey()));
            record.Notes = client.ResourceFilter.GetValue(global::App.Resources.StringTable.NotesKey());
            // Owner is matched against the label text of each StudyForm member and falls back to
            // FullTime.
            record.Owner = DateParser.ParseKind(client.ResourceFilter.GetValue(global::App.Resources.StringTable.OwnerKey()));
            record.Region = client.ResourceFilter.GetValue(global::App.Resources.StringTable.RegionKey());
            record.Label = client.ResourceFilter.GetValue(global::App.Resources.StringTable.LabelKey());
            return record;
        }

        public static global::App.Calendar2.Shipment GetOptions(global::App.Lists.BankruptClient client)
        {
            // Options are stored as JSON for a Shipment object and deserialized with Json.NET.
            return Newtonsoft.Json.JsonConvert.DeserializeObject<global::App.Calendar2.Shipment>(client.ResourceFilter.GetValue(global::App.Resources.StringTable.OptionsKey()));
        }
    }

    internal class DateParser
    {
        public static System.Nullable<System.DateTime> ParseDateWithTime(string dateText, string timeText)
        {
            // The date is checked before the time is applied because ApplyTimeOfDay would turn a
            // missing date into DateTime.MinValue. Returning early keeps null as this method's "no
            // date" result.
            System.Nullable<System.DateTime> date = ParseDate(dateText);
            if ((!date.HasValue))
            {
                return default(System.Nullable<System.DateTime>);
            }
            return ApplyTimeOfDay(new System.Nullable<System.DateTime>(date.Value), timeText);
        }

        public static System.Nullable<System.DateTime> ParseDate(string text)
        {
            // Blank text and text in the wrong format both give null, so callers cannot tell the
            // two apart.
            if (string.IsNullOrWhiteSpace(text))
            {
                return default(System.Nullable<System.DateTime>);
            }
            System.DateTime parsed;
            // Parsing uses the exact pattern from StringTable.DateFormat with the invariant
            // culture, so the result does not depend on the machine's locale. DateTimeStyles.None
            // rejects surrounding whitespace, which is why the text is trimmed first.
            if ((!System.DateTime.TryParseExact(text.Trim(), global::App.Resources.StringTable.DateFormat(), System.Globalization.CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.None, out parsed)))
            {
                return default(System.Nullable<System.DateTime>);
            }
            return new System.Nullable<System.DateTime>(parsed);
        }

        public static System.DateTime ApplyTimeOfDay(System.Nullable<System.DateTime> date, string timeText)
        {
            if ((!date.HasValue))
            {
                // A missing date yields DateTime.MinValue, which is what GetHeader stores for
                // CreatedOn and UpdatedOn when the record date is absent.
                return System.DateTime.MinValue;
            }
            if (string.IsNullOrWhiteSpace(timeText))
            {
                return date.Value;
            }
            System.DateTime time;
            // An unparseable time is ignored and the date is returned as given, including any time
            // it already carried.
            if ((!System.DateTime.TryParseExact(timeText.Trim(), global::App.Resources.StringTable.TimeFormat(), System.Globalization.CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.None, out time)))
            {
                return date.Value;
            }
            System.DateTime result = date.Value;
            // The existing time is dropped before the parsed time of day is added. For example, a
            // date at 10:00 with time text for 14:30 gives the same day at 14:30, not 00:30 on the
            // next day.
            result = result.Date;
            return result.Add(time.TimeOfDay);
        }

        /// <summary>
        /// The comparison is trimmed and case-insensitive against each member's LabelAttribute
        /// text. Members are visited in Enum.GetValues order, which is sorted by underlying value,
        /// and the first match wins. Blank text or no match gives FullTime.
        /// </summary>
        public static StudyForm ParseKind(string text)
        {
            if (string.IsNullOrWhiteSpace(text))
            {
                return StudyForm.FullTime;
            }
            string trimmed = text.Trim();
            foreach (StudyForm kind in System.Enum.GetValues(typeof(StudyForm)))
            {
                global::App.Calendar2.LabelAttribute attribute = GetLabelAttribute(kind);
                if ((attribute != null && string.Equals(attribute.LabelText, trimmed, System.StringComparison.OrdinalIgnoreCase)))
                {
                    return kind;
                }
            }
            return StudyForm.FullTime;
        }

        private static global::App.Calendar2.LabelAttribute GetLabelAttribute(StudyForm kind)
        {
            // The enum member is looked up as a field by its name. Members without a
            // LabelAttribute return null here and are skipped by ParseKind.
            System.Reflection.FieldInfo field = kind.GetType().GetField(kind.ToString());
            if (((object)field == null))
            {
                return null;
            }
            return System.Reflection.CustomAttributeExtensions.GetCustomAttribute<global::App.Calendar2.LabelAttribute>(field);
        }
    }
}
