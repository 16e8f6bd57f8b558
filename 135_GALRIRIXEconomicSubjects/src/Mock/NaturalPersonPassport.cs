/*
 * Stores a passport's series, number, issue date and issuer. Strings start empty and the issue
 * date starts at DateTime.MinValue, so an unset passport reads as values rather than nulls.
 * NaturalPerson creates it on first read.
 */
using System;
using OBVEVO.Common.CS;
using OBVEVO.Common.CS.BLL;
using GALRIRIX.Economic.Subjects;
using GALRIRIX.Economic.Subjects.NumberingProcessor;
using System.ComponentModel;

namespace GALRIRIX.Economic.Subjects.Mock
{
	public class NaturalPersonPassport : INaturalPersonPassportInfo
	{
		#region INaturalPersonPassportInfo Members

		private string m_Series = "";
		[Localizable(true)]
		public string Series
		{
			get 
			{
				return m_Series;
			}
			set 
			{
				m_Series = value;
			}
		}

		private string m_Number = "";
		[Localizable(true)]
		public string Number
		{
			get 
			{
				return m_Number;
			}
			set 
			{
				m_Number = value;
			}
		}

		/// <summary>
		/// Nullable, yet set to DateTime.MinValue at the start; null appears only when assigned.
		/// </summary>
		private DateTime? m_DateOfIssuance = DateTime.MinValue;
		[Localizable(true)]
		public DateTime? DateOfIssuance
		{
			get 
			{
				return m_DateOfIssuance;
			}
			set 
			{
				m_DateOfIssuance = value;
			}
		}

		private string m_WhoIssued = "";
		[Localizable(true)]
		public string WhoIssued
		{
			get 
			{
				return m_WhoIssued;
			}
			set 
			{
				m_WhoIssued = value;
			}
		}
        #endregion
	}
}
