// Stand-in for Internet Explorer's shell automation (SHDocVw) and HTML document (mshtml) types, which are not
// to be had here: only the members that 015_VeltaRa/Online.cs calls. No browser runs, so the shell's window
// list is empty. Compiled into VeltaRa, as the embedded interop types were; mshtml.IHTMLElement is VeltaRa's own.
using System.Collections;

namespace SHDocVw
{
    /// <summary>The shell's open windows: none here.</summary>
    public class ShellWindows : IEnumerable
    {
        private readonly ArrayList windows = new ArrayList();

        public IEnumerator GetEnumerator()
        {
            return windows.GetEnumerator();
        }
    }

    /// <summary>One browser window: its address and its page.</summary>
    public class InternetExplorer
    {
        public string LocationURL { get; set; }
        public object Document { get; set; }
    }
}

namespace mshtml
{
    /// <summary>A page shown in a browser window.</summary>
    public class HTMLDocument
    {
        private readonly Hashtable elements = new Hashtable();

        public IHTMLElement getElementById(string v)
        {
            return (IHTMLElement) elements[v];
        }
    }
}
