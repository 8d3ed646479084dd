/*
 * Code-behind for the category node view that adds nothing beyond InitializeComponent.
 */
using ElvaRia.Library.Api.Client;

namespace ElvaRia.LocalCache.Manager.Views
{
    /// <summary>
    /// Interaction logic for LibraryCategoryNodeView.xaml
    /// </summary>
    public partial class LibraryCategoryNodeView
    {
        public LibraryCategoryNodeView()
        {
            InitializeComponent();
           
        }      
    }
}
