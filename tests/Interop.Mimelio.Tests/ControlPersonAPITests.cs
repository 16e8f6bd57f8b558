using System;
using System.Configuration;
using Interop.Mimelio.Subsidiary;
using Interop.Mimelio.Subsidiary.Model;
using VendorServices;
using Xunit;

namespace Interop.Mimelio.Tests
{
    /// <summary>
    /// Collecting control persons: the register server (here the local stand-in) answers with task
    /// data, which the client hands its callers as the task exception they act on.
    /// </summary>
    public class ControlPersonAPITests
    {
        // The stand-in listens where the test's setting (App.config) points the client.
        private static Server StartRegister()
        {
            return new Server(new Uri(ConfigurationManager.AppSettings[typeof(ControlPersonAPI).FullName + ".base-url"]).Port);
        }

        [Fact]
        public void Unknown_organization_answer_reaches_the_caller_as_not_found()
        {
            using (StartRegister())
            {
                var api = new ControlPersonAPI("token");

                var error = Assert.Throws<ControlPersonTaskDataException>(() => api.Create("1027700132195", "7707083893"));

                Assert.True(api.IsOrganizationNotFoundError(error.TaskData));
            }
        }

        [Fact]
        public void Task_ended_with_error_reaches_the_caller_with_its_status()
        {
            using (StartRegister())
            {
                var error = Assert.Throws<ControlPersonTaskDataException>(() => new ControlPersonAPI("token").GetTaskStatus(7));

                Assert.Equal(ControlPersonTaskStatuses.Error, error.TaskData.StatusId);
            }
        }
    }
}
