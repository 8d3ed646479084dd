// Stand-in for MahApps.Metro (MahApps.Metro.Controls): the window and content control the parts' XAML and code name,
// as plain WPF controls without the Metro theme.
using System.Windows;
using System.Windows.Controls;

namespace MahApps.Metro.Controls
{
    /// <summary>A top-level window (the theme's chrome is not drawn).</summary>
    public class MetroWindow : Window
    {
    }

    /// <summary>A content control (the theme's transition is not played).</summary>
    public class MetroContentControl : ContentControl
    {
    }
}
