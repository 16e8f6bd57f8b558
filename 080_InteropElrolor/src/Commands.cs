/*
 * Declares the Commands type, whose constructor and static Login method have empty bodies.
 */
namespace Interop.Elrolor
{
    public class Commands
    {
        public Commands()
        {
        }

        public static void Login()
        {

        }
    }
}
