/*
 * Cloneable, serializable report contract that renders into a caller-supplied StringBuilder,
 * either whole or one section at a time, and loads rows into an ArrayList or a Hashtable by int
 * index.
 */
using App.Core2;
using System;
using System.Collections;
using System.Runtime.CompilerServices;
using System.Runtime.Serialization;
using System.Text;

namespace App.Storage
{
	public interface IReportBundle : ICloneable, ISerializable
	{
		[SpecialName]
		QueryNode GetSection();

		void Render(StringBuilder p0);

		void RenderSection(int p0, StringBuilder p1, RenderOptions p2, int p3);

		void LoadRows(int p0, ArrayList p1);

		void LoadMap(int p0, Hashtable p1);

		[SpecialName]
		string Owner();

		[SpecialName]
		void SetTitle(string p0);

		void Load(Hashtable p0);

		[SpecialName]
		string ResolvedType();
	}
}
