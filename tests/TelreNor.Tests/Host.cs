/*
 * Gathers the helpers the transfer tests share: server URL and store folder from the environment,
 * unique temporary folders, repeatable test bytes, a machine registry setting that lasts for one
 * action, and automatic answers to message boxes. AnswerMessageBoxes relies on a Windows Forms
 * timer, which ticks only while messages are pumped, as they are while a modal box is open.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Microsoft.Win32;

namespace TelreNor.Tests
{
    /// <summary>What the COM host gives the transfer: the server stand-in, settings, files, answers to message boxes.</summary>
    internal static class Host
    {
        public static readonly string Server = Environment.GetEnvironmentVariable("JOINNOW_SERVER");
        public static readonly string Store = Environment.GetEnvironmentVariable("JOINNOW_STORE");

        public static string NewFolder()
        {
            string sFolder = Path.Combine(Path.GetTempPath(), "TelreNor" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(sFolder);
            return sFolder;
        }

        public static byte[] Bytes(int iLength)
        {
            byte[] ab = new byte[iLength];
            // Seeding with the length makes the content repeatable: the same length always yields
            // the same bytes.
            new Random(iLength).NextBytes(ab);
            return ab;
        }

        /// <summary>Sets a value of SOFTWARE\dorneno\Settings for the action, then removes it.</summary>
        public static void WithSetting(string sName, int iValue, Action action)
        {
            using (RegistryKey regkey = Registry.LocalMachine.CreateSubKey("SOFTWARE\\dorneno\\Settings"))
            {
                regkey.SetValue(sName, iValue);
            }
            try
            {
                action();
            }
            finally
            {
                // Removed in finally so a failing action does not leave the setting behind for
                // later tests; passing false means a value that is already gone raises no error.
                using (RegistryKey regkey = Registry.LocalMachine.CreateSubKey("SOFTWARE\\dorneno\\Settings"))
                {
                    regkey.DeleteValue(sName, false);
                }
            }
        }

        /// <summary>
        /// Static across calls so a box that is still visible after being answered is not read
        /// again by a later tick or call.
        /// </summary>
        private static readonly HashSet<Form> m_answered = new HashSet<Form>();

        /// <summary>Runs the action, answers each message box it shows with the button given, and returns their texts.</summary>
        public static List<string> AnswerMessageBoxes(DialogResult answer, Action action)
        {
            List<string> texts = new List<string>();
            using (Timer timer = new Timer { Interval = 100 })
            {
                timer.Tick += (sender, e) =>
                {
                    foreach (Form box in Application.OpenForms.Cast<Form>().Where(f => f.GetType().Name == "MessageBoxForm" && f.Visible && !m_answered.Contains(f)).ToList())
                    {
                        m_answered.Add(box);
                        texts.Add((string)box.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(box));
                        // Setting DialogResult closes the modal box and hands that button back to
                        // the code that showed it.
                        box.DialogResult = answer;
                    }
                };
                timer.Start();
                action();
            }
            return texts;
        }
    }
}
