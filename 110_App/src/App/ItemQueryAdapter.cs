/*
 * Sets up seven DataSync.AdapterBase subclasses whose constructors pass the connection to the base
 * class and then call a private InitializeCommands. That method maps the shared source table name
 * ui() to the adapter's own data set table name. It then builds commands whose text comes from
 * App.Resources.StringTable, and for some of them it attaches typed parameters through
 * DbAdapterHelper. Commands are stored in the inherited slots (SelectCommand, InsertCommand,
 * UpdateCommand, DeleteCommand, SecondaryCommand, WriteCommand) or in extra public members. No
 * command is executed here; callers run the configured instances. Warning 1591 is silenced for the
 * whole file and restored at its end.
 */
#pragma warning disable 1591

namespace App
{
	namespace Data
	{
        
        /// <summary>
        /// ComVisible(true) exposes the class to COM clients. Along with the inherited slots it
        /// carries six extra command fields. The inherited InsertCommand and UpdateCommand get full
        /// typed parameter lists, DeleteCommand gets one Guid, and the extra fields get no
        /// parameters from this class.
        /// </summary>
        [global::System.Runtime.InteropServices.ComVisible(true)]
		public class ItemAdapter
			: global::DataSync.AdapterBase {
			
			/// <summary>
			/// These are public, writable fields rather than properties. InitializeCommands fills
			/// each one once, but any caller can replace them afterwards, and nothing here attaches
			/// parameters to them.
			/// </summary>
			public global::System.Data.IDbCommand ListItemCommand;
			
			public global::System.Data.IDbCommand InsertItemCommand;
			
			public global::System.Data.IDbCommand UpdateItemCommand;
			
			public global::System.Data.IDbCommand DeleteItemCommand;
			
			public global::System.Data.IDbCommand SelectItemCommand;
			
			public global::System.Data.IDbCommand ItemCountCommand;
			
			/// <summary>
			/// The connection is passed by reference straight to the base constructor.
			/// InitializeCommands runs only after that constructor returns, because it reads the
			/// inherited DataAdapter and calls CreateCommand2.
			/// </summary>
			public ItemAdapter(ref global::System.Data.IDbConnection connection) : base(ref connection) {
				this.InitializeCommands();
			}
			
			/// <summary>
			/// Builds every command in a fixed sequence. Parameters are attached immediately after
			/// the command they belong to is created, so moving a CreateCommand2 call below its
			/// parameter calls would add those parameters to whichever command the slot held
			/// before.
			/// </summary>
			private void InitializeCommands() {
				// Registers a table mapping. The source name ui() is shared by every adapter in
				// this file, while the second name, asG() here, differs per adapter.
				this.DataAdapter.TableMappings.Add(global::App.Resources.StringTable.ui(), global::App.Resources.StringTable.asG());
				// The inherited select and secondary commands, like the extra fields filled next,
				// get command text only and no parameters.
				this.SelectCommand = this.CreateCommand2(global::App.Resources.StringTable.DMu());
				this.UpdateItemCommand = this.CreateCommand2(global::App.Resources.StringTable.DMV());
				this.SecondaryCommand = this.CreateCommand2(global::App.Resources.StringTable.DMv());
				this.ListItemCommand = this.CreateCommand2(global::App.Resources.StringTable.DMW());
				this.InsertItemCommand = this.CreateCommand2(global::App.Resources.StringTable.ao());
				this.DeleteItemCommand = this.CreateCommand2(global::App.Resources.StringTable.DMw());
				this.SelectItemCommand = this.CreateCommand2(global::App.Resources.StringTable.DMX());
				this.InsertCommand = this.CreateCommand2(global::App.Resources.StringTable.DMx());
				// The insert list opens with the box() Guid and then follows with eighteen more
				// parameters. The update list below repeats the same names and types but moves
				// box() to the end. If the command text binds parameters by position, each list
				// must stay in its own order.
				global::App.Data4.DbAdapterHelper.AddSizedParameter(this.InsertCommand, global::App.Resources.StringTable.box(), global::System.Data.DbType.Guid, 0, global::App.Resources.StringTable.box());
				// vy() is the only parameter in this list added with the fuller helper. It is an
				// Int32 input with precision 10, scale 0, and DataRowVersion.Current, and it
				// passes false in the flag slot.
				global::App.Data4.DbAdapterHelper.AddFullParameterNoValue(this.InsertCommand, global::App.Resources.StringTable.vy(), global::System.Data.DbType.Int32, 0, global::System.Data.ParameterDirection.Input, false, ((byte)(10)), ((byte)(0)), global::App.Resources.StringTable.vy(), global::System.Data.DataRowVersion.Current);
				// Size follows type throughout these lists: most strings get 255, booleans get 1,
				// and Int32 and Guid values get 0. The name string is also repeated as the last
				// argument.
				global::App.Data4.DbAdapterHelper.AddSizedParameter(this.InsertCommand, global::App.Resources.StringTable.Ks(), global::System.Data.DbType.String, 255, global::App.Resources.StringTable.Ks());
				global::App.Data4.DbAdapterHelper.AddSizedParameter(this.InsertCommand, global::App.Resources.StringTable.DMY(), global::System.Data.DbType.String, 255, global::App.Resources.StringTable.DMY());
				global::App.Data4.DbAdapterHelper.AddSizedParameter(this.InsertCommand, global::App.Resources.StringTable.DMy(), global::System.Data.DbType.Boolean, 1, global::App.Resources.StringTable.DMy());
				global::App.Data4.DbAdapterHelper.AddSizedParameter(this.InsertCommand, global::App.Resources.StringTable.DMZ(), global::System.Data.DbType.Boolean, 1, global::App.Resources.StringTable.DMZ());
				global::App.Data4.DbAdapterHelper.AddSizedParameter(this.InsertCommand, global::App.Resources.StringTable.CachedString16563(), global::System.Data.DbType.Int32, 0, global::App.Resources.StringTable.CachedString16563());
				global::App.Data4.DbAdapterHelper.AddSizedParameter(this.InsertCommand, global::App.Resources.StringTable.DMz(), global::System.Data.DbType.Guid, 0, global::App.Resources.StringTable.DMz());
				global::App.Data4.DbAdapterHelper.AddSizedParameter(this.InsertCommand, global::App.Resources.StringTable.DmA(), global::System.Data.DbType.Guid, 0, global::App.Resources.StringTable.DmA());
				global::App.Data4.DbAdapterHelper.AddSizedParameter(this.InsertCommand, global::App.Resources.StringTable.PL(), global::System.Data.DbType.Boolean, 1, global::App.Resources.StringTable.PL());
				global::App.Data4.DbAdapterHelper.AddSizedParameter(this.InsertCommand, global::App.Resources.StringTable.Dma(), global::System.Data.DbType.String, 255, global::App.Resources.StringTable.Dma());
				global::App.Data4.DbAdapterHelper.AddSizedParameter(this.InsertCommand, global::App.Resources.StringTable.DmB(), global::System.Data.DbType.Boolean, 1, global::App.Resources.StringTable.DmB());
				global::App.Data4.DbAdapterHelper.AddSizedParameter(this.InsertCommand, global::App.Resources.StringTable.Dmb(), global::System.Data.DbType.Guid, 0, global::App.Resources.StringTable.Dmb());
				// vw(), Dmd() and DmE() are strings added with size 0. That sets them apart from
				// the 255 limit used on most strings and the 32 used for DmD().
				global::App.Data4.DbAdapterHelper.AddSizedParameter(this.InsertCommand, global::App.Resources.StringTable.vw(), global::System.Data.DbType.String, 0, global::App.Resources.StringTable.vw());
				global::App.Data4.DbAdapterHelper.AddSizedParameter(this.InsertCommand, global::App.Resources.StringTable.DmC(), global::System.Data.DbType.Boolean, 1, global::App.Resources.StringTable.DmC());
				global::App.Data4.DbAdapterHelper.AddSizedParameter(this.InsertCommand, global::App.Resources.StringTable.Dmc(), global::System.Data.DbType.Guid, 0, global::App.Resources.StringTable.Dmc());
				global::App.Data4.DbAdapterHelper.AddSizedParameter(this.InsertCommand, global::App.Resources.StringTable.DmD(), global::System.Data.DbType.String, 32, global::App.Resources.StringTable.DmD());
				global::App.Data4.DbAdapterHelper.AddSizedParameter(this.InsertCommand, global::App.Resources.StringTable.Dmd(), global::System.Data.DbType.String, 0, global::App.Resources.StringTable.Dmd());
				global::App.Data4.DbAdapterHelper.AddSizedParameter(this.InsertCommand, global::App.Resources.StringTable.DmE(), global::System.Data.DbType.String, 0, global::App.Resources.StringTable.DmE());
				// The update command gets the same parameters as the insert, in the same order
				// from vy() to DmE(), with box() appended last instead of first.
				this.UpdateCommand = this.CreateCommand2(global::App.Resources.StringTable.Dme());
				global::App.Data4.DbAdapterHelper.AddFullParameterNoValue(this.UpdateCommand, global::App.Resources.StringTable.vy(), global::System.Data.DbType.Int32, 0, global::System.Data.ParameterDirection.Input, false, ((byte)(10)), ((byte)(0)), global::App.Resources.StringTable.vy(), global::System.Data.DataRowVersion.Current);
				global::App.Data4.DbAdapterHelper.AddSizedParameter(this.UpdateCommand, global::App.Resources.StringTable.Ks(), global::System.Data.DbType.String, 255, global::App.Resources.StringTable.Ks());
				global::App.Data4.DbAdapterHelper.AddSizedParameter(this.UpdateCommand, global::App.Resources.StringTable.DMY(), global::System.Data.DbType.String, 255, global::App.Resources.StringTable.DMY());
				global::App.Data4.DbAdapterHelper.AddSizedParameter(this.UpdateCommand, global::App.Resources.StringTable.DMy(), global::System.Data.DbType.Boolean, 1, global::App.Resources.StringTable.DMy());
				global::App.Data4.DbAdapterHelper.AddSizedParameter(this.UpdateCommand, global::App.Resources.StringTable.DMZ(), global::System.Data.DbType.Boolean, 1, global::App.Resources.StringTable.DMZ());
				global::App.Data4.DbAdapterHelper.AddSizedParameter(this.UpdateCommand, global::App.Resources.StringTable.CachedString16563(), global::System.Data.DbType.Int32, 0, global::App.Resources.StringTable.CachedString16563());
				global::App.Data4.DbAdapterHelper.AddSizedParameter(this.UpdateCommand, global::App.Resources.StringTable.DMz(), global::System.Data.DbType.Guid, 0, global::App.Resources.StringTable.DMz());
				global::App.Data4.DbAdapterHelper.AddSizedParameter(this.UpdateCommand, global::App.Resources.StringTable.DmA(), global::System.Data.DbType.Guid, 0, global::App.Resources.StringTable.DmA());
				global::App.Data4.DbAdapterHelper.AddSizedParameter(this.UpdateCommand, global::App.Resources.StringTable.PL(), global::System.Data.DbType.Boolean, 1, global::App.Resources.StringTable.PL());
				global::App.Data4.DbAdapterHelper.AddSizedParameter(this.UpdateCommand, global::App.Resources.StringTable.Dma(), global::System.Data.DbType.String, 255, global::App.Resources.StringTable.Dma());
				global::App.Data4.DbAdapterHelper.AddSizedParameter(this.UpdateCommand, global::App.Resources.StringTable.DmB(), global::System.Data.DbType.Boolean, 1, global::App.Resources.StringTable.DmB());
				global::App.Data4.DbAdapterHelper.AddSizedParameter(this.UpdateCommand, global::App.Resources.StringTable.Dmb(), global::System.Data.DbType.Guid, 0, global::App.Resources.StringTable.Dmb());
				global::App.Data4.DbAdapterHelper.AddSizedParameter(this.UpdateCommand, global::App.Resources.StringTable.vw(), global::System.Data.DbType.String, 0, global::App.Resources.StringTable.vw());
				global::App.Data4.DbAdapterHelper.AddSizedParameter(this.UpdateCommand, global::App.Resources.StringTable.DmC(), global::System.Data.DbType.Boolean, 1, global::App.Resources.StringTable.DmC());
				global::App.Data4.DbAdapterHelper.AddSizedParameter(this.UpdateCommand, global::App.Resources.StringTable.Dmc(), global::System.Data.DbType.Guid, 0, global::App.Resources.StringTable.Dmc());
				global::App.Data4.DbAdapterHelper.AddSizedParameter(this.UpdateCommand, global::App.Resources.StringTable.DmD(), global::System.Data.DbType.String, 32, global::App.Resources.StringTable.DmD());
				global::App.Data4.DbAdapterHelper.AddSizedParameter(this.UpdateCommand, global::App.Resources.StringTable.Dmd(), global::System.Data.DbType.String, 0, global::App.Resources.StringTable.Dmd());
				global::App.Data4.DbAdapterHelper.AddSizedParameter(this.UpdateCommand, global::App.Resources.StringTable.DmE(), global::System.Data.DbType.String, 0, global::App.Resources.StringTable.DmE());
				// box() comes last in this list, after the columns it is paired with, which
				// differs from its first position in the insert list.
				global::App.Data4.DbAdapterHelper.AddSizedParameter(this.UpdateCommand, global::App.Resources.StringTable.box(), global::System.Data.DbType.Guid, 0, global::App.Resources.StringTable.box());
				// ItemCountCommand is created here, between the update and delete setup, and gets
				// no parameters.
				this.ItemCountCommand = this.CreateCommand2(global::App.Resources.StringTable.DmF());
				// The delete command takes a single Guid parameter, box(). This is the same name
				// that leads the insert list and closes the update list.
				this.DeleteCommand = this.CreateCommand2(global::App.Resources.StringTable.Dmf());
				global::App.Data4.DbAdapterHelper.AddSizedParameter(this.DeleteCommand, global::App.Resources.StringTable.box(), global::System.Data.DbType.Guid, 0, global::App.Resources.StringTable.box());
				// WriteCommand is filled last and gets text only.
				this.WriteCommand = this.CreateCommand2(global::App.Resources.StringTable.DmG());
			}
		}
		
		
		/// <summary>
		/// A ComVisible adapter with no extra members. It fills six inherited command slots with
		/// text from the string table and attaches no parameters.
		/// </summary>
		[global::System.Runtime.InteropServices.ComVisible(true)]
		public class ItemLookupAdapter
			: global::DataSync.AdapterBase {
			
			/// <summary>
			/// The connection reference goes to the base constructor before any command is built.
			/// </summary>
			public ItemLookupAdapter(ref global::System.Data.IDbConnection connection) : base(ref connection) {
				this.InitializeCommands();
			}
			
			/// <summary>
			/// Each command comes from CreateCommand2 with a string-table text. The table mapping
			/// uses ash() as the data set name.
			/// </summary>
			private void InitializeCommands() {
				this.DataAdapter.TableMappings.Add(global::App.Resources.StringTable.ui(), global::App.Resources.StringTable.ash());
				this.SelectCommand = this.CreateCommand2(global::App.Resources.StringTable.Dmg());
				this.SecondaryCommand = this.CreateCommand2(global::App.Resources.StringTable.DmH());
				this.InsertCommand = this.CreateCommand2(global::App.Resources.StringTable.Dmh());
				this.UpdateCommand = this.CreateCommand2(global::App.Resources.StringTable.DmI());
				this.DeleteCommand = this.CreateCommand2(global::App.Resources.StringTable.Dmi());
				this.WriteCommand = this.CreateCommand2(global::App.Resources.StringTable.DmJ());
			}
		}
		
		
		/// <summary>
		/// A ComVisible adapter that adds eight public command fields. Five of its command texts
		/// are assembled from shared fragments held in private fields, so they share a common
		/// prefix.
		/// </summary>
		[global::System.Runtime.InteropServices.ComVisible(true)]
		public class GroupAdapter
			: global::DataSync.AdapterBase {
			
			/// <summary>
			/// These are public, writable fields filled once by InitializeCommands. None of them
			/// gets parameters from this class.
			/// </summary>
			public global::System.Data.IDbCommand SelectGroupCommand;
			
			public global::System.Data.IDbCommand InsertGroupCommand;
			
			public global::System.Data.IDbCommand UpdateGroupCommand;
			
			public global::System.Data.IDbCommand SelectAllGroupsCommand;
			
			public global::System.Data.IDbCommand DeleteGroupCommand;
			
			public global::System.Data.IDbCommand SelectChildrenCommand;
			
			public global::System.Data.IDbCommand SelectParentCommand;
			
			public global::System.Data.IDbCommand SelectTreeCommand;
			
			/// <summary>
			/// selectText is the leading fragment that every composed command starts with.
			/// </summary>
			private string selectText;
			
			/// <summary>
			/// fromText is the fragment that follows selectText. On its own it is used only by
			/// SecondaryCommand.
			/// </summary>
			private string fromText;
			
			/// <summary>
			/// filteredFromText is fromText with Dmk() appended. It is used by the composed
			/// commands other than SecondaryCommand.
			/// </summary>
			private string filteredFromText;
			
			/// <summary>
			/// The base constructor receives the connection reference, and then the fragments and
			/// commands are set up.
			/// </summary>
			public GroupAdapter(ref global::System.Data.IDbConnection connection) : base(ref connection) {
				this.InitializeCommands();
			}
			
			/// <summary>
			/// Fragment assignment must come first. filteredFromText reads fromText, and the
			/// composed commands read both fields, so reordering these lines would concatenate
			/// null, which C# treats as an empty string.
			/// </summary>
			private void InitializeCommands() {
				this.selectText = global::App.Resources.StringTable.Dmj();
				this.fromText = global::App.Resources.StringTable.DmK();
				// For example, with fragments S, F and K, fromText is F and filteredFromText is
				// FK.
				this.filteredFromText = (this.fromText + global::App.Resources.StringTable.Dmk());
				this.DataAdapter.TableMappings.Add(global::App.Resources.StringTable.ui(), global::App.Resources.StringTable.asJ());
				// The text is built as selectText + filteredFromText + a per-command suffix. With
				// fragments S, F, K and suffix L, the command text is SFKL.
				this.SelectCommand = this.CreateCommand2(((this.selectText + this.filteredFromText) 
							+ global::App.Resources.StringTable.DmL()));
				// SelectGroupCommand, InsertGroupCommand, UpdateGroupCommand and
				// SelectChildrenCommand follow the same pattern as the line above and differ only
				// in their suffix.
				this.SelectGroupCommand = this.CreateCommand2(((this.selectText + this.filteredFromText) 
							+ global::App.Resources.StringTable.Dml()));
				this.InsertGroupCommand = this.CreateCommand2(((this.selectText + this.filteredFromText) 
							+ global::App.Resources.StringTable.DmM()));
				this.UpdateGroupCommand = this.CreateCommand2(((this.selectText + this.filteredFromText) 
							+ global::App.Resources.StringTable.Dmm()));
				// SecondaryCommand uses the unfiltered form selectText + fromText and has no
				// suffix. With the example fragments S and F it would read SF.
				this.SecondaryCommand = this.CreateCommand2((this.selectText + this.fromText));
				// SelectAllGroupsCommand, SelectTreeCommand and DeleteGroupCommand take their full
				// text directly from the string table and do not use the shared fragments.
				this.SelectAllGroupsCommand = this.CreateCommand2(global::App.Resources.StringTable.DmN());
				this.SelectTreeCommand = this.CreateCommand2(global::App.Resources.StringTable.Dmn());
				this.DeleteGroupCommand = this.CreateCommand2(global::App.Resources.StringTable.DmO());
				this.SelectChildrenCommand = this.CreateCommand2(((this.selectText + this.filteredFromText) 
							+ global::App.Resources.StringTable.Dmo()));
				// The inherited insert, delete and write commands, like SelectParentCommand, use
				// standalone texts and carry no parameters.
				this.InsertCommand = this.CreateCommand2(global::App.Resources.StringTable.DmP());
				this.DeleteCommand = this.CreateCommand2(global::App.Resources.StringTable.Dmp());
				this.SelectParentCommand = this.CreateCommand2(global::App.Resources.StringTable.DmQ());
				this.WriteCommand = this.CreateCommand2(global::App.Resources.StringTable.Dmq());
			}
		}
		
		
		/// <summary>
		/// A ComVisible adapter with two extra command fields. Its inherited InsertCommand and
		/// UpdateCommand each get the same six typed parameters, but in different orders.
		/// </summary>
		[global::System.Runtime.InteropServices.ComVisible(true)]
		public class ActivityAdapter
			: global::DataSync.AdapterBase {
			
			/// <summary>
			/// These two public fields hold commands with text only.
			/// </summary>
			public global::System.Data.IDbCommand SelectActivityCommand;
			
			public global::System.Data.IDbCommand InsertActivityCommand;
			
			/// <summary>
			/// The connection reference is passed to the base constructor, and then
			/// InitializeCommands runs.
			/// </summary>
			public ActivityAdapter(ref global::System.Data.IDbConnection connection) : base(ref connection) {
				this.InitializeCommands();
			}
			
			/// <summary>
			/// The table mapping uses ask(). The select, secondary and two extra commands get text
			/// without parameters.
			/// </summary>
			private void InitializeCommands() {
				this.DataAdapter.TableMappings.Add(global::App.Resources.StringTable.ui(), global::App.Resources.StringTable.ask());
				this.SelectCommand = this.CreateCommand2(global::App.Resources.StringTable.DmR());
				this.SecondaryCommand = this.CreateCommand2(global::App.Resources.StringTable.Dmr());
				this.SelectActivityCommand = this.CreateCommand2(global::App.Resources.StringTable.DmS());
				this.InsertActivityCommand = this.CreateCommand2(global::App.Resources.StringTable.Dms());
				// Insert parameter order is czc(), box(), Dmt(), CachedString747(), bvC(), DmU().
				// All are Guid with size 0 except Dmt(), a DateTime, and DmU(), a string of size
				// 0.
				this.InsertCommand = this.CreateCommand2(global::App.Resources.StringTable.DmT());
				global::App.Data4.DbAdapterHelper.AddSizedParameter(this.InsertCommand, global::App.Resources.StringTable.czc(), global::System.Data.DbType.Guid, 0, global::App.Resources.StringTable.czc());
				global::App.Data4.DbAdapterHelper.AddSizedParameter(this.InsertCommand, global::App.Resources.StringTable.box(), global::System.Data.DbType.Guid, 0, global::App.Resources.StringTable.box());
				global::App.Data4.DbAdapterHelper.AddSizedParameter(this.InsertCommand, global::App.Resources.StringTable.Dmt(), global::System.Data.DbType.DateTime, 0, global::App.Resources.StringTable.Dmt());
				global::App.Data4.DbAdapterHelper.AddSizedParameter(this.InsertCommand, global::App.Resources.StringTable.CachedString747(), global::System.Data.DbType.Guid, 0, global::App.Resources.StringTable.CachedString747());
				global::App.Data4.DbAdapterHelper.AddSizedParameter(this.InsertCommand, global::App.Resources.StringTable.bvC(), global::System.Data.DbType.Guid, 0, global::App.Resources.StringTable.bvC());
				global::App.Data4.DbAdapterHelper.AddSizedParameter(this.InsertCommand, global::App.Resources.StringTable.DmU(), global::System.Data.DbType.String, 0, global::App.Resources.StringTable.DmU());
				// The update command reuses the insert's six parameters but moves Dmt() and DmU()
				// to the front, followed by the four Guids. Keep this order matched to the update
				// text.
				this.UpdateCommand = this.CreateCommand2(global::App.Resources.StringTable.Dmu());
				global::App.Data4.DbAdapterHelper.AddSizedParameter(this.UpdateCommand, global::App.Resources.StringTable.Dmt(), global::System.Data.DbType.DateTime, 0, global::App.Resources.StringTable.Dmt());
				global::App.Data4.DbAdapterHelper.AddSizedParameter(this.UpdateCommand, global::App.Resources.StringTable.DmU(), global::System.Data.DbType.String, 0, global::App.Resources.StringTable.DmU());
				global::App.Data4.DbAdapterHelper.AddSizedParameter(this.UpdateCommand, global::App.Resources.StringTable.czc(), global::System.Data.DbType.Guid, 0, global::App.Resources.StringTable.czc());
				global::App.Data4.DbAdapterHelper.AddSizedParameter(this.UpdateCommand, global::App.Resources.StringTable.box(), global::System.Data.DbType.Guid, 0, global::App.Resources.StringTable.box());
				global::App.Data4.DbAdapterHelper.AddSizedParameter(this.UpdateCommand, global::App.Resources.StringTable.CachedString747(), global::System.Data.DbType.Guid, 0, global::App.Resources.StringTable.CachedString747());
				global::App.Data4.DbAdapterHelper.AddSizedParameter(this.UpdateCommand, global::App.Resources.StringTable.bvC(), global::System.Data.DbType.Guid, 0, global::App.Resources.StringTable.bvC());
			}
		}
		
		
		/// <summary>
		/// A ComVisible adapter whose insert and update commands each carry two parameters: a Guid
		/// and a Binary value.
		/// </summary>
		[global::System.Runtime.InteropServices.ComVisible(true)]
		public class BinaryAdapter
			: global::DataSync.AdapterBase {
			
			public BinaryAdapter(ref global::System.Data.IDbConnection connection) : base(ref connection) {
				this.InitializeCommands();
			}
			
			/// <summary>
			/// DebuggerStepThrough makes the debugger step over this method instead of into it.
			/// Breakpoints set inside it may not be hit.
			/// </summary>
			[global::System.Diagnostics.DebuggerStepThrough()]
			private void InitializeCommands() {
				// The table mapping uses asM(). The secondary command is created before the select
				// command here, and neither has parameters.
				this.DataAdapter.TableMappings.Add(global::App.Resources.StringTable.ui(), global::App.Resources.StringTable.asM());
				this.SecondaryCommand = this.CreateCommand2(global::App.Resources.StringTable.DmV());
				this.SelectCommand = this.CreateCommand2(global::App.Resources.StringTable.Dmv());
				this.InsertCommand = this.CreateCommand2(global::App.Resources.StringTable.DmW());
				// In these two calls the parameter name and the last string argument differ: aKp()
				// with Dmw(), and DmX() with Dmx(). In every other call in this file the two
				// arguments match. The Guid is given size 8 here, while Guids elsewhere use 0.
				global::App.Data4.DbAdapterHelper.AddSizedParameter(this.InsertCommand, global::App.Resources.StringTable.aKp(), global::System.Data.DbType.Guid, 8, global::App.Resources.StringTable.Dmw());
				// The Binary parameter uses size 0, the same as the other unbounded values in this
				// file.
				global::App.Data4.DbAdapterHelper.AddSizedParameter(this.InsertCommand, global::App.Resources.StringTable.DmX(), global::System.Data.DbType.Binary, 0, global::App.Resources.StringTable.Dmx());
				this.UpdateCommand = this.CreateCommand2(global::App.Resources.StringTable.DmY());
				// The update command holds the same two parameters as the insert, but in reverse
				// order, Binary first.
				global::App.Data4.DbAdapterHelper.AddSizedParameter(this.UpdateCommand, global::App.Resources.StringTable.DmX(), global::System.Data.DbType.Binary, 0, global::App.Resources.StringTable.Dmx());
				global::App.Data4.DbAdapterHelper.AddSizedParameter(this.UpdateCommand, global::App.Resources.StringTable.aKp(), global::System.Data.DbType.Guid, 8, global::App.Resources.StringTable.Dmw());
				// The delete command gets text only.
				this.DeleteCommand = this.CreateCommand2(global::App.Resources.StringTable.Dmy());
			}
		}
		
		
		/// <summary>
		/// A ComVisible adapter that fills five inherited command slots with text-only commands and
		/// has no extra members.
		/// </summary>
		[global::System.Runtime.InteropServices.ComVisible(true)]
		public class RelationAdapter
			: global::DataSync.AdapterBase {

			/// <summary>
			/// The connection reference goes to the base constructor, and then the commands are
			/// created.
			/// </summary>
			public RelationAdapter(ref global::System.Data.IDbConnection connection) : base(ref connection) {
				this.InitializeCommands();
			}

			/// <summary>
			/// The table mapping uses asQ(). No WriteCommand is set here, unlike in most of the
			/// other adapters.
			/// </summary>
			private void InitializeCommands() {
				this.DataAdapter.TableMappings.Add(global::App.Resources.StringTable.ui(), global::App.Resources.StringTable.asQ());
				this.SecondaryCommand = this.CreateCommand2(global::App.Resources.StringTable.DmZ());
				this.SelectCommand = this.CreateCommand2(global::App.Resources.StringTable.Dmz());
				this.InsertCommand = this.CreateCommand2(global::App.Resources.StringTable.DNA());
				this.UpdateCommand = this.CreateCommand2(global::App.Resources.StringTable.DNa());
				this.DeleteCommand = this.CreateCommand2(global::App.Resources.StringTable.DNB());
			}
		}
		
		
		/// <summary>
		/// A ComVisible adapter that hides the inherited SelectCommand, InsertCommand,
		/// UpdateCommand and DeleteCommand with its own properties. It therefore holds two separate
		/// sets of those four commands: one on the base and one in the private fields below. It
		/// also adds ten more query commands.
		/// </summary>
		[global::System.Runtime.InteropServices.ComVisible(true)]
		public class ItemQueryAdapter
			: global::DataSync.AdapterBase {
			
			/// <summary>
			/// selectCommand, insertCommand, updateCommand and deleteCommand back the hiding
			/// properties. They are separate from whatever the base class stores for its members
			/// with the same names.
			/// </summary>
			private global::System.Data.IDbCommand selectCommand;
			
			private global::System.Data.IDbCommand insertCommand;
			
			private global::System.Data.IDbCommand updateCommand;
			
			private global::System.Data.IDbCommand deleteCommand;
			
			/// <summary>
			/// These ten fields back the virtual properties that follow. Each is assigned once in
			/// InitializeCommands.
			/// </summary>
			private global::System.Data.IDbCommand itemSumCommand3;
			
			private global::System.Data.IDbCommand itemSumCommand4;
			
			private global::System.Data.IDbCommand allItemsSumBalanceCommand;
			
			private global::System.Data.IDbCommand allItemsSumPermanentCommand;
			
			private global::System.Data.IDbCommand allItemsSumEstimationCommand;
			
			private global::System.Data.IDbCommand allItemsSumSoldCommand;
			
			private global::System.Data.IDbCommand allItemsSumItSumCommand;
			
			private global::System.Data.IDbCommand itemGroupTypeCommand;
			
			private global::System.Data.IDbCommand itemGroupExcludeIdCommand;
			
			private global::System.Data.IDbCommand allGroupAndSubgroupByIdCommand;
			
			/// <summary>
			/// The new modifier hides the inherited member. A read through an ItemQueryAdapter
			/// reference returns the private field, while a read through an AdapterBase reference
			/// reaches the base member instead. virtual starts a fresh slot that subclasses can
			/// override.
			/// </summary>
			public new virtual global::System.Data.IDbCommand SelectCommand {
				get {
					return this.selectCommand;
				}
				// Synchronized makes an instance setter take a lock on the adapter object, so
				// concurrent sets are serialized. The getter takes no lock.
				[global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
				set {
					this.selectCommand = value;
				}
			}
			
			/// <summary>
			/// InsertCommand hides the base member in the same way as SelectCommand. Here it holds
			/// command6, while the base holds command3.
			/// </summary>
			public new virtual global::System.Data.IDbCommand InsertCommand {
				get {
					return this.insertCommand;
				}
				[global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
				set {
					this.insertCommand = value;
				}
			}
			
			/// <summary>
			/// UpdateCommand hides the base member. It holds command7, while the base holds
			/// command4.
			/// </summary>
			public new virtual global::System.Data.IDbCommand UpdateCommand {
				get {
					return this.updateCommand;
				}
				[global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
				set {
					this.updateCommand = value;
				}
			}
			
			/// <summary>
			/// DeleteCommand hides the base member. It holds command8, while the base holds
			/// command5.
			/// </summary>
			public new virtual global::System.Data.IDbCommand DeleteCommand {
				get {
					return this.deleteCommand;
				}
				[global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
				set {
					this.deleteCommand = value;
				}
			}
			
			/// <summary>
			/// From here on the properties are new members rather than hiding ones. They follow the
			/// same pattern: a plain getter and a Synchronized setter.
			/// </summary>
			public virtual global::System.Data.IDbCommand ItemSumCommand3 {
				get {
					return this.itemSumCommand3;
				}
				[global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
				set {
					this.itemSumCommand3 = value;
				}
			}
			
			public virtual global::System.Data.IDbCommand ItemSumCommand4 {
				get {
					return this.itemSumCommand4;
				}
				[global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
				set {
					this.itemSumCommand4 = value;
				}
			}
			
			public virtual global::System.Data.IDbCommand AllItemsSumBalanceCommand {
				get {
					return this.allItemsSumBalanceCommand;
				}
				[global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
				set {
					this.allItemsSumBalanceCommand = value;
				}
			}
			
			public virtual global::System.Data.IDbCommand AllItemsSumPermanentCommand {
				get {
					return this.allItemsSumPermanentCommand;
				}
				[global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
				set {
					this.allItemsSumPermanentCommand = value;
				}
			}
			
			public virtual global::System.Data.IDbCommand AllItemsSumEstimationCommand {
				get {
					return this.allItemsSumEstimationCommand;
				}
				[global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
				set {
					this.allItemsSumEstimationCommand = value;
				}
			}
			
			public virtual global::System.Data.IDbCommand AllItemsSumSoldCommand {
				get {
					return this.allItemsSumSoldCommand;
				}
				[global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
				set {
					this.allItemsSumSoldCommand = value;
				}
			}
			
			public virtual global::System.Data.IDbCommand AllItemsSumItSumCommand {
				get {
					return this.allItemsSumItSumCommand;
				}
				[global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
				set {
					this.allItemsSumItSumCommand = value;
				}
			}
			
			public virtual global::System.Data.IDbCommand ItemGroupTypeCommand {
				get {
					return this.itemGroupTypeCommand;
				}
				[global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
				set {
					this.itemGroupTypeCommand = value;
				}
			}
			
			public virtual global::System.Data.IDbCommand ItemGroupExcludeIdCommand {
				get {
					return this.itemGroupExcludeIdCommand;
				}
				[global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
				set {
					this.itemGroupExcludeIdCommand = value;
				}
			}
			
			public virtual global::System.Data.IDbCommand AllGroupAndSubgroupByIdCommand {
				get {
					return this.allGroupAndSubgroupByIdCommand;
				}
				[global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
				set {
					this.allGroupAndSubgroupByIdCommand = value;
				}
			}
			
			/// <summary>
			/// The base constructor receives the connection reference first, because
			/// InitializeCommands uses this.Connection to create every command.
			/// </summary>
			public ItemQueryAdapter(ref global::System.Data.IDbConnection connection) : base(ref connection) {
				this.InitializeCommands();
			}
			
			/// <summary>
			/// The debugger steps over this initializer, so breakpoints inside it may not be hit
			/// while stepping.
			/// </summary>
			[global::System.Diagnostics.DebuggerStepThrough()]
			private void InitializeCommands() {
				this.DataAdapter.TableMappings.Add(global::App.Resources.StringTable.ui(), global::App.Resources.StringTable.ti());
				// Commands here come from Connection.CreateCommand with their text set afterwards,
				// rather than through CreateCommand2 as in the other adapters.
				global::System.Data.IDbCommand command = this.Connection.CreateCommand();
				command.CommandText = global::App.Resources.StringTable.DNb();
				this.SecondaryCommand = command;
				// command1 receives two parameters: a CachedString747() Guid and a Ks() string of
				// size 255.
				global::System.Data.IDbCommand command1 = this.Connection.CreateCommand();
				command1.CommandText = global::App.Resources.StringTable.DNC();
				global::App.Data4.DbAdapterHelper.AddSizedParameter(command1, global::App.Resources.StringTable.CachedString747(), global::System.Data.DbType.Guid, 0, global::App.Resources.StringTable.CachedString747());
				global::App.Data4.DbAdapterHelper.AddSizedParameter(command1, global::App.Resources.StringTable.Ks(), global::System.Data.DbType.String, 255, global::App.Resources.StringTable.Ks());
				// this.SelectCommand resolves to the hiding property, so command1 goes into the
				// private field and the base member is left untouched.
				this.SelectCommand = command1;
				global::System.Data.IDbCommand command2 = this.Connection.CreateCommand();
				command2.CommandText = global::App.Resources.StringTable.DNc();
				// The base member gets a different command, command2, with no parameters. Base and
				// derived SelectCommand therefore return different objects.
				base.SelectCommand = command2;
				global::System.Data.IDbCommand command3 = this.Connection.CreateCommand();
				command3.CommandText = global::App.Resources.StringTable.DND();
				// command3 receives ten parameters, starting with the BII() Guid and the Ks()
				// string.
				global::App.Data4.DbAdapterHelper.AddSizedParameter(command3, global::App.Resources.StringTable.BII(), global::System.Data.DbType.Guid, 0, global::App.Resources.StringTable.BII());
				global::App.Data4.DbAdapterHelper.AddSizedParameter(command3, global::App.Resources.StringTable.Ks(), global::System.Data.DbType.String, 255, global::App.Resources.StringTable.Ks());
				// Booleans in this adapter are given size 2, while the other adapters in this file
				// use 1.
				global::App.Data4.DbAdapterHelper.AddSizedParameter(command3, global::App.Resources.StringTable.DNd(), global::System.Data.DbType.Boolean, 2, global::App.Resources.StringTable.DNd());
				global::App.Data4.DbAdapterHelper.AddSizedParameter(command3, global::App.Resources.StringTable.DNE(), global::System.Data.DbType.Boolean, 2, global::App.Resources.StringTable.DNE());
				// DNe() is the only parameter in this file tied to DataRowVersion.Original; the
				// other fuller-helper calls use Current. It is otherwise configured like vy():
				// Int32, input, precision 10, scale 0.
				global::App.Data4.DbAdapterHelper.AddFullParameterNoValue(command3, global::App.Resources.StringTable.DNe(), global::System.Data.DbType.Int32, 0, global::System.Data.ParameterDirection.Input, false, ((byte)(10)), ((byte)(0)), global::App.Resources.StringTable.DNe(), global::System.Data.DataRowVersion.Original);
				global::App.Data4.DbAdapterHelper.AddSizedParameter(command3, global::App.Resources.StringTable.CachedString747(), global::System.Data.DbType.Guid, 0, global::App.Resources.StringTable.CachedString747());
				global::App.Data4.DbAdapterHelper.AddSizedParameter(command3, global::App.Resources.StringTable.tP(), global::System.Data.DbType.Guid, 0, global::App.Resources.StringTable.tP());
				global::App.Data4.DbAdapterHelper.AddSizedParameter(command3, global::App.Resources.StringTable.DNF(), global::System.Data.DbType.Int32, 0, global::App.Resources.StringTable.DNF());
				global::App.Data4.DbAdapterHelper.AddSizedParameter(command3, global::App.Resources.StringTable.DNf(), global::System.Data.DbType.Guid, 0, global::App.Resources.StringTable.DNf());
				global::App.Data4.DbAdapterHelper.AddSizedParameter(command3, global::App.Resources.StringTable.DNG(), global::System.Data.DbType.Boolean, 2, global::App.Resources.StringTable.DNG());
				// command3 becomes the base InsertCommand. The hiding InsertCommand is set
				// separately to command6 below.
				base.InsertCommand = command3;
				global::System.Data.IDbCommand command4 = this.Connection.CreateCommand();
				command4.CommandText = global::App.Resources.StringTable.DNg();
				// command4 receives four parameters: Ks(), DNF() and DNf(), which also appear in
				// command3, followed by BII() last.
				global::App.Data4.DbAdapterHelper.AddSizedParameter(command4, global::App.Resources.StringTable.Ks(), global::System.Data.DbType.String, 255, global::App.Resources.StringTable.Ks());
				global::App.Data4.DbAdapterHelper.AddSizedParameter(command4, global::App.Resources.StringTable.DNF(), global::System.Data.DbType.Int32, 0, global::App.Resources.StringTable.DNF());
				global::App.Data4.DbAdapterHelper.AddSizedParameter(command4, global::App.Resources.StringTable.DNf(), global::System.Data.DbType.Guid, 0, global::App.Resources.StringTable.DNf());
				global::App.Data4.DbAdapterHelper.AddSizedParameter(command4, global::App.Resources.StringTable.BII(), global::System.Data.DbType.Guid, 0, global::App.Resources.StringTable.BII());
				// The base UpdateCommand receives command4. The hiding property later receives
				// command7.
				base.UpdateCommand = command4;
				global::System.Data.IDbCommand command5 = this.Connection.CreateCommand();
				command5.CommandText = global::App.Resources.StringTable.DNH();
				// The base DeleteCommand receives command5, which has no parameters.
				base.DeleteCommand = command5;
				global::System.Data.IDbCommand command6 = this.Connection.CreateCommand();
				command6.CommandText = global::App.Resources.StringTable.DNh();
				// These three assignments go through the hiding properties, so each Synchronized
				// setter runs and the base slots keep command3, command4 and command5.
				this.InsertCommand = command6;
				global::System.Data.IDbCommand command7 = this.Connection.CreateCommand();
				command7.CommandText = global::App.Resources.StringTable.DNI();
				this.UpdateCommand = command7;
				global::System.Data.IDbCommand command8 = this.Connection.CreateCommand();
				command8.CommandText = global::App.Resources.StringTable.DNi();
				this.DeleteCommand = command8;
				// command9 through command18 get text only. Each is stored through its own
				// Synchronized property setter.
				global::System.Data.IDbCommand command9 = this.Connection.CreateCommand();
				command9.CommandText = global::App.Resources.StringTable.DNJ();
				this.ItemSumCommand3 = command9;
				global::System.Data.IDbCommand command10 = this.Connection.CreateCommand();
				command10.CommandText = global::App.Resources.StringTable.DNj();
				this.ItemSumCommand4 = command10;
				global::System.Data.IDbCommand command11 = this.Connection.CreateCommand();
				command11.CommandText = global::App.Resources.StringTable.DNK();
				this.AllItemsSumBalanceCommand = command11;
				global::System.Data.IDbCommand command12 = this.Connection.CreateCommand();
				command12.CommandText = global::App.Resources.StringTable.DNk();
				this.AllItemsSumPermanentCommand = command12;
				global::System.Data.IDbCommand command13 = this.Connection.CreateCommand();
				command13.CommandText = global::App.Resources.StringTable.DNL();
				this.AllItemsSumEstimationCommand = command13;
				global::System.Data.IDbCommand command14 = this.Connection.CreateCommand();
				command14.CommandText = global::App.Resources.StringTable.DNl();
				this.AllItemsSumSoldCommand = command14;
				global::System.Data.IDbCommand command15 = this.Connection.CreateCommand();
				command15.CommandText = global::App.Resources.StringTable.DNM();
				this.AllItemsSumItSumCommand = command15;
				global::System.Data.IDbCommand command16 = this.Connection.CreateCommand();
				command16.CommandText = global::App.Resources.StringTable.DNm();
				this.ItemGroupTypeCommand = command16;
				global::System.Data.IDbCommand command17 = this.Connection.CreateCommand();
				command17.CommandText = global::App.Resources.StringTable.DNN();
				this.ItemGroupExcludeIdCommand = command17;
				global::System.Data.IDbCommand command18 = this.Connection.CreateCommand();
				command18.CommandText = global::App.Resources.StringTable.DNn();
				// This is the final assignment. After it, the ten extra properties and all eight
				// base and hiding slots hold non-null commands.
				this.AllGroupAndSubgroupByIdCommand = command18;
			}
		}
	}
}

#pragma warning restore 1591
