/*
 * Manager registration types numbered from 1, so the default value 0 names none of them.
 */
namespace GARTARO.ServerLicense.Ralt
{
    public enum RaltManagerRegType
    {
        ByEfrsb = 1,
        TestManager = 2,
        NewManager = 3,
    }
}
