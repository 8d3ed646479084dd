/*
 * Code-behind for the main error message view that does nothing beyond InitializeComponent.
 */
using ElvaRia.LocalCache.Manager.Properties;

namespace ElvaRia.LocalCache.Manager.Views
{
    /// <summary>
    /// Interaction logic for MainErrorMessageView.xaml
    /// </summary>
    public partial class MainErrorMessageView
    {
        public MainErrorMessageView()
        {
            InitializeComponent();
        }
    }
}
