/*
 * Pairs schema columns with condition expressions. Each criterion class wraps a column of a
 * SchemaTree and hands out one expression type, either through CreateClause with a default Flag or
 * through CreatePredicate, which sets Flag and can set an alias first. The expressions then write
 * themselves into a text buffer and into parameters. RenderSection writes a condition that ends in
 * the column's FullName plus a numeric index, and LoadRows or LoadMap produce a value under that
 * same name, so the text and the parameter stay matched. Every criterion here uses
 * BooleanChoiceControl as its editor, and all types carry serialization constructors so saved
 * criteria can be rebuilt.
 */
using System;
using System.Collections;
using System.Text;
using System.Data.SqlClient;
using System.Runtime.Serialization;
using App.Builders;
using App.Controls2;
using App.Criteria;
using App.Rendering;
using App.Resources;
using App.Schema;
using App.Storage;
using Reporting;

namespace App.Builders
{
	#region V1
	/// <summary>
	/// Uses a plain ExpressionNode, and its CreatePredicate also takes the enabled state.
	/// EqualsExpression, BetweenExpression, LikeExpression and FormatExpression always construct
	/// enabled through their one-argument constructors.
	/// </summary>
	[Serializable]
	public class ValueCriterion : ColumnBase {
		public ValueCriterion(SchemaTree tree,App.Core2.V type,string name)
			: base(tree,type,name) {
		}
		public ValueCriterion(SchemaTree tree,App.Core2.V type,string name,string alias)
			: base(tree,type,name) {
			SetAlias(alias);
		}

		// Interface
		public override IReportBundle CreateClause() { 
			// The clause is enabled and Flag keeps its default of false.
			return new ExpressionNode(this,true); 
		}
		public ExpressionNode CreatePredicate(bool flag, bool enabled) {
			return new ExpressionNode(this,enabled){Flag=flag}; 
		}

		/// <summary>
		/// SetAlias changes this criterion itself, not only the returned expression, so the alias
		/// stays in effect for later calls.
		/// </summary>
		public ExpressionNode CreatePredicate(bool flag, bool enabled, string alias){
			SetAlias(alias);
			return new ExpressionNode(this,enabled){Flag=flag};
		}
		// Panel
		public override IStatement CreateBuilder(object argument) {
			// The argument is ignored; each criterion in this file returns a new
			// BooleanChoiceControl.
			return new BooleanChoiceControl(); }
	
		// Serialisering
		protected ValueCriterion(SerializationInfo info,StreamingContext context)
			: base(info,context) {
		}
	}
	#endregion

	#region V2
	/// <summary>
	/// Produces EqualsExpression conditions, which name the column through IndexedName(lineID).
	/// </summary>
	[Serializable]
	public class TextCriterion : ColumnBase {
		public TextCriterion(SchemaTree tree,App.Core2.V type,string name)
			: base(tree,type,name) {
		}

		public TextCriterion(SchemaTree tree, App.Core2.V type, string name, string alias)
			: base(tree,type,name)
		{
			this.SetAlias(alias);
		}

		// Interface
		public override IReportBundle CreateClause(){ 
			return new EqualsExpression(this); 
		}
		public EqualsExpression CreatePredicate(bool flag) { 
			return new EqualsExpression(this){Flag=flag};
		}

		public EqualsExpression CreatePredicate(bool flag, string alias){
			this.SetAlias(alias);
			return new EqualsExpression(this){Flag=flag};
		}

		// Panel
		public override IStatement CreateBuilder(object argument) {
			return new BooleanChoiceControl();
		}
	
		// Serialisering
		protected TextCriterion(SerializationInfo info,StreamingContext context)
			: base(info,context) {
		}
	}
	#endregion

	#region V3
	/// <summary>
	/// Produces BetweenExpression conditions, which name the column through OwnerName.
	/// </summary>
	[Serializable]
	public class NumericCriterion : ColumnBase {
		public NumericCriterion(SchemaTree tree,App.Core2.V type,string name)
			: base(tree,type,name) {
		}

		public NumericCriterion(SchemaTree tree, App.Core2.V type, string name, string alias)
			: base(tree,type,name)
		{
			this.SetAlias(alias);
		}

		// Interface
		public override IReportBundle CreateClause(){ 
			return new BetweenExpression(this); 
		}
		public BetweenExpression CreatePredicate(bool flag) { 
			return new BetweenExpression(this){Flag=flag};
		}

		public BetweenExpression CreatePredicate(bool flag, string alias){
			this.SetAlias(alias);
			return new BetweenExpression(this){Flag=flag};
		}

		// Panel
		public override IStatement CreateBuilder(object argument) {
			return new BooleanChoiceControl();
		}
	
		// Serialisering
		protected NumericCriterion(SerializationInfo info,StreamingContext context)
			: base(info,context) {
		}
	}
	#endregion

	#region V4
	/// <summary>
	/// Produces LikeExpression conditions.
	/// </summary>
	[Serializable]
	public class DateCriterion : ColumnBase {
		public DateCriterion(SchemaTree tree,App.Core2.V type,string name)
			: base(tree,type,name) {
		}

		public DateCriterion(SchemaTree tree, App.Core2.V type, string name, string alias)
			: base(tree,type,name){
			this.SetAlias(alias);
		}

		// Interface
		public override IReportBundle CreateClause(){ 
			return new LikeExpression(this); 
		}
		public LikeExpression CreatePredicate(bool flag) { 
			return new LikeExpression(this){Flag=flag};
		}

		public LikeExpression CreatePredicate(bool flag, string alias){
			this.SetAlias(alias);
			return new LikeExpression(this){Flag=flag};
		}

		// Panel
		public override IStatement CreateBuilder(object argument) {
			return new BooleanChoiceControl();
		}
	
		// Serialisering
		protected DateCriterion(SerializationInfo info,StreamingContext context)
			: base(info,context) {
		}
	}
	#endregion

	#region V5
	/// <summary>
	/// Produces FormatExpression conditions, whose text comes from a format string.
	/// </summary>
	[Serializable]
	public class RangeCriterion : ColumnBase {
		public RangeCriterion(SchemaTree tree,App.Core2.V type,string name)
			: base(tree,type,name) {
		}

		public RangeCriterion(SchemaTree tree, App.Core2.V type, string name, string alias)
			: base(tree,type,name)
		{
			this.SetAlias(alias);
		}

		// Interface
		public override IReportBundle CreateClause(){ 
			return new FormatExpression(this); 
		}
		public FormatExpression CreatePredicate(bool flag) { 
			return new FormatExpression(this){Flag=flag};
		}

		public FormatExpression CreatePredicate(bool flag, string alias){
			this.SetAlias(alias);
			return new FormatExpression(this){Flag=flag};
		}

		// Panel
		public override IStatement CreateBuilder(object argument) {
			return new BooleanChoiceControl();
		}
	
		// Serialisering
		protected RangeCriterion(SerializationInfo info,StreamingContext context)
			: base(info,context) {
		}
	}
	#endregion

	#region V6
	/// <summary>
	/// Produces HeaderCell clauses and has no alias constructor, so an alias can only be set
	/// through CreatePredicate.
	/// </summary>
	[Serializable]
	public class ListCriterion : ColumnBase {
		public ListCriterion(SchemaTree tree,App.Core2.V type,string name)
			: base(tree,type,name) {
		}

		// Interface
		public override IReportBundle CreateClause(){ 
			return new HeaderCell(this); 
		}
		public HeaderCell CreatePredicate(bool flag) { 
			return new HeaderCell(this){Flag=flag};
		}

		public HeaderCell CreatePredicate(bool flag, string alias){
			this.SetAlias(alias);
			return new HeaderCell(this){Flag=flag};
		}

		// Panel
		public override IStatement CreateBuilder(object argument) {
			return new BooleanChoiceControl();
		}

		/// <summary>
		/// Source is cast through object, so a Source of another type throws InvalidCastException
		/// here.
		/// </summary>
		public override void AddToTable(System.Collections.Hashtable clipboardData) {
			((LinkedColumnBinding)(object)Source).A().A(clipboardData);
		}
		
		// Serialisering
		protected ListCriterion(SerializationInfo info,StreamingContext context)
			: base(info,context) {
		}
	}
	#endregion
}

namespace App.Controls2
{
	#region IE

	// Selve kontroltypen
	[Serializable]
	public class NamedCriterion : QueryNode {
		// variabler der skal gemmes
		private string name;

		/// <summary>
		/// Saved together with name by GetObjectData.
		/// </summary>
		public string Label;

		public NamedCriterion(SchemaTree tree, string name, string label) : base(tree)
		{
			this.name=name;
			Label=label;
		}

		public override string GetName() {
			return name;
		}
		
		/// <summary>
		/// The clause always starts with Flag set to true.
		/// </summary>
		public override IReportBundle CreateClause(){ return new ValueCell(this){Flag=true}; }
		
		#region Panel
		public override IStatement CreateBuilder(object argument) {
			return new BooleanChoiceControl();
		}
		
		/// <summary>
		/// Adds nothing to the clipboard table.
		/// </summary>
		public override void AddToTable(System.Collections.Hashtable clipboardData) {
		}
		#endregion
			
		#region Serialisering
		/// <summary>
		/// name and Label go under two StringTable keys after the base data; the protected
		/// constructor reads the same keys, so both places must change together.
		/// </summary>
		public override void GetObjectData(System.Runtime.Serialization.SerializationInfo info,System.Runtime.Serialization.StreamingContext content) {
			base.GetObjectData(info,content);
			info.AddValue(StringTable.dem(),name);
			info.AddValue(StringTable.deN(),Label);
		}
		
		protected NamedCriterion(SerializationInfo info, StreamingContext context) : base (info,context) {
			name=info.GetString(StringTable.dem());
			Label=info.GetString(StringTable.deN());
		}
		#endregion
	}
	#endregion
}

namespace App.Criteria
{
	#region IE - ExpressionNode

	/// <summary>
	/// Expression over a QueryNode, with Flag as the boolean value it stands for. RenderSection,
	/// LoadRows and LoadMap only act when the node is a ColumnBase; for any other node they add
	/// nothing.
	/// </summary>
	[Serializable]
	public class ExpressionNode : ExpressionBase {
		protected QueryNode node;

		public override QueryNode GetSection() {
			return node;
		}

		// variabler der skal gemmes
		public bool Flag;
		
		#region interface
		public ExpressionNode(QueryNode node, bool enabled) { 
			this.node=node;
			SetEnabled(enabled);
		}

		/// <summary>
		/// Writes one of two StringTable strings chosen by Flag; the node is not used.
		/// </summary>
		public override void Render(StringBuilder sb) { 
			if (Flag) {
				sb.Append(StringTable.BTk());
				return;
			}
			sb.Append(StringTable.BTL());
		}

		/// <summary>
		/// Take a column whose FullName is X and an index of 3: the text ends in X3, the same name
		/// LoadRows gives the SqlParameter. The index must therefore match between these calls;
		/// context is not used.
		/// </summary>
		public override void RenderSection(int index, StringBuilder sb, App.Core2.u context, int lineID) {
			if (node is ColumnBase) {
				ColumnBase column = (ColumnBase) this.node;
				sb.Append(column.IndexedName(lineID)).Append(StringTable.BJ()).Append(column.ShortName());
				sb.Append(StringTable.aUB()).Append(column.FullName()).Append(index);
			}
		}
		
		public override void LoadRows(int index,ArrayList rows) {
			if (node is ColumnBase){
				ColumnBase column= (ColumnBase)node;
				// The parameter value is the Flag boolean itself.
				rows.Add(new SqlParameter(column.FullName()+index.ToString(),Flag)); 
			}
		}
		public override void LoadMap(int index, System.Collections.Hashtable map) {
			if (node is ColumnBase){
				ColumnBase column= (ColumnBase)node;
				// Hashtable.Add throws ArgumentException if the same column and index are added
				// twice.
				map.Add(column.FullName()+index.ToString(),Flag); 
			}
		}
		
		/// <summary>
		/// The copy shares the same node reference and takes over the enabled state and Flag.
		/// </summary>
		public override object Clone() { 
			return new ExpressionNode(node,IsEnabled()){Flag=Flag}; 
		}

		#endregion 

		#region Serialisering
		/// <summary>
		/// Subclass constructors read node and Flag back under these same two keys.
		/// </summary>
		public override void GetObjectData(SerializationInfo info,StreamingContext context) {
			base.GetObjectData(info,context);
			info.AddValue(StringTable.EPb(),node);
			info.AddValue(StringTable.EYr(),Flag);
		}
		
		protected ExpressionNode(SerializationInfo info,StreamingContext context): base(info,context) {
			node=(QueryNode) info.GetValue(StringTable.EPb(),typeof(QueryNode));
			Flag=info.GetBoolean(StringTable.EYr());
		}
		#endregion 
	}
	#endregion
}

namespace App.Rendering
{
	#region IE - EqualsExpression
	/// <summary>
	/// Casts node to ColumnBase without a type test, unlike the base, so it is only built from
	/// columns.
	/// </summary>
	[Serializable]
	public class EqualsExpression : ExpressionNode {
		public EqualsExpression(ColumnBase column):base(column,true) {	
		}
		public EqualsExpression(ColumnBase column,bool enabled):base(column,enabled) {	
		}

		/// <summary>
		/// Wraps the column comparison between the Eza and EzB pieces and then appends the
		/// FullName-plus-index parameter name.
		/// </summary>
		public override void RenderSection(int index, StringBuilder sb, App.Core2.u context, int lineID){
			ColumnBase column = (ColumnBase) this.node;
			sb.Append(StringTable.Eza());
			sb.Append(column.IndexedName(lineID)).Append(StringTable.BJ()).Append(column.ShortName());
			sb.Append(StringTable.EzB());
			sb.Append(StringTable.aUB()).Append(column.FullName()).Append(index);
		}
		/// <summary>
		/// Clone keeps the concrete type, so a copy renders the same way.
		/// </summary>
		public override object Clone() { return new EqualsExpression((ColumnBase) node,IsEnabled()){Flag=Flag}; }

		protected EqualsExpression(SerializationInfo info, StreamingContext context) : base (info,context) {
			// Reads the same two keys that the base constructor has already read, this time asking
			// for a ColumnBase.
			node=(QueryNode) info.GetValue(StringTable.EPb(),typeof(ColumnBase));
			Flag=info.GetBoolean(StringTable.EYr());
		}
	}
	#endregion

	#region IE - BetweenExpression

	[Serializable]
	public class BetweenExpression : ExpressionNode {
		public BetweenExpression(ColumnBase column):base(column,true) {	
		}
		
		public BetweenExpression(ColumnBase column,bool enabled):base(column,enabled) {	
		}

		/// <summary>
		/// Uses OwnerName instead of IndexedName, so lineID has no effect on this text.
		/// </summary>
		public override void RenderSection(int index, StringBuilder sb, App.Core2.u context, int lineID){
			ColumnBase column = (ColumnBase) this.node;
			sb.Append(StringTable.nx()).Append(column.OwnerName()).Append(StringTable.BJ()).Append(column.ShortName()).Append(StringTable.Ezb());
			sb.Append(StringTable.EzC());
			sb.Append(StringTable.aUB());
			sb.Append(column.FullName()).Append(index);
		}
		public override object Clone() { return new BetweenExpression((ColumnBase) node,IsEnabled()){Flag=Flag}; }
		
		#region Serialisering
		/// <summary>
		/// Adds nothing beyond the base data; ExpressionNode saves node and Flag.
		/// </summary>
		public override void GetObjectData(SerializationInfo info,StreamingContext context) {
			base.GetObjectData(info,context);
		}
		protected BetweenExpression(SerializationInfo info,StreamingContext context) : base (info,context) {
		}
		#endregion
	}
	#endregion

	#region IE - LikeExpression

	[Serializable]
	public class LikeExpression : ExpressionNode {

		public LikeExpression(ColumnBase column):base(column,true) {	
		}
		
		public LikeExpression(ColumnBase column,bool enabled):base(column,enabled) {	
		}

		/// <summary>
		/// Same shape as BetweenExpression, but adds the Ezc and aB pieces before the parameter
		/// name.
		/// </summary>
		public override void RenderSection(int index, StringBuilder sb, App.Core2.u context, int lineID){
			ColumnBase column = (ColumnBase) this.node;

			sb.Append(StringTable.nx());
			sb.Append(column.OwnerName()).Append(StringTable.BJ()).Append(column.ShortName());
			sb.Append(StringTable.Ezc());
			sb.Append(StringTable.aB());
			sb.Append(StringTable.aUB());
			sb.Append(column.FullName()).Append(index);
		}
		public override object Clone() { return new LikeExpression((ColumnBase) node,IsEnabled()){Flag=Flag}; }
		
		#region Serialisering
		public override void GetObjectData(SerializationInfo info,StreamingContext context) {
			base.GetObjectData(info,context);
		}
		protected LikeExpression(SerializationInfo info,StreamingContext context) : base (info,context) {
		}
		#endregion
	}
	#endregion

	#region IE - FormatExpression

	[Serializable]
	public class FormatExpression : ExpressionNode {
		public FormatExpression(ColumnBase column):base(column,true) {	

		}
		
		public FormatExpression(ColumnBase column,bool enabled):base(column,enabled) {	

		}

		public override void RenderSection(int index, StringBuilder sb, App.Core2.u context, int lineID){
			ColumnBase column = (ColumnBase) this.node;
			// The StringTable format receives the owner name and the short name as its first two
			// arguments; FullName plus index is appended after it.
			string sz = string.Format(StringTable.EzD(),column.OwnerName(),column.ShortName());
			sb.Append(sz).Append(column.FullName()).Append(index);
		}

		public override object Clone() { return new FormatExpression((ColumnBase) node,IsEnabled()){Flag=Flag}; }

		protected FormatExpression(SerializationInfo info, StreamingContext context) : base (info,context) {
		}
	}
	#endregion
}
