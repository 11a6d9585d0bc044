// Stand-in for SHDocVw (Internet Explorer automation): the InternetExplorer object the IE engine keeps for pop-up windows; it opens no window and loads nothing.
namespace SHDocVw
{
    public class InternetExplorer
    {
        public bool RegisterAsBrowser { get; set; }

        /// <summary>The automation object of this browser, handed to a pop-up that should open in it.</summary>
        public object Application => this;
    }
}
