/*
 * Decides, for each library model, whether its tree node is checkable, enabled and visible, and
 * whether it shows details.
 */
using ElvaRia.LocalCache.Manager.Models;

namespace ElvaRia.LocalCache.Manager.Interfaces
{
    interface ILibraryTreeNodeDisplayController
    {
        bool? IsCheckable(LibraryBaseData model);
        bool IsEnabled(LibraryBaseData model);
        bool IsVisible(LibraryBaseData model);
        bool AreDetailsVisible(LibraryBaseData model);
    }
}
