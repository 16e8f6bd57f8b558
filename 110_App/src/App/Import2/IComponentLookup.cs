/*
 * Gives all InputControl components, or the one found for a given Type.
 */
using System;

namespace App.Import2
{
    public interface IComponentLookup
    {
        InputControl[] Components();

        InputControl Find(Type type);
    }
}
