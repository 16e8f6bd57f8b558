/*
 * Thirty public static ListSource slots, Source01 to Source30, shared by the whole process.
 * Nothing here assigns them, so each starts null and holds whatever code stores in it. Being plain
 * fields, they are read and written directly, with no accessor or check.
 */
using System.Runtime.InteropServices;

namespace Dialogs2;

[ComVisible(true)]
public class SourceCatalog
{
	public static ListSource Source01;

	public static ListSource Source02;

	public static ListSource Source03;

	public static ListSource Source04;

	public static ListSource Source05;

	public static ListSource Source06;

	public static ListSource Source07;

	public static ListSource Source08;

	public static ListSource Source09;

	public static ListSource Source10;

	public static ListSource Source11;

	public static ListSource Source12;

	public static ListSource Source13;

	public static ListSource Source14;

	public static ListSource Source15;

	public static ListSource Source16;

	public static ListSource Source17;

	public static ListSource Source18;

	public static ListSource Source19;

	public static ListSource Source20;

	public static ListSource Source21;

	public static ListSource Source22;

	public static ListSource Source23;

	public static ListSource Source24;

	public static ListSource Source25;

	public static ListSource Source26;

	public static ListSource Source27;

	public static ListSource Source28;

	public static ListSource Source29;

	public static ListSource Source30;
}
