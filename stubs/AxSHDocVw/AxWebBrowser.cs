// Stand-in for AxSHDocVw.AxWebBrowser, the Internet Explorer ActiveX control: a plain control with
// the members fQuickHelp's designer and code use. It shows no page; Navigate keeps the address as Text.
using System.ComponentModel;
using System.Windows.Forms;

namespace AxSHDocVw
{
    public class AxWebBrowser : Control, ISupportInitialize
    {
        public AxHost.State OcxState { get; set; }
        public ContainerControl ContainingControl { get; set; }
        public void BeginInit() { }
        public void EndInit() { }
        public void Navigate(string URL) { Text = URL; }
    }
}
