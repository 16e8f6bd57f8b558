/*
 * One method, GetErrorCount, which returns a System.Type.
 */
using System;

namespace App.Import2
{
    public interface ITypeProvider
    {
        Type GetErrorCount();
    }
}
