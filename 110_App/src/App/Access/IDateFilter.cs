/*
 * COM-visible filter with an on/off flag as a get/set method pair and a record source from
 * Context. Its Apply overloads take a range, with or without a date.
 */
using System;
using System.Runtime.InteropServices;

namespace App.Access
{
    [ComVisible(true)]
    public interface IDateFilter
    {
        IRecordSource Context();

        bool IsActive();

        void IsActive(bool value);

        void Apply(DateTime date, global::Contracts.IRangeSource range);

        void Apply(global::Contracts.IRangeSource range);
    }
}
