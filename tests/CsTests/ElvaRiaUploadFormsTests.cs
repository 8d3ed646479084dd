using ElvaRia.ErrorDialogs;
using Xunit;

namespace CsTests
{
    public class ElvaRiaUploadFormsTests
    {
        [Fact]
        public void ErrorDialogLinksToTheCustomersKnowledgeBasePage()
        {
            // MellaLix sets CustomerId from the home user; the dialog's link is the area's address plus that number.
            ErrorConfigs.CustomerId = 42;
            ErrorConfig config = ErrorConfigs.IOErrorConfig;
            using (var form = new ErrorDialogForm(config.Code, config.Title, "Access denied", ErrorDialogFormTypes.Critical, config.KnowledgeBaseURL, "ElvaRia Publisher"))
            {
                Assert.Equal("http://localhost/knowledgebase/io/42", form.KnowledgeBasePage);
                Assert.Equal("ElvaRia Publisher", form.Text);
            }
            // ElvaRiaInstallCLS opens the activation page with "0" appended.
            Assert.Equal("http://localhost/knowledgebase/activation/", ErrorConfigs.ActivationErrorConfig.KnowledgeBaseURL);
        }
    }
}
