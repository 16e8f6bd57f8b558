/*
 * Cloneable source whose GetObject returns an untyped object.
 */
using System;

namespace App.Storage
{
	public interface IObjectSource : ICloneable
	{
		object GetObject();
	}
}
