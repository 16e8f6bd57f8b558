/*
 * Visitor contract whose Accept method receives an INode to process.
 */
namespace App.Core2
{
	public interface IItemVisitor
	{
		void Accept(INode p0);
	}
}
