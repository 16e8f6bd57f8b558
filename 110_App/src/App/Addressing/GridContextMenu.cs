/*
 * Lets the user assign registry fields to the columns of a data grid and turns each data row into
 * a report row. GridContextMenu builds a right-click menu of field items for the clicked column.
 * Clicking an item toggles that field in the column's rule element list and adds or removes the
 * fields linked to it. Before going on, it checks that the token columns do not mix head and
 * person name kinds. GridCommands may offer to add district and town assigners before loading,
 * then wraps each row in a RowPresenter, which feeds the cell text through every column rule into
 * two presenters and picks one by validation. ConfigurationProvider supplies a single editor
 * component, and ListingView hosts one wizard page chosen by its constructor.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using AddressSheets;
using App.Adapters2;
using App.Binding;
using App.Calendar.Services;
using App.Controls;
using App.Core2;
using App.Formats2;
using App.Forms3;
using App.Import2;
using App.Lists;
using App.Processing;
using App.Resources;
using PersonalPropertyReports;

namespace App.Addressing
{
    public class GridContextMenu : ResultsView
    {
        /// <summary>
        /// Set by BuildContextMenu from the clicked rule's elements and read by CreateMenuItem to
        /// enable items titled RecognizedKey. It is assigned after the core and full-address items
        /// are built, so only items created after that point in the same build use the new value.
        /// </summary>
        bool recognizedKeyUnused;
        /// <summary>
        /// True when the clicked rule holds any of the three address part names; CreateMenuItem
        /// uses it as the enabled state of items titled TokenGroupKey.
        /// </summary>
        bool tokenGroupAllowed;

        /// <summary>
        /// Menu field lookups, including the field resolution in OnMenuItemClick, go through the
        /// registry returned here.
        /// </summary>
        public override ModuleProvider GetMenuSource()
        {
            return FieldRegistry.GetRegistry();
        }

        protected override bool CanShowOptions()
        {
            return true;
        }

        /// <summary>
        /// Gives null when the current controller is not an AppSettings2; SetAllowed uses the
        /// result without a null check.
        /// </summary>
        protected AppSettings2 GetParentHost()
        {
            return CurrentController as AppSettings2;
        }

        /// <summary>
        /// Decides whether to proceed and copies validation options into the controller's rules.
        /// When the selection state reports IsApproved, the user sees a mixed-kinds error and aa
        /// becomes false. Otherwise the approval note picks the mode: HeadKind turns every
        /// requirement on, disallows empty values and switches OptionsForm.ValidationEnabled off,
        /// while PersonKind copies the four check boxes and switches it on. Any other note leaves
        /// the rules as they were.
        /// </summary>
        public override void SetAllowed(ref bool aa)
        {
            IStatusPair ab = ComputeSelectionState(CurrentController.Groups);
            if (ab.IsApproved())
            {
                MessageBox.Show(StringTable.MixedKindsMessage(), StringTable.MixedKindsCaption(), MessageBoxButtons.OK, MessageBoxIcon.Hand);
                aa = false;
                return;
            }

            aa = true;
            ValidationRules ac = GetParentHost().validation;
            if (ab.ApprovalNote() == StringTable.HeadKind())
            {
                ac.allowEmpty = false;
                ac.requireCode = true;
                ac.requireTitle = true;
                ac.requireLabel = true;
                OptionsForm.ValidationEnabled = false;
            }
            else if (ab.ApprovalNote() == StringTable.PersonKind())
            {
                ac.allowEmpty = LockOptionsCheck.Checked;
                ac.requireCode = OptionCheckOne.Checked;
                ac.requireTitle = OptionCheckTwo.Checked;
                ac.requireLabel = OptionCheckThree.Checked;
                OptionsForm.ValidationEnabled = true;
            }
        }

        /// <summary>
        /// Reduces the name-field kinds found in the three token columns to one kind. Each column
        /// adds HeadKind if it holds a HeadNameField and PersonKind if it holds a PersonNameField,
        /// so the list has at most six entries. For example, a third-token column with a
        /// PersonNameField and a first-token column with a HeadNameField give [PersonKind,
        /// HeadKind], which differ and mark the state changed.
        /// </summary>
        protected IStatusPair ComputeSelectionState(ArrayList aa)
        {
            ChangeState ab = new ChangeState();
            IEnumerable ac = FindElements(aa, StringTable.ThirdTokenKey()), ad = FindElements(aa, StringTable.FirstTokenKey()), ae = FindElements(aa, StringTable.SecondTokenKey());
            List<string> af = new List<string>();
            // FindElements returns null when no rule matches the key; the ICollection cast and
            // Count check skip absent or empty columns.
            if (ac != null && ac as ICollection != null && (ac as ICollection).Count > 0)
            {
                if (ContainsType(ac, typeof(HeadNameField))) af.Add(StringTable.HeadKind());
                if (ContainsType(ac, typeof(PersonNameField))) af.Add(StringTable.PersonKind());
            }
            if (ad != null && ad as ICollection != null && (ad as ICollection).Count > 0)
            {
                if (ContainsType(ad, typeof(HeadNameField))) af.Add(StringTable.HeadKind());
                if (ContainsType(ad, typeof(PersonNameField))) af.Add(StringTable.PersonKind());
            }
            if (ae != null && ae as ICollection != null && (ae as ICollection).Count > 0)
            {
                if (ContainsType(ae, typeof(HeadNameField))) af.Add(StringTable.HeadKind());
                if (ContainsType(ae, typeof(PersonNameField))) af.Add(StringTable.PersonKind());
            }

            // Four or more entries from three columns mean some column contributed both kinds, so
            // the state is marked changed without scanning.
            if (af.Count > 3)
            {
                ab.SetChanged(true);
                return ab;
            }

            string ag = null;
            for (int ah = 0; ah < af.Count; ah++)
            {
                if (af[ah] != null)
                {
                    if (ag == null)
                    {
                        ag = af[ah];
                    }
                    else if (af[ah] != ag)
                    {
                        // Reached when a later column's kind differs by value from the first one
                        // found.
                        ab.SetChanged(true);
                        return ab;
                    }
                }
                else
                {
                    ab.SetChanged(true);
                    return ab;
                }
            }

            // No token column holds either name field type, so the state is left unchanged with
            // the person kind as default.
            if (ag == null)
            {
                ab.SetChanged(false);
                ab.MigrateSection(StringTable.PersonKind());
                return ab;
            }

            ab.MigrateSection(ag);
            return ab;
        }

        /// <summary>
        /// Returns the elements of the first rule whose name OptionsForm recognises as the token
        /// kind for key ab. Returns null when no rule matches or ab is none of the three token
        /// keys. ToArray makes a copy, so callers cannot change the rule's elements through it.
        /// </summary>
        IEnumerable FindElements(ArrayList aa, string ab)
        {
            foreach (Rule ad in aa)
            {
                if (OptionsForm.IsFirstToken(ad.Name) && StringTable.FirstTokenKey() == ab ||
                    OptionsForm.IsThirdToken(ad.Name) && StringTable.ThirdTokenKey() == ab ||
                    OptionsForm.IsSecondToken(ad.Name) && StringTable.SecondTokenKey() == ab)
                {
                    return ad.Elements.ToArray();
                }
            }

            return null;
        }

        /// <summary>
        /// Matches only the exact runtime type, not subclasses; a null element would throw on
        /// GetType.
        /// </summary>
        public bool ContainsType(IEnumerable aa, Type ab)
        {
            foreach (object af in aa)
                if (af.GetType() == ab)
                    return true;

            return false;
        }

        /// <summary>
        /// Opens the options dialog for the column at aa, which must be a ColumnFormat; settings
        /// are written back and the row redrawn only when the dialog returns OK.
        /// </summary>
        protected override void ShowRowContextMenu(int aa)
        {
            ColumnFormat ab = (ColumnFormat)CurrentController.Groups[aa];
            OptionsForm ac = new OptionsForm();
            ac.LoadSelection(ab);

            if (ac.ShowDialog() == DialogResult.OK)
            {
                ac.SaveSelection(ab);
                RefreshRow(aa);
            }
        }

        /// <summary>
        /// Builds the field menu for the rule at ab and shows it near ac on aa. Each field item is
        /// checked when the rule already contains that field, and disabled items serve as headers.
        /// Submenus come in a fixed order, followed by the value-list items and a contacts section
        /// in a separate column.
        /// </summary>
        protected override void BuildContextMenu(Control aa, int ab, Point ac)
        {
            Rule ad = (Rule) CurrentController.Groups[ab];

            // The click handlers read the rule index from MainGrid.CurrentRow, not from ab.
            SelectRow(ab);
            SelectColumn(ab);

            ContextMenu ae = new ContextMenu();
            MenuItem af = new MenuItem(StringTable.FieldsMenuHeader());
            af.Enabled = false;
            ae.MenuItems.Add(af);

            foreach (ITextDocument ai in FieldRegistry.CoreFields)
            {
                ae.MenuItems.Add(CreateMenuItem(ai, ad.Elements));
            }

            af = new MenuItem(StringTable.AddressMenuText());

            foreach (ITextDocument aj in FieldRegistry.FullAddressFields)
            {
                af.MenuItems.Add(CreateMenuItem(aj, ad.Elements));
            }

            MenuItem ak = new MenuItem(StringTable.SeparatorText());
            af.MenuItems.Add(ak);

            // Computed here, before the document, name, organization and later items are built, so
            // CreateMenuItem gives those items the current rule's enabled states.
            recognizedKeyUnused = IsKeyUnused(ad.Elements, StringTable.RecognizedKey());
            tokenGroupAllowed = !IsNameUnused(ad.Elements, StringTable.AddressPartName1()) || !IsNameUnused(ad.Elements, StringTable.AddressPartName2()) || !IsNameUnused(ad.Elements, StringTable.AddressPartName3());

            foreach (ITextDocument al in FieldRegistry.DocumentFields)
            {
                af.MenuItems.Add(CreateMenuItem(al, ad.Elements));
            }

            ae.MenuItems.Add(af);
            af = new MenuItem(StringTable.NamesMenuText());

            foreach (ITextDocument am in FieldRegistry.ExtraFields)
            {
                af.MenuItems.Add(CreateMenuItem(am, ad.Elements));
            }

            ak = new MenuItem(StringTable.SeparatorText());
            af.MenuItems.Add(ak);

            foreach (ITextDocument an in FieldRegistry.NameFields)
            {
                af.MenuItems.Add(CreateMenuItem(an, ad.Elements));
            }

            ae.MenuItems.Add(af);
            af = new MenuItem(StringTable.OrganizationMenuText());

            foreach (ITextDocument ao in FieldRegistry.OrganizationFields)
            {
                af.MenuItems.Add(CreateMenuItem(ao, ad.Elements));
            }

            ae.MenuItems.Add(af);
            af = new MenuItem(StringTable.RegistrationMenuText());

            foreach (ITextDocument ap in FieldRegistry.RegistrationFields)
            {
                af.MenuItems.Add(CreateMenuItem(ap, ad.Elements));
            }

            ae.MenuItems.Add(af);
            af = new MenuItem(StringTable.IdentityMenuText());

            foreach (ITextDocument aq in FieldRegistry.IdentityFields)
            {
                af.MenuItems.Add(CreateMenuItem(aq, ad.Elements));
            }

            ae.MenuItems.Add(af);
            af = new MenuItem(StringTable.BirthMenuText());

            foreach (ITextDocument ar in FieldRegistry.BirthFields)
            {
                af.MenuItems.Add(CreateMenuItem(ar, ad.Elements));
            }

            ae.MenuItems.Add(af);
            af = new MenuItem(StringTable.ProfileMenuText());

            foreach (ITextDocument @as in FieldRegistry.ProfileFields)
            {
                af.MenuItems.Add(CreateMenuItem(@as, ad.Elements));
            }

            ae.MenuItems.Add(af);

            // One item is added per DefaultFieldsList entry, and its text does not depend on that
            // entry. It lists the texts of the rule's filtered options inside ValueListFormat, or
            // shows EmptyValueListText when there are none; two options give their two texts
            // joined by LocalText487. Clicking it opens the value-list editor in OnMenuOpening.
            foreach (ITextDocument bb in FieldRegistry.DefaultFieldsList)
            {
                IList<ITextDocument> at = FilterMenuOptions(ad.Elements);
                string[] au = new string[at.Count];

                int av;
                for (av = 0; av < at.Count; av++)
                    au[av] = at[av].Text();

                string aw = string.Empty;
                if (at.Count > 0)
                    aw = string.Format(StringTable.ValueListFormat(), string.Join(StringTable.LocalText487(), au));
                else
                    aw = StringTable.EmptyValueListText();

                MenuItem ax = new MenuItem(aw);
                ax.Click += OnMenuOpening;
                ae.MenuItems.Add(ax);
            }

            af = new MenuItem(StringTable.ContactsMenuHeader());
            af.Enabled = false;
            // BarBreak starts a new menu column, so the contacts header and fields appear beside
            // the other items.
            af.BarBreak = true;
            ae.MenuItems.Add(af);

            foreach (ITextDocument ay in FieldRegistry.ContactFields)
            {
                ae.MenuItems.Add(CreateMenuItem(ay, ad.Elements));
            }

            // Moves the menu 30 pixels up from the requested point before showing it.
            ac.Y -= 30;
            ae.Show(aa, ac);
        }

        /// <summary>
        /// Edits the value list of the current row's rule. The dialog starts with the rule's joined
        /// values, or, when those are empty, with the string at the same position in
        /// CurrentModel.A(). On OK, elements that are not DefaultFieldParser instances are kept in
        /// order, and each trimmed non-empty input is appended after them as a new ValueListField.
        /// </summary>
        protected override void OnMenuOpening(object aa, EventArgs ab)
        {
            if (aa == null)
                return;

            int ac = ((Xceed.Grid.DataRow) MainGrid.CurrentRow).Index;
            Rule ad = (Rule) CurrentController.Groups[ac];
            ArrayList ae = ad.Elements;
            string af = string.Empty;
            int ag = 0;

            // Post-increment compares before counting, so index 0 takes the first string; with
            // fewer strings than ac, af stays empty.
            foreach (string ai in CurrentModel.A())
            {
                if (ag++ == ac)
                {
                    af = ai;
                    break;
                }
            }

            ListInputForm ak = new ListInputForm();

            // A string that fails KeyPattern as a whole is rewritten one character at a time, and
            // each character that fails the pattern alone becomes a space, so the length stays the
            // same.
            if (!System.Text.RegularExpressions.Regex.IsMatch(af, PairListEditor.KeyPattern))
            {
                System.Text.StringBuilder al = new System.Text.StringBuilder(af);

                for (int am = 0; am < al.Length; am++)
                {
                    if (!System.Text.RegularExpressions.Regex.IsMatch(al[am].ToString(), PairListEditor.KeyPattern))
                    {
                        al[am] = ' ';
                    }
                }

                af = al.ToString();
            }

            ak.SetText(string.IsNullOrEmpty(ad.GetJoinedValues()) ? af : ad.GetJoinedValues());

            if (ak.ShowDialog() == DialogResult.OK)
            {
                IList<ITextDocument> ao = new List<ITextDocument>();

                foreach (ITextDocument ap in ae)
                {
                    if (!typeof(DefaultFieldParser).IsAssignableFrom(ap.GetType()))
                    {
                        ao.Add(ap);
                    }
                }

                foreach (string ax in ak.GetValues())
                {
                    string ar = ax.Trim();

                    if (!string.IsNullOrEmpty(ar))
                    {
                        ao.Add(new ValueListField(ar));
                    }
                }

                // The rule's list is cleared and refilled rather than replaced, so the rule keeps
                // the same list instance.
                ae.Clear();

                foreach (ITextDocument at in ao)
                {
                    ae.Add(at);
                }

                RefreshRow(ac);
            }
        }

        /// <summary>
        /// Creates an item labelled with the field's text that toggles the field through
        /// OnMenuItemClick. Items titled RecognizedKey or TokenGroupKey take their enabled state
        /// from the two flags last set by BuildContextMenu; all other items stay enabled.
        /// </summary>
        protected override MenuItem CreateMenuItem(ITextDocument aa, ArrayList ab)
        {
            MenuItem ac = new MenuItem(aa.Text());
            ac.Checked = ab.Contains(aa);

            if (aa.Title() == StringTable.RecognizedKey())
                ac.Enabled = !recognizedKeyUnused;

            if (aa.Title() == StringTable.TokenGroupKey())
                ac.Enabled = tokenGroupAllowed;

            ac.Click += OnMenuItemClick;

            return ac;
        }

        /// <summary>
        /// Toggles the clicked field in the current row's rule, finding the field in the registry
        /// by the item's text, and keeps the linked fields consistent. A field already present is
        /// removed, with cleanup of dependent elements. A missing field is added, together with the
        /// field it needs.
        /// </summary>
        protected override void OnMenuItemClick(object aa, EventArgs ab)
        {
            string ac = ((MenuItem) aa).Text;
            int ad = ((Xceed.Grid.DataRow) MainGrid.CurrentRow).Index;
            Rule ae = (Rule) CurrentController.Groups[ad];
            ArrayList af = ae.Elements;
            ITextDocument ag = GetMenuSource().GetRegistry().FindField(ac);

            if (af.Contains(ag))
            {
                af.Remove(ag);

                // af is ae.Elements, so these counts are taken after the removal. For example,
                // removing a recognized token from a two-element list leaves one element, and
                // RemoveOptionsWithKey then runs for RecognizedKey.
                if (OptionsForm.IsRecognizedToken(ac))
                {
                    if (ae.Elements.Count < 2)
                    {
                        RemoveOptionsWithKey(af, StringTable.RecognizedKey());
                    }
                }
                else if (ag.Title() == StringTable.RecognizedKey() && IsKeyUnused(af, StringTable.RecognizedKey()))
                {
                    // The removed field carried RecognizedKey and IsKeyUnused reports none left,
                    // so the recognized tokens are removed too.
                    RemoveTokenOptions(af, StringTable.RecognizedKey());
                }

                if (OptionsForm.IsThirdToken(ac) || OptionsForm.IsFirstToken(ac) || OptionsForm.IsSecondToken(ac))
                {
                    if (ae.Elements.Count < 2)
                    {
                        RemoveOptionsWithKey(af, StringTable.TokenGroupKey());
                    }
                }
                else if ((ag.Text() == StringTable.NamePartName1() || ag.Text() == StringTable.NamePartName2()) && (IsNameUnused(af, StringTable.NamePartName1()) && IsNameUnused(af, StringTable.NamePartName2())))
                {
                    // Neither name part is left after the removal, so RemoveTokenOptions removes
                    // one element of each token kind.
                    RemoveTokenOptions(af, StringTable.ThirdTokenKey());
                    RemoveTokenOptions(af, StringTable.FirstTokenKey());
                    RemoveTokenOptions(af, StringTable.SecondTokenKey());
                }
            }
            else
            {
                if (OptionsForm.IsRecognizedToken(ac) && IsKeyUnused(af, StringTable.RecognizedKey()))
                {
                    // Adding a recognized token when IsKeyUnused reports no RecognizedKey element
                    // also adds the DocumentFieldName field from the document fields.
                    af.Add(GetMenuSource().GetRegistry().FindField(StringTable.DocumentFieldName(), FieldRegistry.DocumentFields));
                }
                else if (OptionsForm.IsThirdToken(ac) || OptionsForm.IsFirstToken(ac) || OptionsForm.IsSecondToken(ac))
                {
                    if (IsKeyUnused(af, StringTable.TokenGroupKey()))
                    {
                        // A token added to a rule without a TokenGroupKey element brings the
                        // NamePartName2 name field with it.
                        af.Add(GetMenuSource().GetRegistry().FindField(StringTable.NamePartName2(), FieldRegistry.NameFields));
                    }
                }

                if (ag.Title() != StringTable.RecognizedKey() &&
                    ag.Title() != StringTable.ThirdTokenKey() &&
                    ag.Title() != StringTable.SecondTokenKey() &&
                    ag.Title() != StringTable.FirstTokenKey())
                {
                    af.Add(ag);
                }
                else
                {
                    // Keyed fields go to the front. The current elements are set aside and the
                    // list is cleared. The new field goes in at index 0, and the others follow in
                    // their previous order.
                    ArrayList ah = new ArrayList();
                    AddAllOptions(af, ah);
                    af.Clear();
                    af.Add(ag);
                    AddAllOptions(ah, af);
                }
            }

            RefreshRow(ad);
        }

        /// <summary>
        /// Removes from aa the elements that match token kind ab. For RecognizedKey, every element
        /// whose text is a recognized token is removed. For each of the three token keys, only the
        /// first matching element is removed, because the loop stops there.
        /// </summary>
        void RemoveTokenOptions(ArrayList aa, string ab)
        {
            ArrayList ac = new ArrayList();

            foreach (ITextDocument ae in aa)
            {
                if (ab == StringTable.RecognizedKey())
                {
                    if (!OptionsForm.IsRecognizedToken(ae.Text()))
                        continue;

                    ac.Add(ae);
                }
                if (ab == StringTable.ThirdTokenKey())
                {
                    if (!OptionsForm.IsThirdToken(ae.Text()))
                        continue;

                    ac.Add(ae);

                    break;
                }
                if (ab == StringTable.SecondTokenKey())
                {
                    if (!OptionsForm.IsSecondToken(ae.Text()))
                        continue;

                    ac.Add(ae);

                    break;
                }
                if (ab == StringTable.FirstTokenKey())
                {
                    if (OptionsForm.IsFirstToken(ae.Text()))
                    {
                        ac.Add(ae);

                        break;
                    }
                }
            }

            RemoveOptions(ac, aa);
        }
    }

    /// <summary>
    /// Grid panel that wraps data rows in RowPresenter items and, before loading, offers to add
    /// assigners to the column rules.
    /// </summary>
    public class GridCommands : PagedGridPanel
    {
        IComponentLookup componentLookup;

        /// <summary>
        /// Creates the ConfigurationProvider on first use and returns the same instance afterwards.
        /// </summary>
        protected override IComponentLookup FallbackHost()
        {
            if (componentLookup == null)
            {
                componentLookup = new ConfigurationProvider();
            }

            return componentLookup;
        }

        /// <summary>
        /// Each row becomes a RowPresenter built from the document, data row, column indexes,
        /// validation column index and name.
        /// </summary>
        protected override ReportRow CreateItem(Document2 aa, DataRow ab, int[] ac, int ad, string ae, object[] af = null)
        {
            return new RowPresenter(aa, ab, ac, ad, ae);
        }

        /// <summary>
        /// Asks the user before adding assigners. When pageState.A gives null for TownAssigner but
        /// a rule for DistrictAssigner, a Yes adds TownAssigner to that rule. Next, with
        /// OptionsForm.ValidationEnabled off, null for DistrictAssigner, and a rule for
        /// ThreePartRecognizer or GivenNameField, a Yes adds DistrictAssigner and TownAssigner to
        /// that rule. The three-part rule takes precedence, and the question's suffix names the one
        /// found.
        /// </summary>
        protected override void OnBeforeLoad()
        {
            Rule aa;
            if (pageState.A(TownAssigner.Instance) == null)
            {
                if ((aa = pageState.A(DistrictAssigner.Instance)) != null && MessageBox.Show(StringTable.AddTownQuestion(), StringTable.QuestionCaption(), MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
                {
                    aa.Elements.Add(TownAssigner.Instance);
                }
            }

            // Both results are cast to ColumnFormat, so any non-null result must be of that type.
            ColumnFormat ab = (ColumnFormat)pageState.A(ThreePartRecognizer.Instance);
            ColumnFormat ac = (ColumnFormat)pageState.A(GivenNameField.Instance);

            if (!OptionsForm.ValidationEnabled && pageState.A(DistrictAssigner.Instance) == null && (ab != null || ac != null))
            {
                if (MessageBox.Show(StringTable.AddDistrictQuestion() + (ab != null ? StringTable.ThreePartSuffix() : StringTable.GivenNameSuffix()), StringTable.QuestionCaption(), MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
                {
                    aa = ab != null ? ab : ac;
                    aa.Elements.Add(DistrictAssigner.Instance);
                    aa.Elements.Add(TownAssigner.Instance);
                }
            }
        }
    }

    /// <summary>
    /// Supplies one RecordEditor, created on first request and then cached; Find ignores the
    /// requested type and returns that editor.
    /// </summary>
    public class ConfigurationProvider : IComponentLookup
    {
        InputControl[] components;

        public InputControl[] Components()
        {
            if (components == null)
            {
                components = new InputControl[] {new RecordEditor() };
            }

            return components;
        }

        public InputControl Find(Type aa)
        {
            return Components().First();
        }
    }

    /// <summary>
    /// Report row with two presenters filled from the same cells; ValueType selects which one it
    /// exposes.
    /// </summary>
    class RowPresenter : ReportRow
    {
        internal IFieldItem fieldPresenter;
        internal IListItem detailPresenter;

        public override App.Import2.ITypeProvider GetStatus()
        {
            // ValueType is IFieldItem when validation failed in the constructor, so the field
            // presenter is returned; otherwise the detail presenter is returned.
            if (ValueType == typeof(IFieldItem))
                return fieldPresenter;

            return detailPresenter;
        }

        public override string GetNote()
        {
            // The selected presenter must implement IReportable2 for this cast to succeed.
            return PartyDispatcher.FormatPartyTrimmed((IReportable2)GetStatus());
        }

        public override string GetLabel()
        {
            if (ValueType == typeof(IFieldItem))
                return StringTable.FieldItemLabel();

            return StringTable.ListItemLabel();
        }

        /// <summary>
        /// Fills both presenters from the cells of the columns in ac, then validates. An element
        /// appends the cell text to the detail presenter unless its title is HeadKind, and to the
        /// field presenter unless its title is PersonKind, so elements with any other title feed
        /// both. The text at column ad, or DefaultRowText when ad is -1, is checked against the
        /// detail presenter: success selects IListItem, failure selects IFieldItem.
        /// </summary>
        public RowPresenter(Document2 aa, DataRow ab, int[] ac, int ad, string ae)
        {
            Row = ab;
            ColumnIndexes = ac;
            detailPresenter = new Order();
            fieldPresenter = new RecordBase();
            State = ReportRow.ResultState.Neutral;
            ((INameHolder)fieldPresenter).Name4(ae);
            ((INameHolder)detailPresenter).Name4(ae);

            foreach (int ah in ColumnIndexes)
            {
                // The same index selects both the rule and the cell, so group positions must match
                // data column positions.
                Rule ao = (Rule)aa.Groups[ah];
                string ai = Row[ah].ToString();
                // SelectedTokens gets a fresh list before each column's elements append their
                // text.
                OptionsForm.SelectedTokens = new ArrayList();

                foreach(ITextDocument ak in ao.Elements)
                {
                    if(ak.Title()!=StringTable.HeadKind())
                    {
                        ak.Append(ai, detailPresenter);
                    }

                    if (ak.Title() != StringTable.PersonKind())
                    {
                        ak.Append(ai, fieldPresenter);
                    }
                }
            }

            string am = ad == -1 ? StringTable.DefaultRowText() : Row[ad].ToString().Trim();
            bool an = ((AppSettings2)aa).validation.Validate(am, detailPresenter);
            ValueType = an ? typeof(IListItem) : typeof(IFieldItem);
        }
    }

    /// <summary>
    /// Report form with a single wizard page chosen by the constructor: a loaded ViewController or
    /// an ExportStep for a processor.
    /// </summary>
    public class ListingView : ReportForm
    {
        WizardPage page;

        public ListingView(ReportSettings aa):base(aa, false)
        {
            ViewController ab = new ViewController(Report);
            ab.Load(Report);
            // page is assigned before Initialize; CreateSheet returns whatever page holds when it
            // is called.
            page = ab;
            // Only this constructor sets PartyDispatcher.IsEnabled.
            PartyDispatcher.IsEnabled = true;
            Initialize();
        }

        public ListingView(ReportSettings aa, ProcessorBase ab):base(aa, false)
        {
            // The settings' processed count and first record id are cast to IDocument and
            // MessageBuilder, so they must hold those types.
            page = new ExportStep(ab, null, (IDocument)aa.GetProcessedCount(), (MessageBuilder)aa.GetFirstRecordId());
            Initialize();
        }

        protected override WizardPage CreateSheet()
        {
            return page;
        }
    }
}
