/*
 * Creates packet-reports forms, handing each one the controller given to the factory's
 * constructor.
 */
using GARTARO.MassReport.Forms.Forms;
using GARTARO.MassReport.Interfaces.PacketReports;

namespace GARTARO.MassReport.Forms
{
    public class PacketReportsFormFactory
    {
        private readonly IPacketReportsController controller;
        public PacketReportsFormFactory(IPacketReportsController controller)
        {
            this.controller = controller;
        }

        /// <summary>
        /// Returns a fresh form on every call, so two calls never share a form.
        /// </summary>
        public IPacketReportsExternal Create()
        {
            return new FormPacketReports(controller);
        }
    }
}
