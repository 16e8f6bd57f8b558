using System;
using System.Collections;
using System.Windows.Forms;
using System.Text;
#if USEOLEDB
using System.Data.OleDb;
#else
using System.Data.SqlClient;
#endif

using OBVEVO.Common;
using OBVEVO.Common.CS;
using OBVEVO.Common.CS.DataMap;
using OBVEVO.Common.CS.UI;
using OBVEVO.Common.CS.UI.Controls;

using GARTARO.Filters.GUI;
using GARTARO.Filters.Core.Zip;

namespace GARTARO.Filters.Core {
	public interface IFilterItem : ICloneable, System.Runtime.Serialization.ISerializable {
		FilterItemSpec Specification {
			get;
		}
		void PrepareDescription(StringBuilder text);
		void PrepareWhereCondition(int parameter_number, StringBuilder text, ITableD table, int table_number);
		void PrepareParameters(int number, ArrayList parameters);
		void PrepareParameters(int number, Hashtable parameters);
		string Title {
			get; set;
		}
		void GetMandatoryTables(Hashtable TableNames);
		string id {
			get;
		}
	}
	public interface ISubFilterItem {
		void GetFromParts(ArrayList parts, int i);
	}

	public delegate void OnModify(bool changed);
	public delegate void FilterListEventHandler(object sender, FilterListEventArgs e);

	
	public interface IStringFilter {
		CompareStringVariants CompareStringVariant{
			get;set;
		}
		string ValueToCompareWith{
			get;set;
		}
	}

	public interface ICustomFieldFilter {
		CompareStringVariants CompareStringVariant{
			get;set;
		}
		string ValueToCompareWith{
			get;set;
		}
		ICloneableSQLType CustomFieldId{
			get;set;
		}
		string Title{
			get;set;
		}
	}

	public interface IFieldValueEditor {
		IFilterItem FilterItem {
			get; set;
		}
		FilterItemSpec FilterItemSpec {
			get;set;
		}
		event OnModify FilterChanged;
		int ControlHeight {
			get;
		}
	}

	public interface IDateTimeFilter {
		CompareDateVariants CompareDateVariant{
			get;set;
		}
		DateTime Date1{
			get;set;
		}
		DateTime Date2{
			get;set;
		}
		bool Date1IsCurrent{
			get;set;
		}
		bool Date2IsCurrent{
			get;set;
		}
	}


	public interface ICloneableSQLType  : ICloneable {
		object PrepareSQLData();
	}

	public interface IFilterSpecificatorList {
		void AddSpecNode(string text, NodeTag node_tag);
		
	}

	public interface IUserFilterState {
		UserFilter UserFilterInstance {
			get;
		}
		string UserFilterType {
			get;
		}
		FilterItemsSpecs FilterSpecifications {
			get;
		}
	}

}
