// Stand-in for the SandDock docking controls (TD.SandDock) as the MediaInfoEditor designer sets them:
// plain, the document container is a TabControl and each dock control one of its TabPages.
using System;
using System.Windows.Forms;

namespace TD.SandDock
{
    public class SandDockManager { }

    public class DocumentContainer : TabControl
    {
        public Guid Guid { get; set; }
        public SandDockManager Manager { get; set; }
        public Rendering.Office2003Renderer Renderer { get; set; }

        // The layout names the page shown first.
        LayoutSystemBase layout;
        public LayoutSystemBase LayoutSystem
        {
            get { return layout; }
            set { layout = value; DockControl shown = value.SelectedControl; if (shown != null) SelectedTab = shown; }
        }
    }

    public class DockControl : TabPage
    {
        public Guid Guid { get; set; }
        public bool Closable { get; set; }
        public bool Collapsible { get; set; }
    }

    public abstract class LayoutSystemBase
    {
        internal abstract DockControl SelectedControl { get; }
    }

    public class SplitLayoutSystem : LayoutSystemBase
    {
        readonly LayoutSystemBase[] parts;
        public SplitLayoutSystem(int width, int height, Orientation orientation, LayoutSystemBase[] layoutSystems) { parts = layoutSystems; }
        internal override DockControl SelectedControl
        {
            get { foreach (LayoutSystemBase part in parts) if (part.SelectedControl != null) return part.SelectedControl; return null; }
        }
    }

    public class DocumentLayoutSystem : LayoutSystemBase
    {
        readonly DockControl selected;
        /// <summary>
        /// Only the selected control is kept, and the sizes and controls are ignored, whereas
        /// SandDock's layout holds and sizes its controls.
        /// </summary>
        public DocumentLayoutSystem(int width, int height, DockControl[] controls, DockControl selectedControl) { selected = selectedControl; }
        internal override DockControl SelectedControl { get { return selected; } }
    }

    namespace Rendering
    {
        public class Office2003Renderer { }
    }
}
