/*
 * Sets up a data adapter for one mapped table. On construction it registers a table mapping and
 * creates nine commands through CreateCommand2, each from a StringTable text. The class hides
 * AdapterBase's SelectCommand, InsertCommand and UpdateCommand behind its own fields, so a
 * ProductAdapter reference and an AdapterBase reference reach different command objects under the
 * same property name. Within this code only the base insert, the base update and the delete
 * command receive parameters, 76, 77 and 1 of them. The configuration steps must run in the order
 * written, because the base insert command copies its text from the hidden select command, which
 * must already be assigned.
 */
namespace App.Data2
{
    using System;
    using System.Data;
    using System.Runtime.InteropServices;
    using System.Runtime.CompilerServices;
    using System.Diagnostics;
    using System.Xml.Serialization;
    using System.Xml.Schema;

    /// <summary>
    /// ComVisible(true) makes this public class and its public members visible to COM interop. That
    /// includes the three hiding properties, so what a COM caller sees under those names is the
    /// hiding version declared here, not the base one.
    /// </summary>
    [global::System.Runtime.InteropServices.ComVisibleAttribute(true)]
    public class ProductAdapter : global::DataSync.AdapterBase
    {
        
        /// <summary>
        /// Backs the hiding SelectCommand property and is separate from the select command held by
        /// AdapterBase. Code that holds a ProductAdapter reference reads this field, and code that
        /// holds an AdapterBase reference reads the base member. ConfigureMappings fills this field
        /// before it builds the base insert command, because that command takes its text from this
        /// one's CommandText.
        /// </summary>
        private global::System.Data.IDbCommand selectCommand;
        
        /// <summary>
        /// Backs the hiding InsertCommand property. ConfigureMappings sets it once and attaches no
        /// parameters to it. The 76-parameter insert command lives in the base class member
        /// instead, so calls through a ProductAdapter variable and through an AdapterBase variable
        /// reach two different insert commands.
        /// </summary>
        private global::System.Data.IDbCommand insertCommand;
        
        /// <summary>
        /// Backs the hiding UpdateCommand property. It is assigned in the last step of
        /// ConfigureMappings, with no parameters added there. The base class member keeps the
        /// separate update command that carries 77 parameters.
        /// </summary>
        private global::System.Data.IDbCommand updateCommand;
        
        /// <summary>
        /// The new modifier hides the base member instead of overriding it, so the command a caller
        /// gets depends on the static type of the reference. ProductAdapter yields this field and
        /// AdapterBase yields the base value. Being virtual, the property can still be overridden
        /// by a class derived from ProductAdapter. ConfigureMappings reads it through virtual
        /// dispatch during construction, so such an override would already take part in building
        /// the base insert command.
        /// </summary>
        public new virtual global::System.Data.IDbCommand SelectCommand {
            get {
                // Returns the field as it stands, without taking any lock. It holds null only
                // before ConfigureMappings assigns it, or after a caller stores null.
                return this.selectCommand;
            }
            // MethodImplOptions.Synchronized makes the setter hold the lock on this instance while
            // it runs, so concurrent assignments through these setters run one after another. The
            // getters carry no such attribute and read their fields without that lock. The insert
            // and update properties below repeat the same pattern.
            [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set {
                // Stores any value, null included, without a check. Assigning through this
                // property changes only the selectCommand field; the select command held by the
                // base class keeps whatever ConfigureMappings gave it.
                this.selectCommand = value;
            }
        }
        
        /// <summary>
        /// Hides the base insert command in the same way as SelectCommand. ConfigureMappings
        /// assigns it through this property in its third command step, before the base insert
        /// command exists, and gives it no parameters. A caller using a ProductAdapter reference
        /// therefore sees a command that carries only what CreateCommand2 produced for its text.
        /// </summary>
        public new virtual global::System.Data.IDbCommand InsertCommand {
            get {
                return this.insertCommand;
            }
            [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set {
                // Overwrites the reference that ConfigureMappings stored, under the instance lock.
                // The parameterised insert command in the base class is not touched by this
                // assignment.
                this.insertCommand = value;
            }
        }
        
        /// <summary>
        /// Hides the base update command. The value seen here is the one set at the end of
        /// ConfigureMappings, not the parameterised command built earlier into base.UpdateCommand.
        /// Changing either assignment changes only what callers see through the matching reference
        /// type.
        /// </summary>
        public new virtual global::System.Data.IDbCommand UpdateCommand {
            get {
                return this.updateCommand;
            }
            [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set {
                // Replaces only the updateCommand field. The 77-parameter command held by the base
                // class stays in place whatever is stored here.
                this.updateCommand = value;
            }
        }
        
        /// <summary>
        /// Takes the connection by reference and passes that same reference on to the base
        /// constructor. If AdapterBase assigns to its ref parameter, the caller's variable sees the
        /// new value, and the caller must pass an assignable variable rather than an expression.
        /// The base constructor finishes before ConfigureMappings runs, which is the first point
        /// where this class touches DataAdapter and the command members.
        /// </summary>
        public ProductAdapter(ref global::System.Data.IDbConnection connection) : 
                base(ref connection) {
            // All mappings and commands are set here, inside the constructor, so an exception from
            // any step in ConfigureMappings aborts construction and the caller never receives the
            // instance. Because the hiding properties are virtual, an override in a derived class
            // runs during this call, before that derived constructor's own body.
            this.ConfigureMappings();
        }

        /// <summary>
        /// DebuggerStepThrough makes the debugger's Step Into move past this method. The method
        /// runs once per instance, from the constructor, and makes every assignment in a fixed
        /// order. That order is the table mapping, five commands, the insert parameters, the update
        /// command and its parameters, the delete command and its parameter, and then the last two
        /// commands. Several steps depend on earlier ones, as noted below, so the order cannot be
        /// changed freely.
        /// </summary>
        [global::System.Diagnostics.DebuggerStepThroughAttribute()]
        private void ConfigureMappings() {
            // Adds one pair to the DataAdapter's TableMappings, taking both names from
            // StringTable. For a System.Data adapter the first argument is the source table name
            // and the second is the table name used in the filled data set. Swapping the two
            // arguments would swap those roles.
            this.DataAdapter.TableMappings.Add(global::App.Resources.StringTable.ui(), global::App.Resources.StringTable.asn());
            // SecondaryCommand is built from its own StringTable text, and nothing later in this
            // method reads it, changes it or adds parameters to it.
            this.SecondaryCommand = this.CreateCommand2(global::App.Resources.StringTable.CachedString16448());
            // Uses base. explicitly so that the assignment reaches AdapterBase's SelectCommand and
            // not the hiding property declared above. This line and the next two look alike but
            // fill different members. This base select command gets no parameters here.
            base.SelectCommand = this.CreateCommand2(global::App.Resources.StringTable.CachedString16449());
            // Goes through the hiding InsertCommand setter, so it takes the instance lock and
            // stores into the insertCommand field. This command is distinct from
            // base.InsertCommand, which is created two lines later and receives all the insert
            // parameters.
            this.InsertCommand = this.CreateCommand2(global::App.Resources.StringTable.CachedString16450());
            // Must stay before the next line, because the base insert command is built from this
            // command's CommandText. If the two lines were swapped, the selectCommand field would
            // still be null when read, and reading its CommandText would throw
            // NullReferenceException during construction.
            this.SelectCommand = this.CreateCommand2(global::App.Resources.StringTable.CachedString16451());
            // The base insert command reuses the text of the hiding select command instead of a
            // StringTable entry of its own. The value is read through the virtual
            // this.SelectCommand, so a derived override of that getter would change the text used
            // here. If that getter returned null, reading CommandText would throw and the
            // constructor would fail.
            base.InsertCommand = this.CreateCommand2(this.SelectCommand.CommandText);
            // Starts the base insert command's parameter list, which ends with 76 entries. Three
            // come from AddSizedParameter (two Guid, one DateTime) and 73 Double entries come from
            // AddFullParameter, so 3 + 73 = 76. Every call passes the same StringTable string
            // twice, so each parameter's name equals the source column name it is bound to.
            // Parameters land in the collection in call order, which matters for providers that
            // bind by position rather than by name.
            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.InsertCommand, global::App.Resources.StringTable.CachedString16440(), global::System.Data.DbType.Guid, 0, global::App.Resources.StringTable.CachedString16440());
            // Second Guid parameter of the insert list, with size 0 like the first. For
            // fixed-length types such as Guid and DateTime, the size is normally taken from the
            // type itself, so 0 does not shorten the value.
            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.InsertCommand, global::App.Resources.StringTable.CachedString16420(), global::System.Data.DbType.Guid, 0, global::App.Resources.StringTable.CachedString16420());
            // The only DateTime parameter in the insert command. The same name, CachedString16441,
            // is second in the update list rather than third, because that list drops
            // CachedString16440 from the front.
            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.InsertCommand, global::App.Resources.StringTable.CachedString16441(), global::System.Data.DbType.DateTime, 0, global::App.Resources.StringTable.CachedString16441());
            // First of 73 Double parameters that share identical settings: Input direction,
            // precision 18, scale 2, DataRowVersion.Current and a null initial value. With
            // precision 18 and scale 2, a value has room for at most 16 digits before the point
            // and 2 after, for example 12345678901234.56. The byte casts match the byte type of
            // IDbDataParameter.Precision and Scale. Current means that, when parameters are filled
            // from a row, the row's current version is read, not its original one.
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.InsertCommand, global::App.Resources.StringTable.CachedString16452(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16452(), global::System.Data.DataRowVersion.Current, null);
            // From here to CachedString16522, the names are added one per line in ascending order,
            // 71 of them. The update command repeats this run with one difference: it inserts
            // CachedString16524 between CachedString16478 and CachedString16479.
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.InsertCommand, global::App.Resources.StringTable.CachedString16453(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16453(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.InsertCommand, global::App.Resources.StringTable.CachedString16454(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16454(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.InsertCommand, global::App.Resources.StringTable.CachedString16455(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16455(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.InsertCommand, global::App.Resources.StringTable.CachedString16456(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16456(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.InsertCommand, global::App.Resources.StringTable.CachedString16457(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16457(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.InsertCommand, global::App.Resources.StringTable.CachedString16458(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16458(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.InsertCommand, global::App.Resources.StringTable.CachedString16459(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16459(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.InsertCommand, global::App.Resources.StringTable.CachedString16460(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16460(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.InsertCommand, global::App.Resources.StringTable.CachedString16461(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16461(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.InsertCommand, global::App.Resources.StringTable.CachedString16462(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16462(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.InsertCommand, global::App.Resources.StringTable.CachedString16463(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16463(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.InsertCommand, global::App.Resources.StringTable.CachedString16464(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16464(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.InsertCommand, global::App.Resources.StringTable.CachedString16465(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16465(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.InsertCommand, global::App.Resources.StringTable.CachedString16466(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16466(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.InsertCommand, global::App.Resources.StringTable.CachedString16467(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16467(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.InsertCommand, global::App.Resources.StringTable.CachedString16468(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16468(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.InsertCommand, global::App.Resources.StringTable.CachedString16469(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16469(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.InsertCommand, global::App.Resources.StringTable.CachedString16470(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16470(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.InsertCommand, global::App.Resources.StringTable.CachedString16471(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16471(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.InsertCommand, global::App.Resources.StringTable.CachedString16472(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16472(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.InsertCommand, global::App.Resources.StringTable.CachedString16473(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16473(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.InsertCommand, global::App.Resources.StringTable.CachedString16474(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16474(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.InsertCommand, global::App.Resources.StringTable.CachedString16475(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16475(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.InsertCommand, global::App.Resources.StringTable.CachedString16476(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16476(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.InsertCommand, global::App.Resources.StringTable.CachedString16477(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16477(), global::System.Data.DataRowVersion.Current, null);
            // In the insert list CachedString16479 follows this entry directly. In the update list
            // CachedString16524 sits between the two, so the two lists line up position by
            // position only up to here.
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.InsertCommand, global::App.Resources.StringTable.CachedString16478(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16478(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.InsertCommand, global::App.Resources.StringTable.CachedString16479(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16479(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.InsertCommand, global::App.Resources.StringTable.CachedString16480(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16480(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.InsertCommand, global::App.Resources.StringTable.CachedString16481(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16481(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.InsertCommand, global::App.Resources.StringTable.CachedString16482(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16482(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.InsertCommand, global::App.Resources.StringTable.CachedString16483(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16483(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.InsertCommand, global::App.Resources.StringTable.CachedString16484(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16484(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.InsertCommand, global::App.Resources.StringTable.CachedString16485(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16485(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.InsertCommand, global::App.Resources.StringTable.CachedString16486(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16486(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.InsertCommand, global::App.Resources.StringTable.CachedString16487(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16487(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.InsertCommand, global::App.Resources.StringTable.CachedString16488(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16488(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.InsertCommand, global::App.Resources.StringTable.CachedString16489(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16489(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.InsertCommand, global::App.Resources.StringTable.CachedString16490(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16490(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.InsertCommand, global::App.Resources.StringTable.CachedString16491(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16491(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.InsertCommand, global::App.Resources.StringTable.CachedString16492(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16492(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.InsertCommand, global::App.Resources.StringTable.CachedString16493(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16493(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.InsertCommand, global::App.Resources.StringTable.CachedString16494(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16494(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.InsertCommand, global::App.Resources.StringTable.CachedString16495(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16495(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.InsertCommand, global::App.Resources.StringTable.CachedString16496(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16496(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.InsertCommand, global::App.Resources.StringTable.CachedString16497(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16497(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.InsertCommand, global::App.Resources.StringTable.CachedString16498(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16498(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.InsertCommand, global::App.Resources.StringTable.CachedString16499(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16499(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.InsertCommand, global::App.Resources.StringTable.CachedString16500(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16500(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.InsertCommand, global::App.Resources.StringTable.CachedString16501(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16501(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.InsertCommand, global::App.Resources.StringTable.CachedString16502(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16502(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.InsertCommand, global::App.Resources.StringTable.CachedString16503(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16503(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.InsertCommand, global::App.Resources.StringTable.CachedString16504(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16504(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.InsertCommand, global::App.Resources.StringTable.CachedString16505(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16505(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.InsertCommand, global::App.Resources.StringTable.CachedString16506(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16506(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.InsertCommand, global::App.Resources.StringTable.CachedString16507(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16507(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.InsertCommand, global::App.Resources.StringTable.CachedString16508(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16508(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.InsertCommand, global::App.Resources.StringTable.CachedString16509(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16509(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.InsertCommand, global::App.Resources.StringTable.CachedString16510(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16510(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.InsertCommand, global::App.Resources.StringTable.CachedString16511(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16511(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.InsertCommand, global::App.Resources.StringTable.CachedString16512(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16512(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.InsertCommand, global::App.Resources.StringTable.CachedString16513(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16513(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.InsertCommand, global::App.Resources.StringTable.CachedString16514(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16514(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.InsertCommand, global::App.Resources.StringTable.CachedString16515(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16515(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.InsertCommand, global::App.Resources.StringTable.CachedString16516(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16516(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.InsertCommand, global::App.Resources.StringTable.CachedString16517(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16517(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.InsertCommand, global::App.Resources.StringTable.CachedString16518(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16518(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.InsertCommand, global::App.Resources.StringTable.CachedString16519(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16519(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.InsertCommand, global::App.Resources.StringTable.CachedString16520(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16520(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.InsertCommand, global::App.Resources.StringTable.CachedString16521(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16521(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.InsertCommand, global::App.Resources.StringTable.CachedString16522(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16522(), global::System.Data.DataRowVersion.Current, null);
            // CachedString16442 and CachedString16443 come after CachedString16522, outside the
            // ascending run, and are the last two Double entries here. The update command adds
            // them at the same place in its Double block, just before its trailing Guid.
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.InsertCommand, global::App.Resources.StringTable.CachedString16442(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16442(), global::System.Data.DataRowVersion.Current, null);
            // Closes the insert list at 76 parameters: 3 sized, 71 from the run and these 2. A new
            // column added to the insert would need its parameter placed where its placeholder
            // stands in the command text, if the provider binds by position.
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.InsertCommand, global::App.Resources.StringTable.CachedString16443(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16443(), global::System.Data.DataRowVersion.Current, null);
            // Unlike the base insert command, the base update command gets its own StringTable
            // text. Its list totals 77 entries. Taking the insert list's 76, moving
            // CachedString16440 from the front to the end and adding CachedString16524 gives 76 +
            // 1 = 77. It starts with one Guid and one DateTime, continues with 74 Doubles, and
            // ends with the Guid CachedString16440.
            base.UpdateCommand = this.CreateCommand2(global::App.Resources.StringTable.CachedString16523());
            // Starts with CachedString16420, not CachedString16440, because in this list that Guid
            // is added last, after every column value. Copying the insert order here would move
            // CachedString16440 back to the front and shift every other parameter by one place.
            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.UpdateCommand, global::App.Resources.StringTable.CachedString16420(), global::System.Data.DbType.Guid, 0, global::App.Resources.StringTable.CachedString16420());
            // DateTime parameter in second position, with the same name and source column as in
            // the insert list.
            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.UpdateCommand, global::App.Resources.StringTable.CachedString16441(), global::System.Data.DbType.DateTime, 0, global::App.Resources.StringTable.CachedString16441());
            // The Double block uses the same settings as in the insert command: precision 18,
            // scale 2, Current version and null value. A change to those settings has to be made
            // in both blocks to keep the two commands consistent.
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.UpdateCommand, global::App.Resources.StringTable.CachedString16452(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16452(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.UpdateCommand, global::App.Resources.StringTable.CachedString16453(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16453(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.UpdateCommand, global::App.Resources.StringTable.CachedString16454(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16454(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.UpdateCommand, global::App.Resources.StringTable.CachedString16455(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16455(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.UpdateCommand, global::App.Resources.StringTable.CachedString16456(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16456(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.UpdateCommand, global::App.Resources.StringTable.CachedString16457(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16457(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.UpdateCommand, global::App.Resources.StringTable.CachedString16458(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16458(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.UpdateCommand, global::App.Resources.StringTable.CachedString16459(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16459(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.UpdateCommand, global::App.Resources.StringTable.CachedString16460(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16460(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.UpdateCommand, global::App.Resources.StringTable.CachedString16461(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16461(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.UpdateCommand, global::App.Resources.StringTable.CachedString16462(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16462(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.UpdateCommand, global::App.Resources.StringTable.CachedString16463(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16463(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.UpdateCommand, global::App.Resources.StringTable.CachedString16464(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16464(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.UpdateCommand, global::App.Resources.StringTable.CachedString16465(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16465(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.UpdateCommand, global::App.Resources.StringTable.CachedString16466(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16466(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.UpdateCommand, global::App.Resources.StringTable.CachedString16467(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16467(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.UpdateCommand, global::App.Resources.StringTable.CachedString16468(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16468(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.UpdateCommand, global::App.Resources.StringTable.CachedString16469(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16469(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.UpdateCommand, global::App.Resources.StringTable.CachedString16470(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16470(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.UpdateCommand, global::App.Resources.StringTable.CachedString16471(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16471(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.UpdateCommand, global::App.Resources.StringTable.CachedString16472(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16472(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.UpdateCommand, global::App.Resources.StringTable.CachedString16473(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16473(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.UpdateCommand, global::App.Resources.StringTable.CachedString16474(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16474(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.UpdateCommand, global::App.Resources.StringTable.CachedString16475(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16475(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.UpdateCommand, global::App.Resources.StringTable.CachedString16476(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16476(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.UpdateCommand, global::App.Resources.StringTable.CachedString16477(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16477(), global::System.Data.DataRowVersion.Current, null);
            // Last entry before the update-only parameter. Up to here the update Doubles match the
            // insert Doubles one for one: CachedString16452 to CachedString16478, 27 entries.
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.UpdateCommand, global::App.Resources.StringTable.CachedString16478(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16478(), global::System.Data.DataRowVersion.Current, null);
            // CachedString16524 appears only here; it is in neither the insert list nor the delete
            // command. Its settings match its neighbours, so it is a Double input with precision
            // 18 and scale 2, read from the Current row version. Removing it would shift every
            // following parameter back by one position, which matters wherever the provider binds
            // by position.
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.UpdateCommand, global::App.Resources.StringTable.CachedString16524(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16524(), global::System.Data.DataRowVersion.Current, null);
            // Resumes the ascending run from CachedString16479 to CachedString16522, 44 entries
            // that match the tail of the insert list. So 27 + 1 + 44 + 2 = 74 Doubles in this
            // command.
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.UpdateCommand, global::App.Resources.StringTable.CachedString16479(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16479(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.UpdateCommand, global::App.Resources.StringTable.CachedString16480(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16480(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.UpdateCommand, global::App.Resources.StringTable.CachedString16481(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16481(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.UpdateCommand, global::App.Resources.StringTable.CachedString16482(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16482(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.UpdateCommand, global::App.Resources.StringTable.CachedString16483(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16483(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.UpdateCommand, global::App.Resources.StringTable.CachedString16484(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16484(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.UpdateCommand, global::App.Resources.StringTable.CachedString16485(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16485(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.UpdateCommand, global::App.Resources.StringTable.CachedString16486(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16486(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.UpdateCommand, global::App.Resources.StringTable.CachedString16487(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16487(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.UpdateCommand, global::App.Resources.StringTable.CachedString16488(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16488(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.UpdateCommand, global::App.Resources.StringTable.CachedString16489(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16489(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.UpdateCommand, global::App.Resources.StringTable.CachedString16490(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16490(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.UpdateCommand, global::App.Resources.StringTable.CachedString16491(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16491(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.UpdateCommand, global::App.Resources.StringTable.CachedString16492(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16492(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.UpdateCommand, global::App.Resources.StringTable.CachedString16493(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16493(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.UpdateCommand, global::App.Resources.StringTable.CachedString16494(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16494(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.UpdateCommand, global::App.Resources.StringTable.CachedString16495(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16495(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.UpdateCommand, global::App.Resources.StringTable.CachedString16496(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16496(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.UpdateCommand, global::App.Resources.StringTable.CachedString16497(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16497(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.UpdateCommand, global::App.Resources.StringTable.CachedString16498(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16498(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.UpdateCommand, global::App.Resources.StringTable.CachedString16499(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16499(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.UpdateCommand, global::App.Resources.StringTable.CachedString16500(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16500(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.UpdateCommand, global::App.Resources.StringTable.CachedString16501(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16501(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.UpdateCommand, global::App.Resources.StringTable.CachedString16502(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16502(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.UpdateCommand, global::App.Resources.StringTable.CachedString16503(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16503(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.UpdateCommand, global::App.Resources.StringTable.CachedString16504(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16504(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.UpdateCommand, global::App.Resources.StringTable.CachedString16505(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16505(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.UpdateCommand, global::App.Resources.StringTable.CachedString16506(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16506(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.UpdateCommand, global::App.Resources.StringTable.CachedString16507(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16507(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.UpdateCommand, global::App.Resources.StringTable.CachedString16508(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16508(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.UpdateCommand, global::App.Resources.StringTable.CachedString16509(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16509(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.UpdateCommand, global::App.Resources.StringTable.CachedString16510(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16510(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.UpdateCommand, global::App.Resources.StringTable.CachedString16511(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16511(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.UpdateCommand, global::App.Resources.StringTable.CachedString16512(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16512(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.UpdateCommand, global::App.Resources.StringTable.CachedString16513(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16513(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.UpdateCommand, global::App.Resources.StringTable.CachedString16514(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16514(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.UpdateCommand, global::App.Resources.StringTable.CachedString16515(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16515(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.UpdateCommand, global::App.Resources.StringTable.CachedString16516(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16516(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.UpdateCommand, global::App.Resources.StringTable.CachedString16517(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16517(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.UpdateCommand, global::App.Resources.StringTable.CachedString16518(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16518(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.UpdateCommand, global::App.Resources.StringTable.CachedString16519(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16519(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.UpdateCommand, global::App.Resources.StringTable.CachedString16520(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16520(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.UpdateCommand, global::App.Resources.StringTable.CachedString16521(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16521(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.UpdateCommand, global::App.Resources.StringTable.CachedString16522(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16522(), global::System.Data.DataRowVersion.Current, null);
            // The same two trailing Doubles as in the insert list, again placed after the
            // ascending run.
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.UpdateCommand, global::App.Resources.StringTable.CachedString16442(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16442(), global::System.Data.DataRowVersion.Current, null);
            global::App.Data4.DbAdapterHelper.AddFullParameter(base.UpdateCommand, global::App.Resources.StringTable.CachedString16443(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), global::App.Resources.StringTable.CachedString16443(), global::System.Data.DataRowVersion.Current, null);
            // The Guid CachedString16440 is the last of the 77 update parameters. It is the one
            // parameter found in all three parameterised commands. It comes first in the insert
            // list, last here, and is the only parameter of the delete command.
            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.UpdateCommand, global::App.Resources.StringTable.CachedString16440(), global::System.Data.DbType.Guid, 0, global::App.Resources.StringTable.CachedString16440());
            // DeleteCommand is not declared in this class, so this.DeleteCommand here and
            // base.DeleteCommand on the next line both name the inherited member, unless a class
            // derived from ProductAdapter overrides it. The parameter on the next line is
            // therefore attached to the command created on this line.
            this.DeleteCommand = this.CreateCommand2(global::App.Resources.StringTable.CachedString16525());
            // Single Guid parameter of the delete command, CachedString16440, with size 0, bound
            // to the source column of the same name.
            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.DeleteCommand, global::App.Resources.StringTable.CachedString16440(), global::System.Data.DbType.Guid, 0, global::App.Resources.StringTable.CachedString16440());
            // WriteCommand gets its own StringTable text, and no parameters are added to it in
            // this method.
            this.WriteCommand = this.CreateCommand2(global::App.Resources.StringTable.CachedString16526());
            // Last step, and it does not touch the base class: it goes through the hiding
            // UpdateCommand setter into the updateCommand field. base.UpdateCommand keeps the
            // 77-parameter command built above, while this command receives no parameters here.
            this.UpdateCommand = this.CreateCommand2(global::App.Resources.StringTable.CachedString16527());
        }
    }
}
