namespace CreditorRegistry
{
	using System;
	using System.Data;
	using System.Diagnostics;

	public partial class ManagerProcedureDataSet : DataSet
	{

		public partial class ManagerProcedureRow : DataRow
		{
			[System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"), DebuggerNonUserCode]
			public bool IsColumn01Null()
			{
				return IsNull(columnNames.TextValue1Column);
			}

			[System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"), DebuggerNonUserCode]
			public void SetColumn01ToNull()
			{
				base[columnNames.TextValue1Column] = Convert.DBNull;
			}

			[System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"), DebuggerNonUserCode]
			public bool IsColumn02Null()
			{
				return IsNull(columnNames.DateValue4Column);
			}

			[System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"), DebuggerNonUserCode]
			public void SetColumn02ToNull()
			{
				base[columnNames.DateValue4Column] = Convert.DBNull;
			}

			[System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"), DebuggerNonUserCode]
			public bool IsColumn03Null()
			{
				return IsNull(columnNames.DateValue5Column);
			}

			[System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"), DebuggerNonUserCode]
			public void SetColumn03ToNull()
			{
				base[columnNames.DateValue5Column] = Convert.DBNull;
			}

			[System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"), DebuggerNonUserCode]
			public bool IsColumn04Null()
			{
				return IsNull(columnNames.DateValue6Column);
			}

			[System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"), DebuggerNonUserCode]
			public void SetColumn04ToNull()
			{
				base[columnNames.DateValue6Column] = Convert.DBNull;
			}

			[System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"), DebuggerNonUserCode]
			public bool IsColumn05Null()
			{
				return IsNull(columnNames.IdentifierValue2Column);
			}

			[System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"), DebuggerNonUserCode]
			public void SetColumn05ToNull()
			{
				base[columnNames.IdentifierValue2Column] = Convert.DBNull;
			}

			[System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"), DebuggerNonUserCode]
			public bool IsColumn06Null()
			{
				return IsNull(columnNames.FlagValue1Column);
			}

			[System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"), DebuggerNonUserCode]
			public void SetColumn06ToNull()
			{
				base[columnNames.FlagValue1Column] = Convert.DBNull;
			}

			[System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"), DebuggerNonUserCode]
			public bool IsColumn07Null()
			{
				return IsNull(columnNames.TextValue2Column);
			}

			[System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"), DebuggerNonUserCode]
			public void SetColumn07ToNull()
			{
				base[columnNames.TextValue2Column] = Convert.DBNull;
			}

			[System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"), DebuggerNonUserCode]
			public bool IsColumn08Null()
			{
				return IsNull(columnNames.IdentifierValue3Column);
			}

			[System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"), DebuggerNonUserCode]
			public void SetColumn08ToNull()
			{
				base[columnNames.IdentifierValue3Column] = Convert.DBNull;
			}

			[System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"), DebuggerNonUserCode]
			public bool IsColumn09Null()
			{
				return IsNull(columnNames.TextValue3Column);
			}

			[System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"), DebuggerNonUserCode]
			public void SetColumn09ToNull()
			{
				base[columnNames.TextValue3Column] = Convert.DBNull;
			}

			[System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"), DebuggerNonUserCode]
			public bool IsColumn10Null()
			{
				return IsNull(columnNames.TextValue4Column);
			}

			[System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"), DebuggerNonUserCode]
			public void SetColumn10ToNull()
			{
				base[columnNames.TextValue4Column] = Convert.DBNull;
			}

			[System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"), DebuggerNonUserCode]
			public bool IsColumn11Null()
			{
				return IsNull(columnNames.IdentifierValue4Column);
			}

			[System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"), DebuggerNonUserCode]
			public void SetColumn11ToNull()
			{
				base[columnNames.IdentifierValue4Column] = Convert.DBNull;
			}

			[System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"), DebuggerNonUserCode]
			public bool IsColumn12Null()
			{
				return IsNull(columnNames.AmountValue1Column);
			}

			[System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"), DebuggerNonUserCode]
			public void SetColumn12ToNull()
			{
				base[columnNames.AmountValue1Column] = Convert.DBNull;
			}

			[System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"), DebuggerNonUserCode]
			public bool IsColumn13Null()
			{
				return IsNull(columnNames.DateValue7Column);
			}

			[System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"), DebuggerNonUserCode]
			public void SetColumn13ToNull()
			{
				base[columnNames.DateValue7Column] = Convert.DBNull;
			}

			[System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"), DebuggerNonUserCode]
			public bool IsColumn14Null()
			{
				return IsNull(columnNames.TextValue5Column);
			}

			[System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"), DebuggerNonUserCode]
			public void SetColumn14ToNull()
			{
				base[columnNames.TextValue5Column] = Convert.DBNull;
			}

			[System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"), DebuggerNonUserCode]
			public bool IsColumn15Null()
			{
				return IsNull(columnNames.DateValue8Column);
			}

			[System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"), DebuggerNonUserCode]
			public void SetColumn15ToNull()
			{
				base[columnNames.DateValue8Column] = Convert.DBNull;
			}

			[System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"), DebuggerNonUserCode]
			public bool IsColumn16Null()
			{
				return IsNull(columnNames.DateValue9Column);
			}

			[System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"), DebuggerNonUserCode]
			public void SetColumn16ToNull()
			{
				base[columnNames.DateValue9Column] = Convert.DBNull;
			}

			[System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"), DebuggerNonUserCode]
			public bool IsColumn17Null()
			{
				return IsNull(columnNames.DateValue10Column);
			}

			[System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"), DebuggerNonUserCode]
			public void SetColumn17ToNull()
			{
				base[columnNames.DateValue10Column] = Convert.DBNull;
			}

			[System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"), DebuggerNonUserCode]
			public bool IsColumn18Null()
			{
				return IsNull(columnNames.IdentifierValue5Column);
			}

			[System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"), DebuggerNonUserCode]
			public void SetColumn18ToNull()
			{
				base[columnNames.IdentifierValue5Column] = Convert.DBNull;
			}

			[System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"), DebuggerNonUserCode]
			public bool IsColumn19Null()
			{
				return IsNull(columnNames.TextValue6Column);
			}

			[System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"), DebuggerNonUserCode]
			public void SetColumn19ToNull()
			{
				base[columnNames.TextValue6Column] = Convert.DBNull;
			}

			[System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"), DebuggerNonUserCode]
			public bool IsColumn20Null()
			{
				return IsNull(columnNames.IdentifierValue6Column);
			}

			[System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"), DebuggerNonUserCode]
			public void SetColumn20ToNull()
			{
				base[columnNames.IdentifierValue6Column] = Convert.DBNull;
			}

			[System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"), DebuggerNonUserCode]
			public bool IsColumn21Null()
			{
				return IsNull(columnNames.TextValue7Column);
			}

			[System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"), DebuggerNonUserCode]
			public void SetColumn21ToNull()
			{
				base[columnNames.TextValue7Column] = Convert.DBNull;
			}

			[System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"), DebuggerNonUserCode]
			public bool IsColumn22Null()
			{
				return IsNull(columnNames.TextValue8Column);
			}

			[System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"), DebuggerNonUserCode]
			public void SetColumn22ToNull()
			{
				base[columnNames.TextValue8Column] = Convert.DBNull;
			}

			[System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"), DebuggerNonUserCode]
			public bool IsColumn23Null()
			{
				return IsNull(columnNames.TextValue9Column);
			}

			[System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"), DebuggerNonUserCode]
			public void SetColumn23ToNull()
			{
				base[columnNames.TextValue9Column] = Convert.DBNull;
			}

			[System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"), DebuggerNonUserCode]
			public bool IsColumn24Null()
			{
				return IsNull(columnNames.TextValue10Column);
			}

			[System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"), DebuggerNonUserCode]
			public void SetColumn24ToNull()
			{
				base[columnNames.TextValue10Column] = Convert.DBNull;
			}

			[System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"), DebuggerNonUserCode]
			public bool IsColumn25Null()
			{
				return IsNull(columnNames.TextValue11Column);
			}

			[System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"), DebuggerNonUserCode]
			public void SetColumn25ToNull()
			{
				base[columnNames.TextValue11Column] = Convert.DBNull;
			}

			[System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"), DebuggerNonUserCode]
			public bool IsColumn26Null()
			{
				return IsNull(columnNames.TextValue12Column);
			}

			[System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"), DebuggerNonUserCode]
			public void SetColumn26ToNull()
			{
				base[columnNames.TextValue12Column] = Convert.DBNull;
			}

			[System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"), DebuggerNonUserCode]
			public bool IsColumn27Null()
			{
				return IsNull(columnNames.IdentifierValue7Column);
			}

			[System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"), DebuggerNonUserCode]
			public void SetColumn27ToNull()
			{
				base[columnNames.IdentifierValue7Column] = Convert.DBNull;
			}

			[System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"), DebuggerNonUserCode]
			public bool IsColumn28Null()
			{
				return IsNull(columnNames.DateValue11Column);
			}

			[System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"), DebuggerNonUserCode]
			public void SetColumn28ToNull()
			{
				base[columnNames.DateValue11Column] = Convert.DBNull;
			}

			[System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"), DebuggerNonUserCode]
			public bool IsColumn29Null()
			{
				return IsNull(columnNames.DateValue12Column);
			}

			[System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"), DebuggerNonUserCode]
			public void SetColumn29ToNull()
			{
				base[columnNames.DateValue12Column] = Convert.DBNull;
			}

			[System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"), DebuggerNonUserCode]
			public bool IsColumn30Null()
			{
				return IsNull(columnNames.TextValue13Column);
			}

			[System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"), DebuggerNonUserCode]
			public void SetColumn30ToNull()
			{
				base[columnNames.TextValue13Column] = Convert.DBNull;
			}

			[System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"), DebuggerNonUserCode]
			public bool IsColumn31Null()
			{
				return IsNull(columnNames.TextValue14Column);
			}

			[System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"), DebuggerNonUserCode]
			public void SetColumn31ToNull()
			{
				base[columnNames.TextValue14Column] = Convert.DBNull;
			}

			[System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"), DebuggerNonUserCode]
			public bool IsColumn32Null()
			{
				return IsNull(columnNames.TextValue15Column);
			}

			[System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"), DebuggerNonUserCode]
			public void SetColumn32ToNull()
			{
				base[columnNames.TextValue15Column] = Convert.DBNull;
			}

			[System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"), DebuggerNonUserCode]
			public bool IsColumn33Null()
			{
				return IsNull(columnNames.TextValue16Column);
			}

			[System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"), DebuggerNonUserCode]
			public void SetColumn33ToNull()
			{
				base[columnNames.TextValue16Column] = Convert.DBNull;
			}

			[System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"), DebuggerNonUserCode]
			public bool IsColumn34Null()
			{
				return IsNull(columnNames.TextValue17Column);
			}

			[System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"), DebuggerNonUserCode]
			public void SetColumn34ToNull()
			{
				base[columnNames.TextValue17Column] = Convert.DBNull;
			}

			[System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"), DebuggerNonUserCode]
			public bool IsColumn35Null()
			{
				return IsNull(columnNames.Column01);
			}

			[System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"), DebuggerNonUserCode]
			public void SetColumn35ToNull()
			{
				base[columnNames.Column01] = Convert.DBNull;
			}

			[System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"), DebuggerNonUserCode]
			public bool IsColumn36Null()
			{
				return IsNull(columnNames.Column02);
			}

			[System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"), DebuggerNonUserCode]
			public void SetColumn36ToNull()
			{
				base[columnNames.Column02] = Convert.DBNull;
			}

			[System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"), DebuggerNonUserCode]
			public bool IsColumn37Null()
			{
				return IsNull(columnNames.Column03);
			}

			[System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"), DebuggerNonUserCode]
			public void SetColumn37ToNull()
			{
				base[columnNames.Column03] = Convert.DBNull;
			}

			[System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"), DebuggerNonUserCode]
			public bool IsColumn38Null()
			{
				return IsNull(columnNames.Column04);
			}

			[System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"), DebuggerNonUserCode]
			public void SetColumn38ToNull()
			{
				base[columnNames.Column04] = Convert.DBNull;
			}

			[System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"), DebuggerNonUserCode]
			public bool IsColumn39Null()
			{
				return IsNull(columnNames.Column05);
			}

			[System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"), DebuggerNonUserCode]
			public void SetColumn39ToNull()
			{
				base[columnNames.Column05] = Convert.DBNull;
			}

			[System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"), DebuggerNonUserCode]
			public bool IsColumn40Null()
			{
				return IsNull(columnNames.Column06);
			}

			[System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"), DebuggerNonUserCode]
			public void SetColumn40ToNull()
			{
				base[columnNames.Column06] = Convert.DBNull;
			}

			[System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"), DebuggerNonUserCode]
			public bool IsColumn41Null()
			{
				return IsNull(columnNames.Column07);
			}

			[System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"), DebuggerNonUserCode]
			public void SetColumn41ToNull()
			{
				base[columnNames.Column07] = Convert.DBNull;
			}

			[System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"), DebuggerNonUserCode]
			public bool IsColumn42Null()
			{
				return IsNull(columnNames.Column08);
			}

			[System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"), DebuggerNonUserCode]
			public void SetColumn42ToNull()
			{
				base[columnNames.Column08] = Convert.DBNull;
			}

			[System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"), DebuggerNonUserCode]
			public bool IsColumn43Null()
			{
				return IsNull(columnNames.Column09);
			}

			[System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"), DebuggerNonUserCode]
			public void SetColumn43ToNull()
			{
				base[columnNames.Column09] = Convert.DBNull;
			}

			[System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"), DebuggerNonUserCode]
			public bool IsColumn44Null()
			{
				return IsNull(columnNames.Column10);
			}

			[System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"), DebuggerNonUserCode]
			public void SetColumn44ToNull()
			{
				base[columnNames.Column10] = Convert.DBNull;
			}

			[System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"), DebuggerNonUserCode]
			public bool IsColumn45Null()
			{
				return IsNull(columnNames.Column11);
			}

			[System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"), DebuggerNonUserCode]
			public void SetColumn45ToNull()
			{
				base[columnNames.Column11] = Convert.DBNull;
			}

			[System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"), DebuggerNonUserCode]
			public bool IsColumn46Null()
			{
				return IsNull(columnNames.Column12);
			}

			[System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"), DebuggerNonUserCode]
			public void SetColumn46ToNull()
			{
				base[columnNames.Column12] = Convert.DBNull;
			}

			[System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"), DebuggerNonUserCode]
			public bool IsColumn47Null()
			{
				return IsNull(columnNames.Column13);
			}

			[System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"), DebuggerNonUserCode]
			public void SetColumn47ToNull()
			{
				base[columnNames.Column13] = Convert.DBNull;
			}

			[System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"), DebuggerNonUserCode]
			public bool IsColumn48Null()
			{
				return IsNull(columnNames.Column14);
			}

			[System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"), DebuggerNonUserCode]
			public void SetColumn48ToNull()
			{
				base[columnNames.Column14] = Convert.DBNull;
			}

			[System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"), DebuggerNonUserCode]
			public bool IsColumn49Null()
			{
				return IsNull(columnNames.Column15);
			}

			[System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"), DebuggerNonUserCode]
			public void SetColumn49ToNull()
			{
				base[columnNames.Column15] = Convert.DBNull;
			}

			[System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"), DebuggerNonUserCode]
			public bool IsColumn50Null()
			{
				return IsNull(columnNames.Column16);
			}

			[System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"), DebuggerNonUserCode]
			public void SetColumn50ToNull()
			{
				base[columnNames.Column16] = Convert.DBNull;
			}

			[System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"), DebuggerNonUserCode]
			public bool IsColumn51Null()
			{
				return IsNull(columnNames.Column17);
			}

			[System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"), DebuggerNonUserCode]
			public void SetColumn51ToNull()
			{
				base[columnNames.Column17] = Convert.DBNull;
			}

			[System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"), DebuggerNonUserCode]
			public bool IsColumn52Null()
			{
				return IsNull(columnNames.Column18);
			}

			[System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"), DebuggerNonUserCode]
			public void SetColumn52ToNull()
			{
				base[columnNames.Column18] = Convert.DBNull;
			}

			[System.CodeDom.Compiler.GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"), DebuggerNonUserCode]
			public bool IsColumn53Null()
			{
				return IsNull(columnNames.Column19);
			}
		}
	}
}
