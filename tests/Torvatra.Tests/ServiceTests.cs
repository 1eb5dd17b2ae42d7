using System.Collections.Generic;
using Melrovex.Common;
using TORVATRA.Driver.Interface;
using Xunit;

namespace Torvatra.Tests
{
    [Collection("service")]
    public class ServiceTests
    {
        private readonly ServiceFixture mService;

        public ServiceTests(ServiceFixture service)
        {
            mService = service;
        }

        [Fact]
        public void FacadeReachesTheServiceAndListsTheInstalledModels()
        {
            string operationId = mService.Facade.GetLocalIndex("en-GB");

            Assert.True(OperationState.FinishedWithSuccess == mService.Wait(operationId), string.Join("; ", mService.Facade.GetOperationMessages(operationId)));
            Assert.Empty(mService.Facade.GetLocalModelsList());
        }
    }
}
