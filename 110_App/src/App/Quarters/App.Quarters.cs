/*
 * Declares a COM-visible shape enum and three small contracts: a disposable enumerator over any
 * source object, a notifier that takes an Action<int, object> callback, and a status holder with
 * getter and setter overloads.
 */
using Microsoft.CSharp.RuntimeBinder;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.IO.Compression;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Web;
namespace App.Quarters
{
    /// <summary>
    /// Members take implicit values 0 through 7, so Normal is both the default and the integer 0
    /// that COM clients see.
    /// </summary>
    [ComVisible(true)]
    public enum ShapeKind
    {
        Normal,
        NormalAlt,
        Large,
        LargeAlt,
        Extra,
        ExtraAlt,
        Maximum,
        MaximumAlt
    }

    public interface IRowEnumerator : IDisposable
    {
        IEnumerable Enumerate(object source);
    }

    public interface IChangeNotifier
    {
        void Subscribe(Action<int, object> handler);
    }

    public interface IOwnedItem
    {
        ItemStatus Status();
        void Status(ItemStatus status);
    }

}
