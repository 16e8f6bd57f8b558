/*
 * Builds the welrinix base module with this namespace's DocumentGenerator, AddressProvider and a
 * FunctionMarker that reports through the given datamart sender.
 */
using valvinia.mod.welrinix.bind_gartaro;
using Interop.Datamart;
using OBVEVO.Common;

namespace valvinia.mod.welrinix.binded
{
    public class Module : valvinia.mod.welrinix.Module
    {
        public Module(string connectionString, IDatamartSender datamartSender)
            : base(connectionString,
                  new DocumentGenerator(),
                  new AddressProvider(),
                  new FunctionMarker(datamartSender))
        {
        }
    }
}
