using TalbeNia.Controller;
using Xunit;

namespace TalbeNia.Tests
{
    public class RemoconTests
    {
        [Fact]
        public void SetTemperatureStepsWithin18To30()
        {
            RemoconController remocon = new RemoconController();
            Assert.Equal(25, remocon.SetTempUp(24));
            Assert.Equal(23, remocon.SetTempDown(24));
            Assert.Equal(30, remocon.SetTempUp(30));
            Assert.Equal(18, remocon.SetTempDown(18));
            // No unit shown: the panel holds 0.
            Assert.Equal(18, remocon.SetTempUp(0));
            Assert.Equal(18, remocon.SetTempDown(0));
        }
    }
}
