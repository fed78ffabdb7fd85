/*
 * Puts text on the Windows Forms clipboard, returning false instead of throwing when the call
 * raises any exception.
 */
using System;
using System.Windows.Forms;

namespace TorneTra.Utilities
{
    public class ClipboardUtilities
    {

        public static bool ClipboardSetText(string text)
        {
            try
            {
                Clipboard.SetText(text);
                return true;
            }
            catch (Exception)
            {
                return false;
            }
        }
    }
}
