/*
 * Runs a program with arguments, returning exit code, standard output and error.
 */
namespace valvinia.evrono.Interfaces.GOSTFunc
{
    public interface IProcessRunner
    {
        (int ExitCode, string StdOut, string StdErr) Run(string file, string args);
    }
}
