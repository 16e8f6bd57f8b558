/*
 * Builds and holds the database commands used to read and write one mapped table through the
 * AdapterBase data adapter. The constructor passes the connection to the base class, then
 * InitAdapter creates every command, so all commands exist once the object is built. Four commands
 * go to the base adapter (select, insert, update, delete) and one to SecondaryCommand. Seven more
 * are kept in private fields and reached through properties declared here. Two alias properties
 * choose text fragments by connection kind, and InitAdapter splices them into the command texts
 * that need them.
 */
using System.Data;
using System.Runtime.InteropServices;
using App.Data4;
using App.Resources;
using DataSync;

namespace App.Data2
{
	/// <summary>
	/// Класс описывает доступ к данным таблицы представления Процессы регитсрации 
	/// </summary>
    [ComVisible(true)]
	public class BuildingAdapter : AdapterBase
	{
        #region Поля класса

        /// <summary>
        /// Command objects built in InitAdapter. Each is set and read only through one of the
        /// properties below, never through the base adapter's commands with similar names.
        /// </summary>
        private IDbCommand cmdSelectByManProcID;
        private IDbCommand cmdSelectByManProcWithClaimsOnly;
        private IDbCommand cmdSelectByRegistry;
        private IDbCommand cmdSelectByDebtorID;
        private IDbCommand cmdSelectMaxBuildingNumber;
        private IDbCommand cmdSelectIsExistsBuildingNumber;
        private IDbCommand cmdGetProcessIDbyName; 

		#endregion

        #region Свойства класса


        /// <summary>
        /// Hides the base SelectCommand and stores cmdSelectByManProcID. Inside this class, plain
        /// SelectCommand means this property, while base.SelectCommand reaches the adapter's own
        /// command. Code holding an AdapterBase reference also reaches the base member.
        /// </summary>
        public new virtual IDbCommand SelectCommand
        {
            get { return cmdSelectByManProcID; }
            set { cmdSelectByManProcID = value; }
        }

        /// <summary>
        /// Hides the base InsertCommand but holds cmdSelectByManProcWithClaimsOnly. The
        /// parameterised insert command is the one set through base.InsertCommand in InitAdapter.
        /// </summary>
        public new virtual IDbCommand InsertCommand
        {
            get { return cmdSelectByManProcWithClaimsOnly; }
            set { cmdSelectByManProcWithClaimsOnly = value; }
        }

        /// <summary>
        /// Возвращает или устанавливает экземпляр команды выборки процессов регистрации по родительскому реестру.
        /// </summary>
        public new virtual IDbCommand UpdateCommand
        {
            // Stores cmdSelectByRegistry and leaves base.UpdateCommand untouched; InitAdapter
            // builds that command separately, with eleven parameters.
            get { return cmdSelectByRegistry; }
            set { cmdSelectByRegistry = value; }
        }

        /// <summary>
        /// Возвращает или задает объект комманды выборки процессов регистрации по идентификатору должника
        /// </summary>
        public new virtual IDbCommand DeleteCommand
        {
            // Backed by cmdSelectByDebtorID, which is separate from base.DeleteCommand.
            get { return cmdSelectByDebtorID; }
            set { cmdSelectByDebtorID = value; }
        }


        public new virtual IDbCommand CreateDataAdapter
        {
            // A plain get/set over cmdSelectMaxBuildingNumber that hides the base member of the
            // same name.
            get { return cmdSelectMaxBuildingNumber; }
            set { cmdSelectMaxBuildingNumber = value; }
        }


        /// <summary>
        /// Unlike the properties above, this adds a new member instead of hiding one from the base
        /// class.
        /// </summary>
        public virtual IDbCommand SelectIsExistsBuildingNumber
        {
            get { return cmdSelectIsExistsBuildingNumber; }
            set { cmdSelectIsExistsBuildingNumber = value; }
        }



        /// <summary>
        /// Backed by cmdGetProcessIDbyName and filled in InitAdapter.
        /// </summary>
        public virtual IDbCommand selectByName
        {
            get { return cmdGetProcessIDbyName; }
            set { cmdGetProcessIDbyName = value; }
        }

		#endregion

		#region Конструкторы класса

        /// <summary>
        /// Конструктор класса. Осуществляет инициализацию компонент класса
        /// </summary> 
        public BuildingAdapter(ref IDbConnection conn)
            : base(ref conn)
		{
			// InitAdapter reads Connection through Alias and TranslateAlias, so it runs here,
			// after the base constructor has received the connection.
			InitAdapter();
        }


        #endregion

        #region Приватные методы и свойства

        /// <summary>
        /// Возвращает строку псевдонима
        /// </summary>
        /// <remarks>
        /// Возвращает значение псевдонима таблицы в зависимости от типа провайдера
        /// </remarks>
        private string Alias
        {
            get
            {
                string alias = "";

                // OleDb connections get one string and every other connection kind gets the other.
                // The choice is made on each read, from the current Connection.
                if (DbConnectionManager.GetConnectionKind(Connection) == DbConnectionManager.ConnectionKind.OleDb)
                    alias = StringTable.cNh();
                else
                    alias = StringTable.CachedString16413();

                return alias;
            }
        }
			
        private string TranslateAlias
		{
			get
            {
                string alias = "";

                // Uses the same OleDb test as Alias but a different pair of strings.
                // TranslateAlias goes into four command texts; Alias goes into two.
                if (DbConnectionManager.GetConnectionKind(Connection) == DbConnectionManager.ConnectionKind.OleDb)
                    alias = StringTable.Dfl();
                else
                    alias = StringTable.DfM();

                return alias;
            }
        }
        #endregion

        #region Методы класса
        
        /// <summary>
        /// Инициализация коммандных объектов класса
        /// </summary>
        private void InitAdapter()
        {

            // Adds the source-table to DataSet-table mapping before any command exists, so fills
            // through DataAdapter land in the mapped table.
            DataAdapter.TableMappings.Add(StringTable.ui(), StringTable.tO());

            // Assignments prefixed with base set the adapter's own commands. The unprefixed ones
            // below pass through the hiding properties into this class's private fields.
            base.SelectCommand = CreateCommand2(StringTable.Dfm());

            // Built without parameters, like every command here except the base insert, update and
            // delete.
            SecondaryCommand = CreateCommand2(StringTable.DfN());

            // по менеджеру процесса
            SelectCommand = CreateCommand2(StringTable.Dfn());

            // по менеджеру процесса только с наличием требований
            InsertCommand = CreateCommand2(StringTable.DfO());
   
            // получить максимальный номер корпуса
            CreateDataAdapter = CreateCommand2(StringTable.Dfo() + TranslateAlias + StringTable.DfP());

            // проверка на существование корпуса
            SelectIsExistsBuildingNumber = CreateCommand2(StringTable.Dfp() + TranslateAlias + StringTable.DfQ()); 

            // по родительскому реестру
            UpdateCommand = CreateCommand2(StringTable.Dfq());

            // по должнику
            DeleteCommand = CreateCommand2(StringTable.DfR()); 

            // получить ид процесса регистрации по данным манагера ПРРИ
            selectByName = CreateCommand2(StringTable.Dfr()); 

            // The text is concatenated from fixed fragments with TranslateAlias and Alias between
            // them. It is fixed to the connection kind seen at construction and is not rebuilt
            // later.
            base.InsertCommand = CreateCommand2(StringTable.DfS() + TranslateAlias + StringTable.LocalText487() + Alias + StringTable.Dfs());
            // Parameters are added with aca first. With a provider that binds by position, such as
            // OleDb, this order must follow the placeholders in the insert text.
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.aca(), DbType.Guid, 0, StringTable.aca());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.CachedString747(), DbType.Guid, 0, StringTable.CachedString747());
            // Guid, Int64 and Currency parameters get size 0, while string parameters carry 255, 6
            // or 100.
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.CachedString957(), DbType.Int64, 0, StringTable.CachedString957());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.Ks(), DbType.String, 255, StringTable.Ks());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.WD(), DbType.String, 255, StringTable.WD());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.ach(), DbType.String, 6, StringTable.ach());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.DfT(), DbType.String, 255, StringTable.DfT());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.aci(), DbType.String, 100, StringTable.aci());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.tP(), DbType.Guid, 0, StringTable.tP());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.Dft(), DbType.Currency, 0, StringTable.Dft());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.DfU(), DbType.Currency, 0, StringTable.DfU());

            base.UpdateCommand = CreateCommand2(StringTable.Dfu() + TranslateAlias + StringTable.DfV() + Alias + StringTable.Dfv());
            // The update takes the same ten values as the insert but puts aca last instead of
            // first. Reordering either list would shift values into the wrong placeholders under
            // positional binding.
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.CachedString747(), DbType.Guid, 0, StringTable.CachedString747());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.CachedString957(), DbType.Int64, 0, StringTable.CachedString957());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.Ks(), DbType.String, 255, StringTable.Ks());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.WD(), DbType.String, 255, StringTable.WD());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.ach(), DbType.String, 6, StringTable.ach());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.DfT(), DbType.String, 255, StringTable.DfT());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.aci(), DbType.String, 100, StringTable.aci());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.tP(), DbType.Guid, 0, StringTable.tP());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.Dft(), DbType.Currency, 0, StringTable.Dft());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.DfU(), DbType.Currency, 0, StringTable.DfU());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.aca(), DbType.Guid, 0, StringTable.aca());

            // The delete command takes only aca, the parameter that opens the insert list and
            // closes the update list.
            base.DeleteCommand = CreateCommand2(StringTable.DfW());
            DbAdapterHelper.AddSizedParameter(base.DeleteCommand, StringTable.aca(), DbType.Guid, 0, StringTable.aca());
        }//InitAdapter
        #endregion




    }//BuildingAdapter
}
