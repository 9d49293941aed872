using System;
using System.Windows.Forms;

namespace TelreNor
{
    /// <summary>The window that message boxes belong to: the active form of the process, if any.</summary>
    public static class ActiveWindow
    {
        public static IWin32Window Active
        {
            get
            {
                return Form.ActiveForm;
            }
        }
    }
}
