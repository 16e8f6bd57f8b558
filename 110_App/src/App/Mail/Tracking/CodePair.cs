/*
 * Pairs two strings and renders them as one line, joined by a fixed separator from the string
 * table.
 */
using App.Resources;
using System;

namespace App.Mail.Tracking
{
	internal class CodePair
	{
		private string first;

		private string second;

		[global::System.Runtime.CompilerServices.SpecialName]
		public string GetFirst()
		{
			return this.first;
		}

		[global::System.Runtime.CompilerServices.SpecialName]
		public void SetFirst(string value)
		{
			this.first = value;
		}

		[global::System.Runtime.CompilerServices.SpecialName]
		public string GetSecond()
		{
			return this.second;
		}

		[global::System.Runtime.CompilerServices.SpecialName]
		public void SetSecond(string value)
		{
			this.second = value;
		}

		public override string ToString()
		{
			// Null parts join as empty text, and Trim then removes any commas or spaces left at
			// either end of the joined result.
			return (this.GetFirst() + StringTable.LocalText487() + this.GetSecond()).Trim(',', ' ');
		}
	}
}
