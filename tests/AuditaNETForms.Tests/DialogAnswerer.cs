using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;

namespace AuditaNETForms.Tests
{
    /// <summary>
    /// Answers the dialogs a screen or the start opens while it lives: each message box with Answer (its text is kept in
    /// Messages), a folder dialog with FolderPath, a save or open dialog with FilePath (Cancel without one), and closes
    /// the screens of the types in CloseScreens once they are shown (their titles are kept in Screens).
    /// </summary>
    public sealed class DialogAnswerer : IDisposable
    {
        private const BindingFlags Private = BindingFlags.NonPublic | BindingFlags.Instance;
        private readonly Timer timer = new Timer { Interval = 100 };
        public readonly List<string> Messages = new List<string>();
        public readonly List<string> Screens = new List<string>();
        private readonly HashSet<Form> closed = new HashSet<Form>();
        public DialogResult Answer { get; set; } = DialogResult.Yes;
        public string FolderPath { get; set; }
        public string FilePath { get; set; }
        public Type[] CloseScreens { get; set; } = new Type[0];

        public DialogAnswerer()
        {
            timer.Tick += (s, e) =>
            {
                foreach (Form dialog in Application.OpenForms.Cast<Form>().ToList())
                {
                    if (dialog.GetType().Name == "MessageBoxForm")
                    {
                        Messages.Add((string)dialog.GetType().GetField("msgbox_text", Private).GetValue(dialog));
                        dialog.DialogResult = Answer;
                    }
                    else if (dialog.GetType().Name == "DialogForm" && Descendants(dialog).FirstOrDefault(c => c.GetType().Name == "FolderBrowserTreeView") is Control tree)
                    {
                        var folderDialog = (FolderBrowserDialog)tree.GetType().GetField("parentDialog", Private).GetValue(tree);
                        typeof(FolderBrowserDialog).GetField("selectedPath", Private).SetValue(folderDialog, FolderPath ?? "");
                        dialog.DialogResult = FolderPath == null ? DialogResult.Cancel : DialogResult.OK;
                    }
                    else if (dialog.GetType().Name == "DialogForm")
                    {
                        var buttons = dialog.Controls.OfType<Button>();
                        if (FilePath == null)
                            buttons.First(b => b.Text == "Cancel").PerformClick();
                        else
                        {
                            // The file name box (the folder box is a ComboBox too).
                            dialog.Controls.OfType<ComboBox>().Last(c => c.GetType() == typeof(ComboBox)).Text = FilePath;
                            buttons.First(b => b.Text == "Save" || b.Text == "Open").PerformClick();
                        }
                    }
                    else if (CloseScreens.Contains(dialog.GetType()) && dialog.Visible)
                    {
                        // A close can come before the screen's loop runs and be lost, so it is repeated; the title is kept once.
                        if (closed.Add(dialog)) Screens.Add(dialog.Text);
                        dialog.Close();
                    }
                }
            };
            timer.Start();
        }

        private static IEnumerable<Control> Descendants(Control control) =>
            control.Controls.Cast<Control>().SelectMany(c => new[] { c }.Concat(Descendants(c)));

        public void Dispose() => timer.Dispose();
    }
}
