using System;
using System.Runtime.InteropServices;
using System.Drawing.Imaging;


namespace Telerik.Reporting.ImageRendering
{
    /// <summary>
    /// Index values passed as nIndex to GetDeviceCaps.
    /// </summary>
    internal static class DeviceCapsParams
    {
        internal const int HORZSIZE = 4;// Horizontal size in millimeters
        internal const int VERTSIZE = 6;// Vertical size in millimeters
        internal const int HORZRES = 8;// Horizontal width in pixels
        internal const int VERTRES = 10;// Vertical height in pixels
        internal const int LOGPIXELSX = 88;// Logical pixels/inch in X
        internal const int LOGPIXELSY = 90;// Logical pixels/inch in Y
    }

    internal static class GdiNativeMethods
    {
        /// <summary>
        /// Returns the device context's value for the given index. hdc must be a valid device
        /// context handle.
        /// </summary>
        [DllImport("Gdi32.dll")]
        internal static extern int GetDeviceCaps(IntPtr hdc, int nIndex);
    }
}
