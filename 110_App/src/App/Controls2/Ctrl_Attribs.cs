/*
 * Two WinForms dialogs edit the items of a NamedGroup. SelectionDialog adds or edits a single
 * node: it passes itself to the group root's Dump, and its Submit method receives the field
 * choices. It then shows an existing item or starts empty, and docks the chosen field's editor
 * into editorPanel. On OK it clones the editor's entry, wraps it with the binding's scope, applies
 * the enabled radio and exposes the node through GetResult. ValuesDialog lays out one
 * ParameterEditor per disabled item and on OK writes each value back at that item's position in
 * Items; DialogContext carries the group and the editor argument.
 */
using System;
using System.Drawing;
using System.Collections;
using System.Windows.Forms;
using AmaCore;
using App.Adapters;
using App.Grid;
using App.Resources;
using App.Storage;
using Reporting;

namespace App.Controls2
{
	public class SelectionDialog : Form , IFormRenderer
	{
		private Label		fieldLabel;
		private ComboBox	fieldCombo;
		internal Button		okButton;
		internal Panel		editorPanel;
		private Label		valueLabel;
		internal Button		cancelButton;
		private RadioButton	enabledRadio;
		private RadioButton	disabledRadio;
		private System.ComponentModel.Container components=null;
		/// <summary>
		/// Kept parallel to fieldCombo.Items: Submit adds to both in one step, so a combo index is
		/// also an index here. Entries may be null.
		/// </summary>
		private ArrayList	bindings;
		/// <summary>
		/// Set from the selected binding; Commit passes the cloned entry through scope.A when it is
		/// not null.
		/// </summary>
		private v			scope;
		/// <summary>
		/// The item being edited; it stays null when the dialog adds a new item.
		/// </summary>
		private BaseNode	currentNode;
		private FormValidator validator;
		private NamedGroup	group;
		/// <summary>
		/// Chooses the OK button text in the combo handler.
		/// </summary>
		private bool		isEditing;
		private object		argument;
		/// <summary>
		/// Stays null until Commit finds an editor in the panel and the validator is empty.
		/// </summary>
		private BaseNode	result;

		private ArrayList	Nodes { get { return (group != null) ? group.Items : null; } set { if (group != null) group.Items=value; } }
		/// <summary>
		/// ResolvedType values that Submit will not offer again as combo rows.
		/// </summary>
		private ArrayList	usedAliases = new ArrayList();
		/// <summary>
		/// The combo itself is cleared later, by FillBindings.
		/// </summary>
		internal void		SetSource(NamedGroup source) {
			group=source;
			bindings=new ArrayList();
		}
		
		internal BaseNode GetResult() {
			return result;
		}
		
		/// <summary>
		/// currentNode must be set before ResetForSource so that CollectUsedAliases leaves the
		/// edited item's own type available. An index of -1 means adding, and Commit then only
		/// clears isEditing, because the panel is empty.
		/// </summary>
		public SelectionDialog(NamedGroup source,int index,object argument,bool allowDisable)
		{
			InitializeComponent();
			this.argument = argument;

			SetSource(source);

			validator = new FormValidator();

			if(index>-1)
				currentNode=(BaseNode) Nodes[index];
		
			ResetForSource(source);

			if(index>-1)
				Edit(index);
			else
				Commit();

			// When disabling is not allowed, the user cannot pick the disabled radio.
			if (!allowDisable)
				disabledRadio.Enabled = false;
		}

		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		/// <summary>
		/// If the group has no SchemaTree root, an exception naming the group label is thrown
		/// instead.
		/// </summary>
		private void	FillBindings() {
			CollectUsedAliases();

			//Nulstiller combo boxen
			fieldCombo.Items.Clear();

			if(group != null) {
				SchemaTree root = group.Root();

				if (root != null)
				{
					root.Dump(this);
					return;
				}

				string label =  group.Label;

				throw new Exception(string.Format(StringTable.deB(), label));
			}
		}	
		
		/// <summary>
		/// Suppose the items have types A, B and C and B is being edited: usedAliases becomes A and
		/// C, so B is still offered. When adding, all three are excluded.
		/// </summary>
		private void CollectUsedAliases(){
			usedAliases.Clear();

			string current = currentNode==null ? string.Empty : currentNode.ResolvedType();

			foreach(BaseNode node in group.Items)
				if (current==string.Empty || node.ResolvedType()!=current)
					usedAliases.Add(node.ResolvedType());
		}

		/// <summary>
		/// A null binding is stored too, so its combo row keeps a matching slot; choosing that row
		/// shows no editor.
		/// </summary>
		public void Submit(string text, NodeBinding binding) {
			if (usedAliases.IndexOf(binding==null ? string.Empty : binding.Alias) == -1) {
				if (binding==null)
					fieldCombo.Items.Add(StringTable.OF() + text + StringTable.OG());
				else
					fieldCombo.Items.Add(text);

				bindings.Add(binding);
			}
		}

		/// <summary>
		/// Returns the first non-null binding whose alias matches, or null.
		/// </summary>
		private NodeBinding FindBinding(string alias) {
			NodeBinding res = null;
			foreach (NodeBinding binding in bindings) {
				if (binding!=null && binding.Alias == alias) {
					res = binding;
					break;
				}
			}
			return res;
		}
		
		private void	ClearPanel(){
			//Fjerner indholdet af panelet
			editorPanel.Controls.Clear();
		}

		private void	ShowNode(int index){
			if(currentNode.IsEnabled()) {
				enabledRadio.Checked = true;
				disabledRadio.Checked = false;
			} else {
				enabledRadio.Checked = false;
				disabledRadio.Checked = true;
			}

			NodeBinding binding = FindBinding(currentNode.ResolvedType());

			// Assigning SelectedIndex raises fieldCombo_SelectedIndexChanged, which puts a fresh
			// editor into the panel.
			fieldCombo.SelectedIndex = bindings.IndexOf(binding);

			scope=binding.Scope;

			// The editor gets the node's section as details and the existing node as its entry.
			IStatement editor = currentNode.GetSection().CreateBuilder(argument);

			editor.SetDetails(currentNode.GetSection());
			editor.SetEntry(currentNode is WrappedCondition ? ((WrappedCondition)currentNode).IsEnabled() : currentNode);

			if (editor != null) {
				UserControl control = editor as UserControl;

				control.Dock = DockStyle.Fill;

				editor.SetChangeHandler(new FlagChangedHandler(this.OnFlagChanged));

				// Removes the editor the combo handler just added, leaving only the one loaded
				// from the existing node.
				ClearPanel();

				editorPanel.Controls.Add(control);

				cancelButton.Text = StringTable.deb();
				cancelButton.Enabled=true;
				
				valueLabel.Enabled=true;
				fieldLabel.Enabled=true;
				fieldCombo.Enabled=true;
				
				((IConfigurable)editor).RegisterHandler(new System.EventHandler(this.OnEditorChanged));

				this.Revalidate();
			}
		}

		/// <summary>
		/// Resets the form to no selection, with OK and Cancel off and the enabled radio checked;
		/// FillBindings then rebuilds the choices.
		/// </summary>
		public void   ResetForSource(NamedGroup source) {
			fieldCombo.SelectedIndex = -1;
			fieldCombo.Enabled = true;
			cancelButton.Enabled = false;
			okButton.Enabled = false;
			Text = StringTable.deJ();
			SetEnabledState(true);

			FillBindings();

			scope=null;

			validator.Activate();
		}

		#region Variable initialization

		private void InitializeComponent()
		{
			this.fieldLabel = new System.Windows.Forms.Label();
			this.fieldCombo = new System.Windows.Forms.ComboBox();
			this.okButton = new System.Windows.Forms.Button();
			this.editorPanel = new System.Windows.Forms.Panel();
			this.valueLabel = new System.Windows.Forms.Label();
			this.cancelButton = new System.Windows.Forms.Button();
			this.enabledRadio = new System.Windows.Forms.RadioButton();
			this.disabledRadio = new System.Windows.Forms.RadioButton();
			this.SuspendLayout();
			// 
			// fieldLabel
			// 
			this.fieldLabel.AutoSize = true;
			this.fieldLabel.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.fieldLabel.Font = new System.Drawing.Font(StringTable.bs(), 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
			this.fieldLabel.Location = new System.Drawing.Point(10, 10);
			this.fieldLabel.Name = StringTable.deC();
			this.fieldLabel.Size = new System.Drawing.Size(66, 17);
			this.fieldLabel.TabIndex = 8;
			this.fieldLabel.Text = StringTable.dec();
			// 
			// fieldCombo
			// 
			this.fieldCombo.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
			this.fieldCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.fieldCombo.Location = new System.Drawing.Point(90, 10);
			this.fieldCombo.MaxDropDownItems = 16;
			this.fieldCombo.Name = StringTable.deD();
			this.fieldCombo.Size = new System.Drawing.Size(390, 21);
			this.fieldCombo.TabIndex = 0;
			this.fieldCombo.SelectedIndexChanged += new System.EventHandler(this.fieldCombo_SelectedIndexChanged);
			// 
			// okButton
			// 
			this.okButton.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
			this.okButton.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.okButton.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.okButton.Location = new System.Drawing.Point(126, 209);
			this.okButton.Name = StringTable.ded();
			this.okButton.Size = new System.Drawing.Size(170, 24);
			this.okButton.TabIndex = 4;
			this.okButton.Text = StringTable.BaD();
			this.okButton.Click += new System.EventHandler(this.okButton_Click);
			// 
			// editorPanel
			// 
			this.editorPanel.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
			this.editorPanel.Location = new System.Drawing.Point(40, 120);
			this.editorPanel.Name = StringTable.deE();
			this.editorPanel.Size = new System.Drawing.Size(440, 80);
			this.editorPanel.TabIndex = 3;
			// 
			// valueLabel
			// 
			this.valueLabel.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.valueLabel.Font = new System.Drawing.Font(StringTable.bs(), 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
			this.valueLabel.Location = new System.Drawing.Point(10, 50);
			this.valueLabel.Name = StringTable.dee();
			this.valueLabel.Size = new System.Drawing.Size(150, 20);
			this.valueLabel.TabIndex = 10;
			this.valueLabel.Text = StringTable.deF();
			// 
			// cancelButton
			// 
			this.cancelButton.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
			this.cancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.cancelButton.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.cancelButton.Location = new System.Drawing.Point(310, 209);
			this.cancelButton.Name = StringTable.def();
			this.cancelButton.Size = new System.Drawing.Size(170, 24);
			this.cancelButton.TabIndex = 5;
			this.cancelButton.Text = StringTable.deG();
			this.cancelButton.Click += new System.EventHandler(this.cancelButton_Click);
			// 
			// enabledRadio
			// 
			this.enabledRadio.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.enabledRadio.Font = new System.Drawing.Font(StringTable.bs(), 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
			this.enabledRadio.Location = new System.Drawing.Point(20, 96);
			this.enabledRadio.Name = StringTable.deg();
			this.enabledRadio.Size = new System.Drawing.Size(186, 24);
			this.enabledRadio.TabIndex = 2;
			this.enabledRadio.TabStop = true;
			this.enabledRadio.Text = StringTable.deH();
			this.enabledRadio.CheckedChanged += new System.EventHandler(this.enabledRadio_CheckedChanged);
			// 
			// disabledRadio
			// 
			this.disabledRadio.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.disabledRadio.Font = new System.Drawing.Font(StringTable.bs(), 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
			this.disabledRadio.Location = new System.Drawing.Point(20, 72);
			this.disabledRadio.Name = StringTable.deh();
			this.disabledRadio.Size = new System.Drawing.Size(210, 24);
			this.disabledRadio.TabIndex = 1;
			this.disabledRadio.TabStop = true;
			this.disabledRadio.Text = StringTable.deI();
			this.disabledRadio.CheckedChanged += new System.EventHandler(this.disabledRadio_CheckedChanged);
			// 
			// SelectionDialog
			// 
			this.AcceptButton = this.okButton;
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 14);
			this.CancelButton = this.cancelButton;
			this.ClientSize = new System.Drawing.Size(492, 243);
			this.Controls.Add(this.fieldLabel);
			this.Controls.Add(this.fieldCombo);
			this.Controls.Add(this.okButton);
			this.Controls.Add(this.editorPanel);
			this.Controls.Add(this.valueLabel);
			this.Controls.Add(this.cancelButton);
			this.Controls.Add(this.enabledRadio);
			this.Controls.Add(this.disabledRadio);
			this.Font = new System.Drawing.Font(StringTable.bs(), 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = StringTable.dei();
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = StringTable.dei();
			this.ResumeLayout(false);

		}

		#endregion 

		/// <summary>
		/// Only the first control in the panel counts as the editor. A non-empty validator shows a
		/// warning and returns, leaving result and isEditing unchanged.
		/// </summary>
		private void Commit(){
			IStatement editor = null;
			if(editorPanel.Controls.Count>0)
				{	
					editor=editorPanel.Controls[0] as IStatement;

					if(editor!=null){
						if(!validator.IsEmpty()){
							MessageDisplay.ShowWarning(this,StringTable.lT());
							return;}

						// Cloning keeps the result from sharing its object with the editor.
						BaseNode node=(BaseNode) editor.GetEntry().Clone();
						if (scope != null)
							node = (BaseNode) scope.A(node);
						// The radio decides the enabled state, overriding that of the cloned
						// entry.
						node.SetEnabled(enabledRadio.Checked);
						result=node;
					}
				}

			isEditing=false;
		}

		private void Edit(int index)
		{
			// Set before ShowNode so that the combo change it causes shows the editing text on OK.
			isEditing=true;
			ShowNode(index);
		}

		private void	OnFlagChanged(bool flag) {
			okButton.Enabled = true;
			cancelButton.Enabled = true;
		}

		#region Eventlistener
		
		/// <summary>
		/// The validator is cleared and the current editor binds to it again; this runs after every
		/// editor change, so Commit sees the latest state.
		/// </summary>
		private void	Revalidate(){
			validator.ClearAll();

			if(editorPanel.Controls.Count>0)
			{	
				IStatement editor=editorPanel.Controls[0] as IStatement;
				if(editor!=null)
					((IConfigurable)editor).BindValidator(validator);
			}
		}

		private void OnEditorChanged(object sender, System.EventArgs e){
			this.Revalidate();
		}
		
		private void enabledRadio_CheckedChanged(object sender, System.EventArgs e){
			editorPanel.Enabled=true;
		}

		private void disabledRadio_CheckedChanged(object sender, System.EventArgs e)
		{
			editorPanel.Enabled = false;
		}

		private void	SetEnabledState(bool enabled) {
			enabledRadio.Checked = enabled; 
			editorPanel.Enabled=enabled;

			disabledRadio.Checked = !enabled;
		}

		private void fieldCombo_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			// This reads isEditing before it is set to true below. When adding, the first pick
			// shows the BaD text and later picks show the dej text.
			okButton.Text = isEditing ? StringTable.dej() : StringTable.BaD();

			if (fieldCombo.SelectedItem != null) {
				okButton.Enabled = true;
				cancelButton.Enabled = true;

				ClearPanel();

				// Relies on Submit keeping bindings parallel to the combo rows.
				NodeBinding binding = (NodeBinding) bindings[fieldCombo.SelectedIndex];
				scope = null;

				IStatement editor = null;

				if (binding!=null) {
					scope=binding.Scope;
					editor = binding.Node.CreateBuilder(argument);

					editor.SetDetails(binding.Node);
					// CreateClause gives a fresh entry, so switching fields discards the previous
					// one.
					editor.SetEntry(binding.Node.CreateClause());
				
					if (editor!=null) {
						UserControl control= editor as UserControl;
						control.Dock = DockStyle.Fill;

						editorPanel.Controls.Add(control);

						editor.SetChangeHandler(new FlagChangedHandler(this.OnFlagChanged));
				
						((IConfigurable)editor).RegisterHandler(new System.EventHandler(this.OnEditorChanged));

						this.Revalidate();
					}
				}

				isEditing=true;
			}
		}

		private void okButton_Click(object sender, System.EventArgs e)
		{
			Commit();
		
			// Without a result, the dialog closes with No instead of the button's OK.
			if (result==null)
				DialogResult=DialogResult.No;
		}

		private void cancelButton_Click(object sender, System.EventArgs e){}
		#endregion

	}

	public class ValuesDialog : Form , IFormRenderer
	{
		private Button		okButton;
		private Button		cancelButton;
		private System.ComponentModel.Container components=null;
		private DialogContext context;

		private NamedGroup	Group { get { return context.Source; } }

		private ArrayList	editors = new ArrayList();
		private ArrayList	bindings = new ArrayList();
		/// <summary>
		/// For each editor, holds the index in Group.Items of its node; an editor's TabIndex is its
		/// slot in this list.
		/// </summary>
		private ArrayList	positions = new ArrayList();

		public ValuesDialog(DialogContext context)
		{
			InitializeComponent();
			okButton.DialogResult = DialogResult.OK;
			cancelButton.DialogResult = DialogResult.Cancel;
			this.context = context;
			LoadItems();
		}

		/// <summary>
		/// Dump fills bindings through Submit before the loop runs. Only disabled items get
		/// editors: for items that are enabled, disabled, enabled, disabled, the editors get
		/// TabIndex 0 and 1 with positions 1 and 3.
		/// </summary>
		public void LoadItems() {
			Text = Group.Label;
			int top = 10;
			Group.Root().Dump(this);

			int tabIndex = 0;
			int position = 0;
			foreach (BaseNode node in Group.Items) {
				if (!node.IsEnabled()) {
					int bindingIndex = FindBinding(node);
					if (bindingIndex != -1) {
						ParameterEditor editor = new ParameterEditor(node, (NodeBinding) bindings[bindingIndex], context.Argument);
						editor.Anchor = AnchorStyles.None;
						editors.Add(editor);
						editor.Location = new System.Drawing.Point(0, top);
						// top moves down by the value FitToWidth returns for a width of 508. With
						// two editors returning 50 each, the buttons sit at 110 and the form
						// height is 178.
						top += editor.FitToWidth(508);
						editor.TabIndex = tabIndex;
						if (tabIndex == 0 && editor.CanFocus)
							editor.Focus();
						tabIndex++;
						positions.Add(position);
					} else {
						// A missing binding ends the layout early, before the buttons move and
						// before any editor is added.
						MessageDisplay.ShowWarning(null, StringTable.deK());
						DialogResult = DialogResult.None;
						return;
					}
				}
				position++;
			}

			okButton.Location = new System.Drawing.Point(okButton.Location.X, top);
			okButton.TabStop = false;
			cancelButton.Location = new System.Drawing.Point(cancelButton.Location.X, top);
			cancelButton.TabStop = false;
			top += 28;
			Size = new System.Drawing.Size(515, top + 40);

			foreach (UserControl control in editors)
				this.Controls.Add(control);

			FormBorderStyle = FormBorderStyle.FixedDialog;
		}

		/// <summary>
		/// Returns the index of the first non-null binding whose alias equals the node's
		/// ResolvedType, or -1.
		/// </summary>
		private int FindBinding(IReportBundle node) {
			int res = -1;
			for (int i = 0; i < bindings.Count; i++) {
				NodeBinding binding = (NodeBinding) bindings[i];
				if (binding != null && binding.Alias == node.ResolvedType()) {
					res = i;
					break;
				}
			}
			return res;
		}

		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Variable initialization

		private void InitializeComponent()
		{
			this.okButton = new System.Windows.Forms.Button();
			this.cancelButton = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// 
			// okButton
			// 
			this.okButton.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.okButton.Font = new System.Drawing.Font(StringTable.bs(), 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
			this.okButton.Location = new System.Drawing.Point(10, 10);
			this.okButton.Name = StringTable.dek();
			this.okButton.Size = new System.Drawing.Size(235, 23);
			this.okButton.TabIndex = 0;
			this.okButton.Text = StringTable.deL();
			this.okButton.Click += new System.EventHandler(this.okButton_Click);
			// 
			// cancelButton
			// 
			this.cancelButton.Anchor = AnchorStyles.Top | AnchorStyles.Right;
			this.cancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.cancelButton.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.cancelButton.Font = new System.Drawing.Font(StringTable.bs(), 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
			this.cancelButton.Location = new System.Drawing.Point(257, 10);
			this.cancelButton.Name = StringTable.Bag();
			this.cancelButton.Size = new System.Drawing.Size(235, 23);
			this.cancelButton.TabIndex = 1;
			this.cancelButton.Text = StringTable.BaH();
			// 
			// ValuesDialog
			// 
			this.AcceptButton = this.okButton;
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 14);
			this.CancelButton = this.cancelButton;
			this.ClientSize = new System.Drawing.Size(502, 43);
			this.Controls.Add(this.cancelButton);
			this.Controls.Add(this.okButton);
			this.Font = new System.Drawing.Font(StringTable.bs(), 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = StringTable.del();
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.ResumeLayout(false);
		}

		#endregion

		private void okButton_Click(object sender, System.EventArgs e)
		{
			if (ValidateEditors()) {
				ApplyValues();
				return;
			}
			// DialogResult.None keeps the dialog open after a validation failure.
			DialogResult = DialogResult.None;
		}

		/// <summary>
		/// Stores every binding, null ones included, and ignores the text; nothing is filtered as
		/// in SelectionDialog.
		/// </summary>
		public void Submit(string text, NodeBinding binding) {
			bindings.Add(binding);
		}

		/// <summary>
		/// Each editor's value replaces the item at its recorded position, so enabled items are
		/// left as they were.
		/// </summary>
		private void ApplyValues() {
			foreach (ParameterEditor editor in editors)
				Group.Items[(int) positions[editor.TabIndex]] = editor.ReadValue();
		}

		/// <summary>
		/// Stops at the first editor that fails, warns and focuses that editor.
		/// </summary>
		private bool ValidateEditors() {
			foreach (ParameterEditor editor in editors) {
				if (!editor.Validate()) {
					MessageDisplay.ShowWarning(this, StringTable.deM());
					editor.Focus();
					return false;
				}
			}
			return true;
		}
	}
}

namespace Reporting
{
	/// <summary>
	/// Holds the group that ValuesDialog edits and the argument it hands to each ParameterEditor.
	/// </summary>
	public class DialogContext
	{
		public App.Controls2.NamedGroup Source;
		public object Argument;

		public DialogContext(App.Controls2.NamedGroup source, object argument)
		{
			this.Source = source;
			Argument = argument;
		}
	}
}
