// Stand-in for Microsoft.WindowsCE.Forms, the Windows CE part of the .NET Compact Framework, which can't be had here.
// This file: a window message and the static SendMessage of MessageWindow. No window of this machine takes Windows CE
// messages, so a message sent comes back with Result zero, as from a window that does not handle it.
using System;

namespace Microsoft.WindowsCE.Forms
{
    public struct Message
    {
        public IntPtr HWnd;
        public int Msg;
        public IntPtr WParam;
        public IntPtr LParam;
        public IntPtr Result;

        public static Message Create(IntPtr hWnd, int msg, IntPtr wparam, IntPtr lparam)
        {
            return new Message { HWnd = hWnd, Msg = msg, WParam = wparam, LParam = lparam };
        }
    }

    public class MessageWindow
    {
        public static void SendMessage(ref Message m)
        {
            m.Result = IntPtr.Zero;
        }
    }
}
