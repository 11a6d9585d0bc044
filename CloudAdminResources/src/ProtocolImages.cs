/*
 * Turns embedded icon resources into 16 by 16 pixel images for each connection protocol. The
 * images are created lazily and cached. Each static property checks its own backing field. On the
 * first read, it builds an Icon from the matching Icons resource, converts it to a bitmap and
 * stores it there. Every later read returns that same Image object.
 */
using System.Drawing;

namespace CloudAdminResources
{
    public class ProtocolImages
    {
        /// <summary>
        /// Each backing field stays null until its property is first read, then holds the cached
        /// bitmap that all callers share.
        /// </summary>
        static Image m_Rdp;
        static Image m_Ica;
        static Image m_Http;
        static Image m_Vnc;
        static Image m_Telnet;
        static Image m_Ssh;
        static Image m_ExtApp;
        static Image m_VMware;
        static Image m_FreeRdp;
        public static Image RDP
        {
            get
            {
                // The null check is what makes the load happen once; clearing a field would make
                // the next read rebuild a new bitmap.
                if (m_Rdp == null)
                {
                    // Passing a Size asks Icon for the image nearest 16 by 16 in the resource, and
                    // ToBitmap converts it into a Bitmap.
                    m_Rdp = new Icon(Icons.rdp, new Size(16, 16)).ToBitmap();
                }
                return m_Rdp;
            }
        }

        public static Image Telnet
        {
            get
            {
                if (m_Telnet == null)
                {
                    m_Telnet = new Icon(Icons.telnet, new Size(16, 16)).ToBitmap();
                }
                return m_Telnet;
            }
        }

        public static Image ICA
        {
            get
            {
                if (m_Ica == null)
                {
                    m_Ica = new Icon(Icons.ica, new Size(16, 16)).ToBitmap();
                }
                return m_Ica;
            }
        }

        public static Image VNC
        {
            get
            {
                if (m_Vnc == null)
                {
                    m_Vnc = new Icon(Icons.vnc, new Size(16, 16)).ToBitmap();
                }
                return m_Vnc;
            }
        }

        public static Image SSH
        {
            get
            {
                if (m_Ssh == null)
                {
                    m_Ssh = new Icon(Icons.ssh, new Size(16, 16)).ToBitmap();
                }
                return m_Ssh;
            }
        }

        public static Image HTTP
        {
            get
            {
                if (m_Http == null)
                {
                    m_Http = new Icon(Icons.http, new Size(16, 16)).ToBitmap();
                }
                return m_Http;
            }

        }
        public static Image ExtApp
        {
            get
            {
                if (m_ExtApp == null)
                {
                    // ExtApp is built from the application icon resource rather than one named
                    // after the property.
                    m_ExtApp = new Icon(Icons.application, new Size(16, 16)).ToBitmap();
                }
                return m_ExtApp;
            }
        }

        public static Image VMware
        {
            get
            {
                if (m_VMware == null)
                {
                    // VMware is built from the users2 icon resource.
                    m_VMware = new Icon(Icons.users2, new Size(16, 16)).ToBitmap();
                }
                return m_VMware;

            }
        }

        public static Image FreeRdp
        {
            get
            {
                if (m_FreeRdp == null)
                {
                    // Follows the same load-once pattern as the other properties, using the
                    // freerdp resource.
                    m_FreeRdp = new Icon(Icons.freerdp, new Size(16, 16)).ToBitmap();
                }
                return m_FreeRdp;
            }
        }
    }
}
