using ElvaRia.Components.Net;
using Xunit;

namespace CsTests
{
    // The browser control without an ActiveX host: its load failure reaches the host's error handler.
    public class ElvaRiaComponentsNetTests
    {
        [Fact]
        public void LoadFailureReachesAHandlerSubscribedAfterConstruction()
        {
            ElvaRiaWebBrowserErrorEventArgs heard = null;
            ElvaRiaWebBrowser browser = new ElvaRiaWebBrowser();
            browser.BrowserError += (sender, e) => heard = e;

            Assert.Equal(ElvaRiaWebBrowserState.NoneLoaded | ElvaRiaWebBrowserState.ActiveXControlError, heard.BrowserState);
            Assert.NotNull(heard.ErrorException);
        }
    }
}
