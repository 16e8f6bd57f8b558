/*
 * Renders schema model objects as script text for SchemaFileWriter, with one explicit
 * IScriptWriter method each for tables, foreign keys, views and indexes. The fixed syntax comes
 * from StringTable; this class decides the order, the separators and which optional clauses
 * appear. A table is assembled in a StringBuilder by AppendColumns, AppendPrimaryKey and
 * AppendUniqueKeys, in that order, and each of the later two starts with the separator that the
 * column loop leaves off after its last column. Table, column, key, view and index names pass
 * through QuoteIdentifier, while foreign key table and column names are written exactly as given.
 */
using DbRepair.SchemaCompare.Models;
using System;
using System.IO;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using App.StringTables;
namespace App.Http
{
    public class SchemaScriptGenerator : IScriptWriter
    {
        private const char QuoteChar = '"';

        public SchemaScriptGenerator()
        {
        }

        /// <summary>
        /// The whole statement is built in memory and written with one WriteLine, so nothing
        /// partial reaches the writer if a column or key throws part way through.
        /// </summary>
        void IScriptWriter.WriteTable(TextWriter writer, DbRepair.SchemaCompare.Models.DbTableInfo table)
        {
            StringBuilder builder = new StringBuilder();
            builder.Append(StringTable.CachedString346());
            builder.Append(this.QuoteIdentifier(table.Name));
            builder.AppendLine(StringTable.CachedString347());
            this.AppendColumns(builder, table);
            this.AppendPrimaryKey(builder, table);
            this.AppendUniqueKeys(builder, table);
            builder.AppendLine();
            builder.Append(StringTable.CachedString348());
            writer.WriteLine(builder.ToString());
        }

        private void AppendColumns(StringBuilder builder, DbRepair.SchemaCompare.Models.DbTableInfo table)
        {
            // Here a null table or column list gives an empty column body instead of an exception.
            if (table == null)
            {
                return;
            }
            if (table.Columns == null)
            {
                return;
            }
            // Columns are written in name order, not in their order in the table.
            DbColumnInfo[] columns = (from column in table.Columns
                                      orderby column.Name
                                      select column).ToArray<DbColumnInfo>();
            for (int index = 0; index < columns.Length; index++)
            {
                DbColumnInfo column = columns[index];
                string name = this.QuoteIdentifier(column.Name);
                builder.AppendFormat(StringTable.CachedString349(), name);
                // Pads to a fixed width measured from the quoted name. A 2-character name gets 22
                // spaces, and a name of 24 characters or more gets exactly one, so the type never
                // touches the name. Characters that the CachedString349 format adds around the
                // name are not counted.
                int padding = 24 - name.Length;
                if (padding <= 0)
                {
                    padding = 1;
                }
                builder.Append(' ', padding);
                builder.AppendFormat(StringTable.CachedString282(), column.Type);
                // Scale is appended only when Size has a value, so a column with a scale but no
                // size prints neither. CachedString352 ends the size group in both cases.
                if (column.Size.HasValue)
                {
                    builder.AppendFormat(StringTable.CachedString350(), column.Size.Value);
                    if (column.Numberscale.HasValue)
                    {
                        builder.AppendFormat(StringTable.CachedString351(), column.Numberscale.Value);
                    }
                    builder.Append(StringTable.CachedString352());
                }
                if (!column.Nullable)
                {
                    builder.Append(StringTable.CachedString353());
                }
                // HasDefault is true for any non-null DefaultValue. A non-string default is
                // written bare through ToString. A string is written bare only if it is all
                // digits, parses as a boolean, or passes IsExpression; otherwise it is wrapped
                // using the '"' passed as the second format argument. For example, "42" and "True"
                // stay bare, while "-5" and "1.5" fail IsNumeric and go on to the later checks.
                if (column.HasDefault)
                {
                    object defaultValue = column.DefaultValue;
                    bool quote = true;
                    if (defaultValue is string)
                    {
                        string text = defaultValue.ToString();
                        // The length check is needed because IsNumeric returns true for an empty
                        // string. Without it, an empty default would be written bare, as nothing.
                        if (quote && text.Length > 0 && this.IsNumeric(text))
                        {
                            quote = false;
                        }
                        if (quote && this.IsBoolean(text))
                        {
                            quote = false;
                        }
                        if (quote && this.IsExpression(text))
                        {
                            quote = false;
                        }
                    }
                    else
                    {
                        quote = false;
                    }
                    if (quote)
                    {
                        builder.AppendFormat(StringTable.CachedString354(), column.DefaultValue.ToString(), '"');
                    }
                    else
                    {
                        builder.AppendFormat(StringTable.CachedString355(), column.DefaultValue.ToString());
                    }
                }
                // The separator goes only between columns. AppendPrimaryKey and AppendUniqueKeys
                // write their own leading separator when they add anything.
                if (index + 1 < columns.Length)
                {
                    builder.AppendLine(StringTable.CachedString356());
                }
            }
        }

        private void AppendPrimaryKey(StringBuilder builder, DbRepair.SchemaCompare.Models.DbTableInfo table)
        {
            // When PrimaryKey is set, its Name and Columns must be non-null, because
            // QuoteIdentifier calls ToUpper and the query enumerates Columns. The key columns are
            // listed in name order and joined with CachedString173.
            if (table.PrimaryKey != null)
            {
                builder.AppendLine(StringTable.CachedString356());
                builder.Append(StringTable.CachedString357());
                var columns = from column in table.PrimaryKey.Columns
                              orderby column
                              select this.QuotePrimaryKeyColumn(column);
                string name = this.QuoteIdentifier(table.PrimaryKey.Name);
                builder.AppendFormat(StringTable.CachedString358(), name, string.Join(StringTable.CachedString173(), columns));
            }
        }

        private void AppendUniqueKeys(StringBuilder builder, DbRepair.SchemaCompare.Models.DbTableInfo table)
        {
            // A null or empty UniqueKeys list adds nothing, not even the separator, so the
            // statement ends after the columns or the primary key.
            if (table.UniqueKeys == null)
            {
                return;
            }
            if (table.UniqueKeys.Count == 0)
            {
                return;
            }
            builder.AppendLine(StringTable.CachedString356());
            builder.Append(StringTable.CachedString357());
            DbKey[] keys = (from key in table.UniqueKeys
                            orderby key.Name
                            select key).ToArray<DbKey>();
            // The separator and lead-in written before the loop cover the first key. Inside the
            // loop they are written only when another key follows, so two keys get two lead-ins
            // and none trails the last.
            for (int index = 0; index < keys.Length; index++)
            {
                DbKey key = keys[index];
                var columns = from column in key.Columns
                              orderby column
                              select this.QuoteUniqueKeyColumn(column);
                string name = this.QuoteIdentifier(key.Name);
                builder.AppendFormat(StringTable.CachedString359(), name, string.Join(StringTable.CachedString173(), columns));
                if (index + 1 < keys.Length)
                {
                    builder.AppendLine(StringTable.CachedString356());
                    builder.Append(StringTable.CachedString357());
                }
            }
        }

        void IScriptWriter.WriteForeignKey(TextWriter writer, DbForeignKey foreignKey)
        {
            StringBuilder builder = new StringBuilder();
            builder.AppendFormat(StringTable.CachedString360(), foreignKey.ForeignTableName);
            builder.AppendLine();
            builder.AppendFormat(StringTable.CachedString361(), foreignKey.Name);
            // This query is deferred: it is sorted again each of the three times it is enumerated
            // below. The key list and the value list line up because both come from the same
            // stable ordering by Key.
            var columns = from pair in foreignKey.Columns
                          orderby pair.Key
                          select pair;
            // renamed becomes true if any pair's Key differs from its Value, compared
            // case-sensitively. Only then is the value list written after the primary table. Pairs
            // A→A and B→B add no value list, while A→Id adds Id.
            bool renamed = false;
            foreach (var pair in columns)
            {
                if (pair.Key != pair.Value)
                {
                    renamed = true;
                    break;
                }
            }
            builder.AppendFormat(StringTable.CachedString362(), string.Join(StringTable.CachedString173(), from pair in columns select pair.Key));
            builder.AppendLine();
            builder.AppendFormat(StringTable.CachedString363(), foreignKey.PrimaryTableName);
            if (renamed)
            {
                builder.AppendFormat(StringTable.CachedString364(), string.Join(StringTable.CachedString173(), from pair in columns select pair.Value));
            }
            // An update or delete rule is written only when it is non-empty and, upper-cased,
            // differs from CachedString365, so that value produces the same output as a missing
            // rule. The rule itself is written in its original case.
            if (!string.IsNullOrEmpty(foreignKey.OnUpdate) && foreignKey.OnUpdate.ToUpper() != StringTable.CachedString365())
            {
                builder.AppendFormat(StringTable.CachedString366(), foreignKey.OnUpdate);
            }
            if (!string.IsNullOrEmpty(foreignKey.OnDelete) && foreignKey.OnDelete.ToUpper() != StringTable.CachedString365())
            {
                builder.AppendFormat(StringTable.CachedString367(), foreignKey.OnDelete);
            }
            builder.Append(StringTable.CachedString368());
            if (builder.Length > 0)
            {
                writer.WriteLine(builder.ToString());
            }
        }

        void IScriptWriter.WriteView(TextWriter writer, DbView view)
        {
            // Trim removes surrounding white space first, so that TrimEnd can reach the
            // semicolons. TrimEnd then strips every trailing ';': "SELECT 1;;  " becomes "SELECT
            // 1", while "SELECT 1 ;" becomes "SELECT 1 ". A null Command throws.
            string command = view.Command.Trim().TrimEnd(new char[]
            {
                ';'
            });
            writer.WriteLine(string.Format(StringTable.CachedString369(), this.QuoteIdentifier(view.Name), command));
        }

        void IScriptWriter.WriteIndex(TextWriter writer, DbIndex index)
        {
            // Unlike the table writer, this writes each piece straight to the output, so an
            // exception part way through leaves a partial statement in the writer.
            writer.Write(StringTable.CachedString370());
            if (index.IsUnique)
            {
                writer.Write(StringTable.CachedString371());
            }
            writer.Write(StringTable.CachedString372());
            writer.Write(string.Format(StringTable.CachedString373(), this.QuoteIdentifier(index.Name)));
            writer.Write(StringTable.CachedString374());
            writer.Write(string.Format(StringTable.CachedString373(), this.QuoteIdentifier(index.TableName)));
            // The column group is left out entirely when Columns is null or empty. Columns are
            // written in name order, not input order; each gets CachedString376 when it is
            // descending, and they are separated by CachedString173.
            if (index.Columns != null && index.Columns.Count<DbIndexColumn>() > 0)
            {
                DbIndexColumn[] columns = (from column in index.Columns
                                           orderby column.Name
                                           select column).ToArray<DbIndexColumn>();
                writer.Write(StringTable.CachedString375());
                for (int position = 0; position < columns.Length; position++)
                {
                    writer.Write(string.Format(StringTable.CachedString282(), this.QuoteIdentifier(columns[position].Name)));
                    if (!columns[position].IsAscendingSorting)
                    {
                        writer.Write(StringTable.CachedString376());
                    }
                    if (position + 1 < columns.Length)
                    {
                        writer.Write(StringTable.CachedString173());
                    }
                }
                writer.Write(StringTable.CachedString352());
            }
            // A primary index gets only CachedString377, and its IndexNulls is ignored. Otherwise,
            // Disallow and Ignore each add one option. Any other IndexNulls value adds none, and
            // then the whole options clause is left out.
            StringBuilder options = new StringBuilder();
            if (index.IsPrimary)
            {
                options.Append(StringTable.CachedString377());
            }
            else
            {
                if (index.IndexNulls == IndexNulls.IndexNullDisallow)
                {
                    options.Append(StringTable.CachedString378());
                }
                else
                {
                    if (index.IndexNulls == IndexNulls.IndexNullIgnore)
                    {
                        options.Append(StringTable.CachedString379());
                    }
                }
            }
            if (options.Length > 0)
            {
                writer.Write(string.Format(StringTable.CachedString380(), options.ToString().Trim()));
            }
            writer.WriteLine(StringTable.CachedString368());
        }

        /// <summary>
        /// True when every character passes char.IsNumber, so signs, decimal points and spaces all
        /// fail. It returns true for an empty string because the loop never runs.
        /// </summary>
        private bool IsNumeric(string value)
        {
            string text = value;
            for (int position = 0; position < text.Length; position++)
            {
                if (!char.IsNumber(text[position]))
                {
                    return false;
                }
            }
            return true;
        }

        /// <summary>
        /// bool.TryParse accepts "true" or "false" in any letter case, with surrounding white
        /// space, and returns false for null.
        /// </summary>
        private bool IsBoolean(string value)
        {
            bool result = false;
            return bool.TryParse(value, out result);
        }

        /// <summary>
        /// A null or empty value, or one containing a space, is never an expression. Otherwise the
        /// value counts as one when the CachedString381 pattern matches somewhere and the value
        /// ends with the text of that first match.
        /// </summary>
        private bool IsExpression(string value)
        {
            if (string.IsNullOrEmpty(value))
            {
                return false;
            }
            if (value.IndexOf(' ') > -1)
            {
                return false;
            }
            Match match = Regex.Match(value, StringTable.CachedString381());
            return match.Success && value.EndsWith(match.Value) ? true : false;
        }

        /// <summary>
        /// The name is upper-cased with the current culture and compared exactly against
        /// ReservedWords, so only entries stored in upper case can ever match. A match is wrapped
        /// with the CachedString382 format; any other name is returned unchanged. A null name
        /// throws.
        /// </summary>
        private string QuoteIdentifier(string name)
        {
            if (ReservedWords.Contains<string>(name.ToUpper()))
            {
                return string.Format(StringTable.CachedString382(), name);
            }
            return name;
        }

        /// <summary>
        /// Built once, when the type is first used. Each QuoteIdentifier call scans it from the
        /// start.
        /// </summary>
        private static readonly string[] ReservedWords = new string[]
        {
            StringTable.CachedString383(), StringTable.CachedString384(), StringTable.CachedString385(), StringTable.dL(),
            StringTable.dl(), StringTable.dM(), StringTable.dm(), StringTable.dN(), StringTable.dn(), StringTable.dO(),
            StringTable.@do(), StringTable.dP(), StringTable.dp(), StringTable.dQ(), StringTable.dq(), StringTable.dR(),
            StringTable.dr(), StringTable.dS(), StringTable.ds(), StringTable.dT(), StringTable.dt(), StringTable.dU(),
            StringTable.du(), StringTable.dV(), StringTable.dv(), StringTable.dW(), StringTable.dw(), StringTable.dX(),
            StringTable.dx(), StringTable.dY(), StringTable.dy(), StringTable.dZ(), StringTable.dz(),
            StringTable.EA(), StringTable.Ea(), StringTable.EB(), StringTable.Eb(), StringTable.EC(), StringTable.Ec(),
            StringTable.ED(), StringTable.Ed(), StringTable.EE(), StringTable.Ee(), StringTable.CachedString330(),
            StringTable.EF(), StringTable.Ef(), StringTable.EG(), StringTable.Eg(), StringTable.EH(), StringTable.Eh(),
            StringTable.EI(), StringTable.Ei(), StringTable.EJ(), StringTable.Ej(), StringTable.EK(), StringTable.Ek(),
            StringTable.EL(), StringTable.El(), StringTable.CachedString370(), StringTable.EM(), StringTable.Em(),
            StringTable.EN(), StringTable.En(), StringTable.EO(), StringTable.Eo(), StringTable.EP(), StringTable.Ep(),
            StringTable.EQ(), StringTable.Eq(), StringTable.ER(), StringTable.Er(), StringTable.ES(), StringTable.Es(),
            StringTable.ET(), StringTable.Et(), StringTable.EU(), StringTable.Eu(), StringTable.EV(), StringTable.Ev(),
            StringTable.EW(), StringTable.Ew(), StringTable.EX(), StringTable.Ex(), StringTable.EY(), StringTable.Ey(),
            StringTable.EZ(), StringTable.Ez(),
            StringTable.eA(), StringTable.ea(), StringTable.eB(), StringTable.eb(), StringTable.eC(), StringTable.ec(),
            StringTable.eD(), StringTable.ed(), StringTable.eE(), StringTable.ee(), StringTable.eF(), StringTable.ef(),
            StringTable.eG(), StringTable.eg(), StringTable.eH(), StringTable.CachedString4(), StringTable.eh(),
            StringTable.eI(), StringTable.ei(), StringTable.eJ(), StringTable.ej(), StringTable.eK(), StringTable.ek(),
            StringTable.eL(), StringTable.el(), StringTable.eM(), StringTable.em(), StringTable.eN(), StringTable.en(),
            StringTable.eO(), StringTable.eo(), StringTable.eP(), StringTable.ep(), StringTable.eQ(), StringTable.eq(),
            StringTable.eR(), StringTable.er(), StringTable.eS(), StringTable.es(), StringTable.eT(), StringTable.et(),
            StringTable.eU(), StringTable.eu(), StringTable.eV(), StringTable.ev(), StringTable.eW(), StringTable.ew(),
            StringTable.eX(), StringTable.ex(), StringTable.eY(), StringTable.ey(), StringTable.eZ(), StringTable.ez(),
            StringTable.FA(), StringTable.Fa(), StringTable.FB(), StringTable.Fb(), StringTable.FC(), StringTable.Fc(),
            StringTable.FD(), StringTable.Fd(), StringTable.FE(), StringTable.Fe(), StringTable.FF(), StringTable.Ff(),
            StringTable.FG(), StringTable.Fg(), StringTable.FH(), StringTable.Fh(), StringTable.FI(), StringTable.Fi(),
            StringTable.FJ(), StringTable.Fj(), StringTable.FK(), StringTable.Fk(), StringTable.FL(), StringTable.Fl(),
            StringTable.FM(), StringTable.Fm(), StringTable.FN(), StringTable.Fn(), StringTable.FO(), StringTable.Fo(),
            StringTable.FP(), StringTable.Fp(), StringTable.FQ(), StringTable.Fq(), StringTable.FR(), StringTable.Fr(),
            StringTable.FS(), StringTable.Fs(), StringTable.FT(), StringTable.Ft(), StringTable.FU(), StringTable.Fu(),
            StringTable.FV(), StringTable.Fv(), StringTable.FW(), StringTable.Fw(), StringTable.FX(), StringTable.Fx(),
            StringTable.FY(), StringTable.Fy(), StringTable.FZ(), StringTable.Fz(),
            StringTable.fA(), StringTable.fa(), StringTable.fB(), StringTable.fb(), StringTable.fC(), StringTable.fc(),
            StringTable.fD(), StringTable.fd(), StringTable.fE(), StringTable.fe(), StringTable.fF(), StringTable.ff(),
            StringTable.fG(), StringTable.fg(), StringTable.fH(), StringTable.fh(), StringTable.fI(), StringTable.fi(),
            StringTable.fJ(), StringTable.fj(), StringTable.fK(), StringTable.CachedString26(), StringTable.fk(),
            StringTable.fL(), StringTable.fl(), StringTable.fM(), StringTable.fm(), StringTable.fN(), StringTable.fn(),
            StringTable.fO(), StringTable.fo(), StringTable.fP(), StringTable.fp(), StringTable.fQ(), StringTable.fq(),
            StringTable.fR(), StringTable.fr(), StringTable.fS(), StringTable.fs(), StringTable.fT(), StringTable.ft(),
            StringTable.fU(), StringTable.fu(), StringTable.fV(), StringTable.fv(), StringTable.fW(), StringTable.fw(),
            StringTable.fX(), StringTable.fx(), StringTable.fY(), StringTable.fy(), StringTable.fZ(), StringTable.fz(),
            StringTable.GA(), StringTable.Ga(), StringTable.CachedString290(), StringTable.GB(), StringTable.Gb(),
            StringTable.GC(), StringTable.Gc(), StringTable.GD(), StringTable.Gd(), StringTable.GE(), StringTable.Ge(),
            StringTable.GF(), StringTable.Gf(), StringTable.GG(), StringTable.Gg(), StringTable.GH(), StringTable.Gh(),
            StringTable.GI(), StringTable.Gi(), StringTable.CachedString3(), StringTable.GJ(), StringTable.CachedString320(),
            StringTable.Gj(), StringTable.GK(), StringTable.Gk(), StringTable.GL(), StringTable.Gl(), StringTable.GM(),
            StringTable.Gm(), StringTable.GN(), StringTable.Gn(), StringTable.GO(), StringTable.Go(), StringTable.GP(),
            StringTable.Gp(), StringTable.GQ(), StringTable.Gq(), StringTable.GR(), StringTable.Gr(), StringTable.GS(),
            StringTable.Gs(), StringTable.GT(), StringTable.Gt(), StringTable.GU(), StringTable.Gu(), StringTable.GV(),
            StringTable.Gv()
        };

        /// <summary>
        /// Primary key and unique key columns are quoted exactly like any other identifier. These
        /// methods are the projections used by the key queries.
        /// </summary>
        private string QuotePrimaryKeyColumn(string column)
        {
            return this.QuoteIdentifier(column);
        }

        private string QuoteUniqueKeyColumn(string column)
        {
            return this.QuoteIdentifier(column);
        }
    }
}
