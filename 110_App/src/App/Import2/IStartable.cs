/*
 * Anything that can be started and stopped through two parameterless calls.
 */
namespace App.Import2
{
    public interface IStartable
    {
        void Start();

        void Stop();
    }
}
