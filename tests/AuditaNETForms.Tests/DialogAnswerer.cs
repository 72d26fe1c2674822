using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;

namespace AuditaNETForms.Tests
{
    /// <summary>Answers the message boxes a screen or the start opens while it lives, with Answer, keeping their texts.</summary>
    public sealed class DialogAnswerer : IDisposable
    {
        private readonly Timer timer = new Timer { Interval = 100 };
        public readonly List<string> Messages = new List<string>();
        public DialogResult Answer { get; set; } = DialogResult.Yes;

        public DialogAnswerer()
        {
            timer.Tick += (s, e) =>
            {
                foreach (Form dialog in Application.OpenForms.Cast<Form>().Where(f => f.GetType().Name == "MessageBoxForm").ToList())
                {
                    Messages.Add((string)dialog.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(dialog));
                    dialog.DialogResult = Answer;
                }
            };
            timer.Start();
        }

        public void Dispose() => timer.Dispose();
    }
}
