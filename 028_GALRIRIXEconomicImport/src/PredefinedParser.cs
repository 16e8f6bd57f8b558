using OBVEVO.Common.CS;

namespace GALRIRIX.Economic.Import
{
}
