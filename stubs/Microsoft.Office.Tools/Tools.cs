// Stand-in for the Visual Studio Tools for Office runtime (not served; Office hosts add-ins, and there is no
// Office here): the add-in base class, its factory and the ribbon controls, kept as plain objects so that an
// add-in can be created, started and driven by a host program, and its ribbon buttons clicked.
using System;
using System.Collections.Generic;
using System.Linq;
using Microsoft.Office.Core;

namespace Microsoft.Office.Tools
{
    // The base of an add-in's generated ThisAddIn class: the host starts and shuts it down.
    public abstract class AddInBase
    {
        public event EventHandler Startup;
        public event EventHandler Shutdown;

        public void OnStartup() { Startup?.Invoke(this, EventArgs.Empty); }
        public void OnShutdown() { Shutdown?.Invoke(this, EventArgs.Empty); }

        // What Office asks of the add-in: its ribbons (before startup) and its automation object (COMAddIn.Object).
        protected virtual Microsoft.Office.Tools.Ribbon.RibbonBase[] CreateRibbonObjects() { return new Microsoft.Office.Tools.Ribbon.RibbonBase[0]; }
        protected virtual object RequestComAddInAutomationService() { return null; }
        public Microsoft.Office.Tools.Ribbon.RibbonBase[] GetRibbons() { return CreateRibbonObjects(); }
        public object GetAutomationObject() { return RequestComAddInAutomationService(); }
    }
}

namespace Microsoft.Office.Tools.Excel
{
    // Globals.Factory of an Excel add-in.
    public class ApplicationFactory
    {
        public Microsoft.Office.Tools.Ribbon.RibbonFactory GetRibbonFactory() { return new Microsoft.Office.Tools.Ribbon.RibbonFactory(); }
    }
}

namespace Microsoft.VisualStudio.Tools.Applications.Runtime
{
    // Nothing uses the attribute; it holds the namespace that the add-in's ExcelEngine.CalibrationColumns.cs names in a using.
    [AttributeUsage(AttributeTargets.Class)]
    public sealed class StartupObjectAttribute : Attribute { }
}

namespace Microsoft.Office.Tools.Ribbon
{
    public class RibbonControlEventArgs : EventArgs
    {
        public RibbonControlEventArgs(RibbonControl control) { Control = control; }
        public RibbonControl Control { get; private set; }
    }

    public class RibbonUIEventArgs : EventArgs { }

    public delegate void RibbonControlEventHandler(object sender, RibbonControlEventArgs e);
    public delegate void RibbonUIEventHandler(object sender, RibbonUIEventArgs e);

    public abstract class RibbonComponent
    {
        public string Name { get; set; }
        public void SuspendLayout() { }
        public void ResumeLayout(bool performLayout) { }
        public void PerformLayout() { }
    }

    public abstract class RibbonControl : RibbonComponent
    {
        public bool Enabled { get; set; } = true;
        public bool Visible { get; set; } = true;
        public string Label { get; set; }
        public string ScreenTip { get; set; }
    }

    public class RibbonButton : RibbonControl
    {
        public event RibbonControlEventHandler Click;
        public RibbonControlSize ControlSize { get; set; }
        public System.Drawing.Image Image { get; set; }
        public string ImageName { get; set; }
        public string OfficeImageId { get; set; }
        public bool ShowImage { get; set; }

        // What Office does when the user clicks the button.
        public void PerformClick() { if (Enabled) Click?.Invoke(this, new RibbonControlEventArgs(this)); }
    }

    public class RibbonMenu : RibbonControl
    {
        public IList<RibbonControl> Items { get; } = new List<RibbonControl>();
        public RibbonControlSize ControlSize { get; set; }
        public System.Drawing.Image Image { get; set; }
        public string OfficeImageId { get; set; }
        public bool ShowImage { get; set; }
    }

    public class RibbonLabel : RibbonControl { }
    public class RibbonSeparator : RibbonControl { }

    public class RibbonGroup : RibbonControl
    {
        public IList<RibbonControl> Items { get; } = new List<RibbonControl>();
    }

    public class RibbonTab : RibbonControl
    {
        public IList<RibbonGroup> Groups { get; } = new List<RibbonGroup>();
    }

    public class RibbonFactory
    {
        public RibbonTab CreateRibbonTab() { return new RibbonTab(); }
        public RibbonGroup CreateRibbonGroup() { return new RibbonGroup(); }
        public RibbonButton CreateRibbonButton() { return new RibbonButton(); }
        public RibbonMenu CreateRibbonMenu() { return new RibbonMenu(); }
        public RibbonLabel CreateRibbonLabel() { return new RibbonLabel(); }
        public RibbonSeparator CreateRibbonSeparator() { return new RibbonSeparator(); }
    }

    public abstract class RibbonBase : RibbonComponent, IDisposable
    {
        protected RibbonBase(RibbonFactory factory) { Factory = factory; }
        public RibbonFactory Factory { get; private set; }
        public string RibbonType { get; set; }
        public IList<RibbonTab> Tabs { get; } = new List<RibbonTab>();
        public event RibbonUIEventHandler Load;

        // What Office does when it shows the ribbon.
        public void OnLoad() { Load?.Invoke(this, new RibbonUIEventArgs()); }

        public void Dispose() { Dispose(true); }
        protected virtual void Dispose(bool disposing) { }
    }

    // The add-in's ribbons, created through the factory and found by type.
    public abstract class RibbonCollectionBase
    {
        private readonly List<RibbonBase> _ribbons = new List<RibbonBase>();
        protected RibbonCollectionBase(RibbonFactory factory) { Factory = factory; }
        public RibbonFactory Factory { get; private set; }
        public void Add(RibbonBase ribbon) { _ribbons.Add(ribbon); }
        protected T GetRibbon<T>() where T : RibbonBase { return _ribbons.OfType<T>().FirstOrDefault(); }
    }
}
