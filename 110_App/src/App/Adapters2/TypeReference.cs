/*
 * Holds a Type on top of ReportSettings; the constructor sets it through the setter, it can be
 * replaced later, and null is stored as given.
 */
using System;
using App.Formats2;

namespace App.Adapters2
{
	public class TypeReference : ReportSettings
	{
		[global::System.Runtime.CompilerServices.SpecialName]
		public Type GetTargetType()
		{
			return this.targetType;
		}
		[global::System.Runtime.CompilerServices.SpecialName]
		public void SetTargetType(Type type)
		{
			this.targetType = type;
		}
		public TypeReference(Type type)
		{
			this.SetTargetType(type);
		}
		private Type targetType;
	}
}
