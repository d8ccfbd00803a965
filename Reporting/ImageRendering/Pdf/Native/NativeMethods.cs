/*
 * Declares P/Invoke signatures for getting and releasing a device context, selecting and deleting
 * GDI objects, and reading raw font file bytes with GetFontData.
 */
using System;
using System.Runtime.InteropServices;

namespace Telerik.Reporting.ImageRendering.Pdf.Native
{
    /// <summary>
    /// The Windows GDI calls FontProgram reads font files with.
    /// </summary>
    internal static class NativeMethods
    {
        [DllImport("user32.dll")]
        internal static extern IntPtr GetDC(IntPtr hwnd);

        [DllImport("user32.dll")]
        internal static extern int ReleaseDC(IntPtr hwnd, IntPtr hdc);

        [DllImport("gdi32.dll")]
        internal static extern IntPtr SelectObject(IntPtr hdc, IntPtr hgdiobj);

        [DllImport("gdi32.dll")]
        internal static extern bool DeleteObject(IntPtr hObject);

        /// <summary>
        /// SetLastError lets a failed read, which comes back as GDI_ERROR (-1 as an int), be
        /// explained through Marshal.GetLastWin32Error.
        /// </summary>
        [DllImport("gdi32.dll", SetLastError = true)]
        internal static extern int GetFontData(IntPtr hdc, uint table, uint offset, byte[] buffer, int length);
    }
}
