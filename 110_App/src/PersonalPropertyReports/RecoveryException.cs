/*
 * Exception carrying two items: the incoming entry and the existing match from the primary source,
 * which ProcessingRunner.Dispatch sets on one reused instance before throwing it.
 */
using System;
using App.Import2;

namespace PersonalPropertyReports;

public class RecoveryException : Exception
{
    private ITypeProvider primary;
    private ITypeProvider secondary;

    public RecoveryException()
    {
    }

    public ITypeProvider GetPrimary()
    {
        return primary;
    }

    public void SetPrimary(ITypeProvider item)
    {
        primary = item;
    }

    public ITypeProvider GetSecondary()
    {
        return secondary;
    }

    public void SetSecondary(ITypeProvider item)
    {
        secondary = item;
    }
}
