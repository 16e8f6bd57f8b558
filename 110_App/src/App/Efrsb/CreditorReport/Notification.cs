/*
 * Notification pairs a ProcedureOutcome kind with a text and optional tags, and NotificationLabels
 * supplies the display label and the hidden flag for that kind. The label map is built once in the
 * static constructor by reflecting over the ProcedureOutcome fields and keeping each
 * EnumLabelAttribute it finds. BuildMessage and IsHidden read from that map, so an outcome with no
 * attribute shows its enum name and is never hidden.
 */
using System;
using System.Collections.Generic;
using System.Reflection;
using App.Resources;

namespace App.Efrsb.CreditorReport
{
    public class Notification
    {
        private ProcedureOutcome kind;
        private string text;

        public ProcedureOutcome GetKind() => kind;
        private void SetKind(ProcedureOutcome value) => kind = value;
        /// <summary>
        /// True only when the kind's enum field carries an EnumLabelAttribute whose flag is set; a
        /// missing attribute gives false.
        /// </summary>
        public bool IsHidden() => NotificationLabels.IsFlagged(this.GetKind());

        public string GetText() => text; 
        private void SetText(string value) => text = value;

        public IReadOnlyList<string> GetTags() => tags;
        private void SetTags(IReadOnlyList<string> value) => tags = value;
        /// <summary>
        /// Create is the only place that sets kind and text; the shortcuts below all route through
        /// it.
        /// </summary>
        public static Notification Create(ProcedureOutcome level, string description)
        {
            var resultSetContract = new Notification();
            resultSetContract.SetKind(level);
            resultSetContract.SetText(description);
            return resultSetContract;
        }

        /// <summary>
        /// Each shortcut pins one ProcedureOutcome, and the label and hidden flag come from that
        /// value's attribute, not from the method name; for example, CreateInfo uses Ok and
        /// CreateError uses AlreadyFilled.
        /// </summary>
        public static Notification CreateInfo(string description) => Create(ProcedureOutcome.Ok, description);
        public static Notification CreateWarning(string description) => Create(ProcedureOutcome.Skipped, description);
        public static Notification CreateError(string description) => Create(ProcedureOutcome.AlreadyFilled, description);
        public static Notification CreateSuccess(string description) => Create(ProcedureOutcome.NotFound, description);
        public static Notification CreateAlert(string description) => Create(ProcedureOutcome.NotAppeared, description);
        public static Notification CreateNotice(string description) => Create(ProcedureOutcome.Timeout, description);
        public static Notification CreateDebug(string description) => Create(ProcedureOutcome.Invalid, description);
        public static Notification CreateCritical(string description) => Create(ProcedureOutcome.Failed, description);

        public string BuildMessage(string extension)
        {
            // Joins resource-held separators, the extension, the kind's label and the text into
            // one string; a null text adds nothing to the result.
            return StringTable.OF() + extension + StringTable.bcJ() + NotificationLabels.GetLabel(this.GetKind()) + StringTable.bcj() +
                   this.GetText();
        }

        public Notification WithTags(IEnumerable<string> names)
        {
            // Copies the input into a new list, so later changes to the caller's sequence do not
            // show up here; null resets the tags to an empty list. Returns this same instance for
            // chaining.
            this.SetTags(names != null ? new List<string>(names) : new List<string>());
            return this;
        }

        private IReadOnlyList<string> tags = new List<string>();
    }
    [AttributeUsage(AttributeTargets.Field, AllowMultiple = false)]
    public class EnumLabelAttribute : Attribute
    {
        private readonly string label;
        private readonly bool flagged;

        /// <summary>
        /// shouldable defaults to false, so a field marked with only a description is never
        /// flagged.
        /// </summary>
        public EnumLabelAttribute(string description, bool shouldable = false)
        {
            label = description;
            flagged = shouldable;
        }

        /// <summary>
        /// Краткое описание 
        /// </summary>
        public string GetLabel() => label;

        /// <summary>
        /// Необходимость обязательного создания
        /// </summary>
        public bool IsFlagged() => flagged;
    }

    public static class NotificationLabels
    {
        private static readonly Dictionary<ProcedureOutcome, EnumLabelAttribute> labels;

        static NotificationLabels()
        {
            labels = new Dictionary<ProcedureOutcome, EnumLabelAttribute>();
            foreach (ProcedureOutcome resultSet in Enum.GetValues(typeof(ProcedureOutcome)))
            {
                // Finds the field by the value's name; because AllowMultiple is false, there is at
                // most one attribute to return.
                EnumLabelAttribute attribute = (typeof(ProcedureOutcome).GetField(resultSet.ToString()))?.GetCustomAttribute<EnumLabelAttribute>();
                if (attribute != null)
                {
                    // Indexer assignment, so a value seen twice overwrites its entry rather than
                    // throwing; fields without the attribute stay out of the map.
                    labels[resultSet] = attribute;
                }
            }
        }

        /// <summary>
        /// Missing entries fall back to ToString, which gives the member name or, for an undefined
        /// value, its number.
        /// </summary>
        public static string GetLabel(this ProcedureOutcome set) => labels.TryGetValue(set, out EnumLabelAttribute attribute)
            ? attribute.GetLabel()
            : set.ToString();

        public static bool IsFlagged(this ProcedureOutcome set) => labels.TryGetValue(set, out EnumLabelAttribute attribute) && attribute.IsFlagged();
    }
}
