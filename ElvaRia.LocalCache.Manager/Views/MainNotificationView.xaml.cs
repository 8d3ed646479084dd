namespace ElvaRia.LocalCache.Manager.Views
{
    /// <summary>
    /// Interaction logic for MainNotificationView.xaml
    /// </summary>
    public partial class MainNotificationView
    {
        /// <summary>
        /// Only loads the XAML. No other setup happens here.
        /// </summary>
        public MainNotificationView()
        {
            InitializeComponent();
        }
    }
}
