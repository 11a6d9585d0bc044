// Stand-in for SHDocVw (Internet Explorer automation): the InternetExplorer object the IE engine keeps for pop-up windows; it opens no window and loads nothing.
namespace SHDocVw
{
    public delegate void DWebBrowserEvents2_NewWindow2EventHandler(ref object ppDisp, ref bool Cancel);

    public class InternetExplorer
    {
        /// <summary>A page opens a pop-up; never raised here, as no page is loaded.</summary>
        public event DWebBrowserEvents2_NewWindow2EventHandler NewWindow2;

        public bool RegisterAsBrowser { get; set; }

        /// <summary>The automation object of this browser, handed to a pop-up that should open in it.</summary>
        public object Application => this;
    }
}
