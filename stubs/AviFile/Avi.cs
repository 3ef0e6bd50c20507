// Stand-in for the AVI writer library's Avi class: only the RECT structure the webcam recorder
// passes to user32 GetClientRect.
using System.Runtime.InteropServices;

namespace AviFile
{
    public static class Avi
    {
        [StructLayout(LayoutKind.Sequential)]
        public struct RECT
        {
            public int left;
            public int top;
            public int right;
            public int bottom;
        }
    }
}
