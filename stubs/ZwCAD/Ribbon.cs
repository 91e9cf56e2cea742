// A stand-in of ZWCAD's ribbon API (ZwSoft.Windows) for the G-Irudia plug-in: the types hold the structure the plug-in
// builds. This host shows no ribbon (its images are WPF, which Mono lacks), so ComponentManager.Ribbon stays Nothing,
// ItemInitialized never fires and MENUBAR = 1 sends the plug-in down its toolbar path.
using System;
using System.Collections.ObjectModel;
using System.Windows.Input;
using System.Windows.Media;

namespace ZwSoft.Windows
{
    public static class ComponentManager
    {
        /// <summary>
        /// Always null in this stub, whereas ZWCAD returns its RibbonControl here once the ribbon
        /// has been created.
        /// </summary>
        public static RibbonControl Ribbon => null;
#pragma warning disable 67
        public static event EventHandler<RibbonItemEventArgs> ItemInitialized;
#pragma warning restore 67
    }

    public class RibbonItemEventArgs : EventArgs { }

    public class RibbonControl
    {
        public Collection<RibbonTab> Tabs { get; } = new Collection<RibbonTab>();
    }

    public class RibbonTab
    {
        public string Id { get; set; }
        public string Title { get; set; }
        public object Tag { get; set; }
        public bool IsActive { get; set; }
        public Collection<RibbonPanel> Panels { get; } = new Collection<RibbonPanel>();
    }

    public class RibbonPanel
    {
        public RibbonPanelSource Source { get; set; }
    }

    public class RibbonPanelSource
    {
        public string Title { get; set; }
        public object Tag { get; set; }
        public Collection<RibbonItem> Items { get; } = new Collection<RibbonItem>();
    }

    public class RibbonItem
    {
        public object Tag { get; set; }
    }

    public enum RibbonItemSize { Standard, Large }

    public class RibbonButton : RibbonItem
    {
        public string Id { get; set; }
        public string Name { get; set; }
        public string Text { get; set; }
        public string Description { get; set; }
        public object CommandParameter { get; set; }
        public ICommand CommandHandler { get; set; }
        public bool ShowText { get; set; }
        public bool ShowImage { get; set; }
        public bool ShowToolTipOnDisabled { get; set; }
        public bool IsToolTipEnabled { get; set; } = true;
        public ImageSource Image { get; set; }
        public ImageSource LargeImage { get; set; }
        public RibbonItemSize Size { get; set; }
        public System.Windows.Controls.Orientation Orientation { get; set; }
    }

    public class RibbonToggleButton : RibbonButton
    {
        public bool IsChecked { get; set; }
    }

    public class RibbonRowPanel : RibbonItem
    {
        public Collection<RibbonItem> Items { get; } = new Collection<RibbonItem>();
    }

    public class RibbonRowBreak : RibbonItem { }
}
