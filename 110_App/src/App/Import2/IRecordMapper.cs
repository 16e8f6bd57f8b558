/*
 * Maps a node from a source type provider to a target one and returns an ITypeProvider.
 */
namespace App.Import2
{
    public interface IRecordMapper
    {
        ITypeProvider Map(global::App.Core2.INode node, ITypeProvider source, ITypeProvider target);
    }
}
