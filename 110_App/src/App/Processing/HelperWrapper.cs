/*
 * Plain ComWrapperBase exposed as IComHelper, adding no members of its own.
 */
using App.Csv;
using Contracts;

namespace App.Processing;

internal class HelperWrapper : ComWrapperBase, IComHelper
{
    public HelperWrapper(object parent)
	: base(parent)
    {

    }
}
