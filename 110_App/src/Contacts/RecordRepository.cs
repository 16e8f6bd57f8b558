/*
 * Maps schedule and ownership rows from data readers into RecordSchedule and RecordOwnership
 * objects, and writes links, flags and new documents through ADO.NET commands. All SQL text and
 * parameter names come from StringTable lookups and are bound by name. RecordRepository and
 * ProfileRepository are static and take the connection and transaction on every call.
 * MembershipStore and DocumentStore keep a connection from their constructor and take only a
 * transaction per call. Every public method turns any failure into an ApplicationException whose
 * inner exception is the original error.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Text;
using GARTARO.DBHelpers;
using App.Resources;

namespace Contacts {
    /// <summary>
    /// Static helpers that read, update and delete RecordSchedule rows over a caller-supplied
    /// connection, so the caller owns the connection's lifetime and any transaction.
    /// </summary>
    class RecordRepository {
        /// <summary>
        /// Builds one RecordSchedule from the reader's current row by walking every column and
        /// matching its name, so column order in the result set does not matter.
        /// </summary>
        static RecordSchedule subjektLergGroupErhOladsanFromReader(IDataReader reader) {
            var subjektLergGroupErh = new RecordSchedule();
            // A NULL column is skipped, so its property keeps its default value. For example, with
            // a NULL NextId column NextId is never assigned, while Id and ProcedureId are still
            // set from their columns.
            for (int i = 0; i < reader.FieldCount; i++) {
                if (!reader.IsDBNull(i)) {
                    string name = reader.GetName(i);
                    // Names are compared with exact, case-sensitive string equality. A column
                    // whose name matches none of these branches is ignored, and if two columns
                    // share a name the later one wins.
                    if (name == StringTable.alK()) {
                        subjektLergGroupErh.Id = reader.GetGuid(i);
                    } else if (name == StringTable.CachedString747()) {
                        subjektLergGroupErh.ProcedureId = reader.GetGuid(i);
                    } else if (name == StringTable.cTx()) {
                        subjektLergGroupErh.GroupId = reader.GetGuid(i);
                    } else if (name == StringTable.Vt()) {
                        subjektLergGroupErh.LinkId = reader.GetGuid(i);
                    } else if (name == StringTable.tP()) {
                        subjektLergGroupErh.NextId = reader.GetGuid(i);
                    } else if (name == StringTable.bLj()) {
                        subjektLergGroupErh.FallbackId = reader.GetGuid(i);
                    } else if (name == StringTable.cqR()) {
                        subjektLergGroupErh.IsRecurring = reader.GetBoolean(i);
                    }
                }
            }
            // Fields with no matching, non-NULL column are returned unset rather than causing an
            // error.
            return subjektLergGroupErh;
        }

        /// <summary>
        /// Runs one parameterised query keyed by id and materialises every row into a list before
        /// returning. The reader is closed by then, so the caller can enumerate the result after
        /// the command is disposed.
        /// </summary>
        public static IEnumerable<RecordSchedule> SelectRecords(Guid id, IDbConnection connection,
                                                  IDbTransaction transaction = null) {
      try {
        var data = new List<RecordSchedule>();
        using ( var cmd = connection.CreateCommand() ) {
          cmd.CommandText = StringTable.ctN();
          // The transaction is attached only when one is given, so the method also works on a bare
          // connection outside any transaction.
          if ( transaction != null ) {
            cmd.Transaction = transaction;
          }
          cmd.AddParameterWithValue( StringTable.LocalText649(), DbType.Guid, id );
          using ( var reader = cmd.ExecuteReader() ) {
            // An empty result set gives an empty list, not null.
            while ( reader.Read() ) {
              data.Add( subjektLergGroupErhOladsanFromReader( reader ) );
            }
          }
        }
        return data;
      }
      catch ( Exception ex ) {
        // Any failure, including one thrown while mapping a row, is rethrown as
        // ApplicationException with the original exception kept as the inner exception.
        throw new ApplicationException( StringTable.ctn(), ex );
      }
        }

        /// <summary>
        /// Rebuilds one fixed statement from string table fragments and runs it against a single
        /// row, identified by subjektId, inside the caller's transaction.
        /// </summary>
        public static void UpdateRecord(Guid subjektId, RecordSchedule subjektLergGroupErh, IDbConnection connection,
                                                                              IDbTransaction transaction) {
            // The fragments are appended in a fixed order, and that order forms the final SQL
            // text. Inserting, removing or reordering a fragment changes the statement and can
            // break its match with the parameters bound below.
            var strSqlBuilder = new StringBuilder();
            strSqlBuilder.Append( StringTable.ctO() );
            strSqlBuilder.Append( StringTable.cTz() );
            strSqlBuilder.Append( StringTable.cto() );
            strSqlBuilder.Append( StringTable.ctP() );
            strSqlBuilder.Append( StringTable.ctp() );
            strSqlBuilder.Append( StringTable.ctQ() );
            strSqlBuilder.Append( StringTable.ctq() );
            strSqlBuilder.Append( StringTable.ctR() );
            strSqlBuilder.Append( StringTable.ctr() );
            strSqlBuilder.Append( StringTable.aki() );
            strSqlBuilder.Append( StringTable.acP() );
            strSqlBuilder.Append( StringTable.ctb() );
            strSqlBuilder.Append( StringTable.cto() );
            strSqlBuilder.Append( StringTable.ctS() );
            strSqlBuilder.Append( StringTable.cts() );
            strSqlBuilder.Append( StringTable.ctT() );
            strSqlBuilder.Append( StringTable.ctq() );
            strSqlBuilder.Append( StringTable.ctR() );
            strSqlBuilder.Append( StringTable.ctt() );
            strSqlBuilder.Append( StringTable.ctU() );
            strSqlBuilder.Append( StringTable.ctE() );
            try {
                using ( var command = connection.CreateCommand() ) {
                    command.CommandText = strSqlBuilder.ToString();
                    // The transaction is assigned unconditionally, so a null argument leaves the
                    // command with no transaction.
                    command.Transaction = transaction;

                    // Id and ProcedureId are bound as they are. The optional NextId, FallbackId
                    // and LinkId go through DbValue(), which feeds the provider the value to use
                    // when they are empty.
                    command.AddParameterWithValue( StringTable.aNR(), DbType.Guid, subjektLergGroupErh.Id );
                    command.AddParameterWithValue( StringTable.aNj(), DbType.Guid, subjektLergGroupErh.ProcedureId );
                    command.AddParameterWithValue( StringTable.cqv(), DbType.Guid, subjektLergGroupErh.NextId.DbValue() );
                    command.AddParameterWithValue( StringTable.aNs(), DbType.Guid, subjektLergGroupErh.FallbackId.DbValue() );
                    command.AddParameterWithValue( StringTable.uF(), DbType.Guid, subjektLergGroupErh.LinkId.DbValue() );
                    // subjektId is bound separately from the object's own Id, so the row being
                    // addressed and the Id value written are independent inputs.
                    command.AddParameterWithValue( StringTable.aNr(), DbType.Guid, subjektId );
                    // The affected row count is not checked, so a statement that matches no row
                    // completes silently.
                    command.ExecuteNonQuery();
                }
            }
            catch ( Exception ex ) {
                throw new ApplicationException(StringTable.ctu(), ex);
            }
        }

    /// <summary>
    /// Deletes using two keys, the schedule's GroupId and Id, bound into a statement assembled from
    /// three string table fragments.
    /// </summary>
    public static void DeleteRecord( RecordSchedule subjektLergGroupErh, IDbConnection connection,IDbTransaction transaction ) {
      var strSqlBuilder = new StringBuilder();
      strSqlBuilder.Append( StringTable.ctV() );
      strSqlBuilder.Append( StringTable.ctf() );
      strSqlBuilder.Append( StringTable.ctG() );
      try {
        using ( var command = connection.CreateCommand() ) {
          command.CommandText = strSqlBuilder.ToString();
          command.Transaction = transaction;

          // A missing GroupId is sent as an explicit DBNull.Value with the same parameter name, so
          // the parameter is always present and the SQL text never has to change.
          if ( subjektLergGroupErh.GroupId.HasValue ) {
            command.AddParameterWithValue( StringTable.aaq(), DbType.Guid, subjektLergGroupErh.GroupId );
          } else {
            command.AddParameterWithValue( StringTable.aaq(), DbType.Guid, DBNull.Value );
          }
          
          // Id is bound under its own parameter name after GroupId. Whether the statement needs
          // both to match a row depends on the fragments above.
          command.AddParameterWithValue( StringTable.aaP(), DbType.Guid, subjektLergGroupErh.Id );
          command.ExecuteNonQuery();
        }
      }
      catch ( Exception ex ) {
        throw new ApplicationException(StringTable.ctv(), ex);
      }
    }
  }

    /// <summary>
    /// Static counterpart to RecordRepository for RecordOwnership rows. It offers select and update
    /// only, and follows the same connection and transaction rules.
    /// </summary>
    class ProfileRepository {
        /// <summary>
        /// Works like the schedule mapper: NULL columns are skipped and unmatched names are
        /// ignored. Some column-name lookups shared with that mapper fill different properties
        /// here.
        /// </summary>
        static RecordOwnership subjektSvGovDchfFromReader(IDataReader reader) {
            var subjektLergGroupErh = new RecordOwnership();
            for (int i = 0; i < reader.FieldCount; i++) {
                if (!reader.IsDBNull(i)) {
                    string name = reader.GetName(i);
                    if (name == StringTable.LocalText697()) {
                        subjektLergGroupErh.Id = reader.GetGuid(i);
                    } else if (name == StringTable.CachedString747()) {
                        subjektLergGroupErh.ProcedureId = reader.GetGuid(i);
                    } else if (name == StringTable.Vt()) {
                        subjektLergGroupErh.OwnerGroupId = reader.GetGuid(i);
                    } else if (name == StringTable.tP()) {
                        subjektLergGroupErh.DelegateGroupId = reader.GetGuid(i);
                    }
                }
            }
            return subjektLergGroupErh;
        }

        /// <summary>
        /// Loads all ownership rows for id into a list. A null transaction leaves the command's
        /// Transaction property untouched.
        /// </summary>
        public static IEnumerable<RecordOwnership> SelectProfiles(Guid id, IDbConnection connection,
                                                  IDbTransaction transaction = null) {
      try {
        var data = new List<RecordOwnership>();
        using ( var cmd = connection.CreateCommand() ) {
          cmd.CommandText = StringTable.ctW();
          if ( transaction != null ) {
            cmd.Transaction = transaction;
          }
          cmd.AddParameterWithValue( StringTable.LocalText649(), DbType.Guid, id );
          using ( var reader = cmd.ExecuteReader() ) {
            while ( reader.Read() ) {
              data.Add( subjektSvGovDchfFromReader( reader ) );
            }
          }
        }
        return data;
      }
      catch ( Exception ex ) {
        throw new ApplicationException( StringTable.ctw(), ex );
      }
        }

        /// <summary>
        /// Updates one ownership row addressed by svGovDchfId, building its SQL from thirteen
        /// fragments whose order defines the statement.
        /// </summary>
        public static void UpdateProfile(Guid svGovDchfId, RecordOwnership subjektSvGovDchf, IDbConnection connection,
                                                                              IDbTransaction transaction) {
            var strSqlBuilder = new StringBuilder();
            strSqlBuilder.Append( StringTable.ctX() );
            strSqlBuilder.Append( StringTable.ctx() );
            strSqlBuilder.Append( StringTable.ctY() );
            strSqlBuilder.Append( StringTable.cty() );
            strSqlBuilder.Append( StringTable.ctZ() );
            strSqlBuilder.Append( StringTable.aki() );
            strSqlBuilder.Append( StringTable.acP() );
            strSqlBuilder.Append( StringTable.ctz() );
            strSqlBuilder.Append( StringTable.cUA() );
            strSqlBuilder.Append( StringTable.cty() );
            strSqlBuilder.Append( StringTable.cUa() );
            strSqlBuilder.Append( StringTable.cUB() );
            strSqlBuilder.Append( StringTable.csj() );
            try {
                using ( var command = connection.CreateCommand() ) {
                    command.CommandText = strSqlBuilder.ToString();
                    command.Transaction = transaction;

                    // OwnerGroupId and DelegateGroupId are optional and go through DbValue(). Id
                    // and ProcedureId are bound directly.
                    command.AddParameterWithValue( StringTable.agf(), DbType.Guid, subjektSvGovDchf.Id );
                    command.AddParameterWithValue( StringTable.cqu(), DbType.Guid, subjektSvGovDchf.OwnerGroupId.DbValue() );
                    command.AddParameterWithValue( StringTable.aNj(), DbType.Guid, subjektSvGovDchf.ProcedureId );
                    command.AddParameterWithValue( StringTable.cqv(), DbType.Guid, subjektSvGovDchf.DelegateGroupId.DbValue() );
                    command.AddParameterWithValue( StringTable.aNS(), DbType.Guid, svGovDchfId );
                    // Errors are wrapped in ApplicationException, and the affected row count is
                    // ignored.
                    command.ExecuteNonQuery();
                }
            }
            catch ( Exception ex ) {
                throw new ApplicationException(StringTable.cUb(), ex);
            }
        }
  }

  /// <summary>
  /// Instance wrapper that checks for and adds links between two Guid keys on one connection held
  /// for its lifetime.
  /// </summary>
  class MembershipStore {
    /// <summary>
    /// Set only by the constructor and never replaced, so every call from this instance uses the
    /// same connection.
    /// </summary>
    private IDbConnection connection;

    public MembershipStore( IDbConnection connection ) {
      this.connection = connection;
    }

    /// <summary>
    /// Returns true when the count query yields a value greater than zero for the pair of keys.
    /// </summary>
    public bool HasLink( Guid erhId, Guid svGovDchfId, IDbTransaction transaction ) {
      var strSqlBuilder = new StringBuilder();

      // A provider-specific prefix is chosen by connection type. If the connection is neither MS
      // Access nor PostgreSQL, no prefix is added and only the shared fragment is used.
      if ( DBCommandsHelper.IsMSAccess( connection ) == true ) {
        strSqlBuilder.Append( StringTable.cUC() );
      }
      else if ( DBCommandsHelper.IsPostgresql( connection ) == true ) {
        strSqlBuilder.Append( StringTable.cUc() );
      }
      // The shared tail is appended in every case, so both parameters below are always bound
      // whichever prefix was chosen.
      strSqlBuilder.Append( StringTable.cUD() );

      try {
        using ( var command = connection.CreateCommand() ) {
          command.CommandText = strSqlBuilder.ToString();
          command.Transaction = transaction;

          command.AddParameterWithValue( StringTable.vf(), DbType.Guid, erhId );
          command.AddParameterWithValue( StringTable.CachedString746(), DbType.Guid, svGovDchfId );

          // The scalar is read as int, so a count of 0 gives false and 1 or more gives true. The
          // return sits inside the using, so the command is disposed after the value is read.
          return command.ExecuteScalar<int>() > 0;
        }
      }
      catch ( Exception ex ) {
        throw new ApplicationException( StringTable.cUd(), ex );
      }
    }

    /// <summary>
    /// Inserts one link for the key pair. It does not check for an existing link first, so callers
    /// that want to avoid duplicates must call HasLink before AddLink in the same transaction.
    /// </summary>
    public void AddLink( Guid erhId, Guid svGovDchfId, IDbTransaction transaction ) {
      var strSqlBuilder = new StringBuilder();
      strSqlBuilder.Append( StringTable.cUE() );
      strSqlBuilder.Append( StringTable.cUe() );
      try {
        using ( var command = connection.CreateCommand() ) {
          command.CommandText = strSqlBuilder.ToString();
          command.Transaction = transaction;

          // Parameters are bound by name, so binding svGovDchfId before erhId here, unlike in
          // HasLink, does not change their meaning.
          command.AddParameterWithValue( StringTable.CachedString746(), DbType.Guid, svGovDchfId );
          command.AddParameterWithValue( StringTable.vf(), DbType.Guid, erhId );
          command.ExecuteNonQuery();
        }
      }
      catch ( Exception ex ) {
        throw new ApplicationException( StringTable.cUF(), ex );
      }
    }
  }

  /// <summary>
  /// Instance store that reads, flags and inserts document rows through a connection fixed at
  /// construction.
  /// </summary>
  class DocumentStore {
    private IDbConnection connection;

    public DocumentStore( IDbConnection connection ) {
      this.connection = connection;
    }

    /// <summary>
    /// Fetches one DebtorProcedure by id through the helper's by-id command and maps the first row
    /// onto the object.
    /// </summary>
    public DataAccess2.DebtorProcedure FindDocument( Guid id, IDbTransaction transaction = null ) {
      try {
        // The command is built from a table name, five column names and a key column. The key
        // column lookup is the same string the mappers above use for ProcedureId.
        var command = DBCommandsHelper.GetByIdCommand( connection, StringTable.arY(),
          new[] {StringTable.CachedString748(), StringTable.bdP(), StringTable.CachedString742(), StringTable.CachedString747(),
          StringTable.blN()},
          StringTable.CachedString747(), id );
        // The command is created before the using block, so the optional transaction can be
        // attached first. The following using still disposes it after the row is read.
        if ( transaction != null ) {
          command.Transaction = transaction;
        }
        using ( command ) {
          return command.GetFirstRowToObject<DataAccess2.DebtorProcedure>();
        }
      }
      catch ( Exception ex ) {
        throw new ApplicationException( StringTable.cUf(), ex );
      }
    }

    /// <summary>
    /// Sets one boolean column to ebsson for the row keyed by erhId, using a two-fragment statement
    /// in the caller's transaction.
    /// </summary>
    public void SetDocumentFlag( Guid erhId, bool ebsson, IDbTransaction transaction ) {
      try {
        var strSqlBuilder = new StringBuilder();
        strSqlBuilder.Append( StringTable.cUG() );
            strSqlBuilder.Append( StringTable.amN() );

            using ( var command = connection.CreateCommand() ) {
                command.CommandText = strSqlBuilder.ToString();
          command.Transaction = transaction;

          command.AddParameterWithValue( StringTable.aib(), DbType.Boolean, ebsson );
          command.AddParameterWithValue( StringTable.LocalText649(), DbType.Guid, erhId );
          command.ExecuteNonQuery();
        }
      }
      catch ( Exception ex ) {
        throw new ApplicationException( StringTable.CqT(), ex );
      }
    }

    /// <summary>
    /// Inserts one document row under a Guid that is generated here. The Guid is returned only
    /// after the insert has run, so the caller learns the new key only on success.
    /// </summary>
    public Guid InsertDocument( DataAccess2.RecordData erh, IDbTransaction transaction ) {
      // The thirty-three fragments, appended in this order, make the insert statement. The
      // parameters below are bound by name, so their order does not need to follow the column
      // order.
      var strSqlBuilder = new StringBuilder();
      strSqlBuilder.Append( StringTable.cUg() );
      strSqlBuilder.Append( StringTable.cUH() );
      strSqlBuilder.Append( StringTable.cUh() );
      strSqlBuilder.Append( StringTable.cUI() );
      strSqlBuilder.Append( StringTable.cUi() );
      strSqlBuilder.Append( StringTable.cUJ() );
      strSqlBuilder.Append( StringTable.cUj() );
      strSqlBuilder.Append( StringTable.cUK() );
      strSqlBuilder.Append( StringTable.cUk() );
      strSqlBuilder.Append( StringTable.cUL() );
      strSqlBuilder.Append( StringTable.cUl() );
      strSqlBuilder.Append( StringTable.cUM() );
      strSqlBuilder.Append( StringTable.cUm() );
      strSqlBuilder.Append( StringTable.cUN() );
      strSqlBuilder.Append( StringTable.cUn() );
      strSqlBuilder.Append( StringTable.cmq() );
      strSqlBuilder.Append( StringTable.bFy() );
      strSqlBuilder.Append( StringTable.cUO() );
      strSqlBuilder.Append( StringTable.cUo() );
      strSqlBuilder.Append( StringTable.cUP() );
      strSqlBuilder.Append( StringTable.cUp() );
      strSqlBuilder.Append( StringTable.cUQ() );
      strSqlBuilder.Append( StringTable.cUq() );
      strSqlBuilder.Append( StringTable.cUR() );
      strSqlBuilder.Append( StringTable.cUr() );
      strSqlBuilder.Append( StringTable.cUS() );
      strSqlBuilder.Append( StringTable.cUs() );
      strSqlBuilder.Append( StringTable.cUT() );
      strSqlBuilder.Append( StringTable.cUt() );
      strSqlBuilder.Append( StringTable.cUU() );
      strSqlBuilder.Append( StringTable.cUu() );
      strSqlBuilder.Append( StringTable.amm() );
      strSqlBuilder.Append( StringTable.aB() );
      try {
        using ( var command = connection.CreateCommand() ) {
          command.CommandText = strSqlBuilder.ToString();
          command.Transaction = transaction;
          // The key is generated on the client, so no database round trip is needed to learn it.
          // If the insert fails, the exception is wrapped and this Guid is discarded.
          var newId = Guid.NewGuid();
          command.AddParameterWithValue( StringTable.CachedString746(), DbType.Guid, erh.RecordId );
          command.AddParameterWithValue( StringTable.VX(), DbType.Guid, erh.OwnerId );
          command.AddParameterWithValue( StringTable.vf(), DbType.Guid, erh.ParentId );
          // Optional fields go through DbValue(), so empty values reach the provider in the form
          // that helper produces, while the declared DbType still fixes how each one is typed.
          command.AddParameterWithValue( StringTable.aoN(), DbType.DateTime, erh.CreatedAt.DbValue() );
          command.AddParameterWithValue( StringTable.aCA(), DbType.String, erh.CreatedBy.DbValue() );
          command.AddParameterWithValue( StringTable.CHI(), DbType.String, erh.ModifiedBy.DbValue() );
          command.AddParameterWithValue( StringTable.aMY(), DbType.String, erh.Title.DbValue() );
          command.AddParameterWithValue( StringTable.aMZ(), DbType.String, erh.Description.DbValue() );
          command.AddParameterWithValue( StringTable.aMt(), DbType.DateTime, erh.StartDate.DbValue() );
          command.AddParameterWithValue( StringTable.amC(), DbType.DateTime, erh.EndDate.DbValue() );
          command.AddParameterWithValue( StringTable.aMW(), DbType.DateTime, erh.ReviewDate.DbValue() );
          command.AddParameterWithValue( StringTable.amD(), DbType.DateTime, erh.ApprovedDate.DbValue() );
          command.AddParameterWithValue( StringTable.amG(), DbType.Int16, erh.Status.DbValue() );
          command.AddParameterWithValue( StringTable.amH(), DbType.Int16, erh.Priority.DbValue() );
          command.AddParameterWithValue( StringTable.aMu(), DbType.DateTime, erh.DueDate.DbValue() );
          command.AddParameterWithValue( StringTable.cUV(), DbType.Int16, erh.Category.DbValue() );
          command.AddParameterWithValue( StringTable.cUv(), DbType.DateTime, erh.ClosedDate.DbValue() );
          command.AddParameterWithValue( StringTable.cUW(), DbType.DateTime, erh.SubmittedDate.DbValue() );
          command.AddParameterWithValue( StringTable.cUw(), DbType.DateTime, erh.ScheduledDate.DbValue() );
          command.AddParameterWithValue( StringTable.cUX(), DbType.Guid, erh.LinkedId.DbValue() );
          command.AddParameterWithValue( StringTable.cUx(), DbType.String, erh.Reference.DbValue() );
          command.AddParameterWithValue( StringTable.wK(), DbType.Guid, erh.GroupId.DbValue() );
          command.AddParameterWithValue( StringTable.cUY(), DbType.Guid, erh.ManagerId.DbValue() );
          command.AddParameterWithValue( StringTable.amA(), DbType.String, erh.Notes.DbValue() );
          command.AddParameterWithValue( StringTable.cUy(), DbType.Guid, erh.SourceId.DbValue() );
          command.AddParameterWithValue( StringTable.cUZ(), DbType.String, erh.Code.DbValue() );
          command.AddParameterWithValue( StringTable.cUz(), DbType.String, erh.Label.DbValue() );
          command.AddParameterWithValue( StringTable.cuA(), DbType.String, erh.Region.DbValue() );
          command.AddParameterWithValue( StringTable.cua(), DbType.DateTime, erh.ExpiryDate.DbValue() );
          command.AddParameterWithValue( StringTable.cuB(), DbType.Guid, erh.TargetId.DbValue() );
          command.AddParameterWithValue( StringTable.cub(), DbType.String, erh.Tag.DbValue() );
          command.AddParameterWithValue( StringTable.cuC(), DbType.String, erh.Summary.DbValue() );
          command.AddParameterWithValue( StringTable.amF(), DbType.DateTime, erh.PaidDate.DbValue() );
          command.AddParameterWithValue( StringTable.cuc(), DbType.String, erh.Comment.DbValue() );
          command.AddParameterWithValue( StringTable.cuD(), DbType.String, erh.Address.DbValue() );
          command.AddParameterWithValue( StringTable.LocalText648(), DbType.DateTime, erh.ReleaseDate.DbValue() );
          command.AddParameterWithValue( StringTable.LocalText647(), DbType.String, erh.Email.DbValue() );
          command.AddParameterWithValue( StringTable.CPp(), DbType.String, erh.Phone.DbValue() );
          command.AddParameterWithValue( StringTable.CPQ(), DbType.String, erh.City.DbValue() );
          command.AddParameterWithValue( StringTable.cud(), DbType.String, erh.Country.DbValue() );
          command.AddParameterWithValue( StringTable.cuE(), DbType.String, erh.PostalCode.DbValue() );
          command.AddParameterWithValue( StringTable.cue(), DbType.Int32, erh.Quantity.DbValue() );
          command.AddParameterWithValue( StringTable.cuF(), DbType.DateTime, erh.ArchivedDate.DbValue() );
          // Amount is bound directly as Currency, without DbValue(), unlike the optional fields
          // around it.
          command.AddParameterWithValue( StringTable.amE(), DbType.Currency, erh.Amount );
          command.AddParameterWithValue( StringTable.amB(), DbType.DateTime, erh.RenewalDate.DbValue() );
          command.AddParameterWithValue( StringTable.cuf(), DbType.String, erh.Nickname.DbValue() );
          command.AddParameterWithValue( StringTable.cuG(), DbType.String, erh.Website.DbValue() );
          command.AddParameterWithValue( StringTable.LocalText649(), DbType.Guid, newId );
          // Subject, Detail, Kind and Type are passed as they are, with no null-to-DBNull
          // conversion.
          command.AddParameterWithValue( StringTable.cug(), DbType.String, erh.Subject );
          command.AddParameterWithValue( StringTable.cuH(), DbType.String, erh.Detail );
          command.AddParameterWithValue( StringTable.cuh(), DbType.String, erh.Kind );
          command.AddParameterWithValue( StringTable.aml(), DbType.String, erh.Type );
          
          // A nullable StartedAt without a value is replaced by DBNull.Value. FinishedAt below is
          // handled the same way.
          if ( erh.StartedAt.HasValue ) {
            command.AddParameterWithValue( StringTable.aoP(), DbType.DateTime, erh.StartedAt );
          }
          else {
            command.AddParameterWithValue( StringTable.aoP(), DbType.DateTime, DBNull.Value );
          }

          if ( erh.FinishedAt.HasValue ) {
            command.AddParameterWithValue( StringTable.aop(), DbType.DateTime, erh.FinishedAt );
          } else {
            command.AddParameterWithValue( StringTable.aop(), DbType.DateTime, DBNull.Value );
          }

          // Url is checked only for null, so an empty string is stored as an empty string.
          if ( erh.Url == null ) {
            command.AddParameterWithValue( StringTable.cuI(), DbType.String, DBNull.Value );
          } else {
            command.AddParameterWithValue( StringTable.cuI(), DbType.String, erh.Url );
          }

          // Source uses IsNullOrEmpty, so both null and "" become DBNull. For example, Source = ""
          // stores NULL, while Url = "" stores "".
          if ( string.IsNullOrEmpty( erh.Source ) ) {
            command.AddParameterWithValue( StringTable.aot(), DbType.String, DBNull.Value );
          } else {
            command.AddParameterWithValue( StringTable.aot(), DbType.String, erh.Source );
          }

          // The same string table entry appended to the SQL above also serves as this parameter's
          // name.
          command.AddParameterWithValue( StringTable.amm(), DbType.Boolean, erh.IsActive );

          command.ExecuteNonQuery();
          // Reached only after ExecuteNonQuery returns, so the returned id always belongs to an
          // insert that did not throw.
          return newId;
        }
      }
      catch ( Exception ex ) {
        // Any failure in binding or execution surfaces as ApplicationException wrapping the
        // original exception, and no id is returned.
        throw new ApplicationException( StringTable.cui(), ex );
      }
    }
  }
}
