/*
 * Converts both ways between RelativePersonModel and a type T that has a public parameterless
 * constructor.
 */
using GARTARO.Debtor.Seed.Model;

namespace GARTARO.Debtor.Seed.Interfaces

{
    public interface IRelativePersonAdapter<T> where T : class, new()

    {
        RelativePersonModel MapToRelativePerson(T fromModel, RelativePersonModel toModel = null);
        T MapFromRelativePerson(RelativePersonModel fromModel, T toModel = null);
    }
}
