using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace LinkAadharStatus.Tests
{
    /// <summary>
    /// Opens the main window as Program does, and answers its message boxes (Mono's are forms) from
    /// a timer, keeping their texts.
    /// </summary>
    internal sealed class MainWindow : IDisposable
    {
        public readonly frmTRACES Form = new frmTRACES();
        public readonly List<string> Messages = new List<string>();
        /// <summary>Answers a window other than a message box, such as a file dialog.</summary>
        public Action<Form> Answer = other => other.Close();
        private readonly Timer timer = new Timer { Interval = 200 };

        public MainWindow()
        {
            timer.Tick += (sender, e) =>
            {
                foreach (Form open in Application.OpenForms.Cast<Form>().Where(open => open != Form).ToList())
                {
                    var text = open.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance);
                    if (text == null)
                        Answer(open);
                    else
                    {
                        Messages.Add((string)text.GetValue(open));
                        open.Close();
                    }
                }
            };
            timer.Start();
            Form.Show();
        }

        public T Control<T>(string name) => (T)Field(name);

        public object Field(string name) => typeof(frmTRACES).GetField(name, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(Form);

        public void Click(string button) => Control<Button>(button).PerformClick();

        /// <summary>Chooses the file with the "...." button, typing its path into the file dialog.</summary>
        public void Open(string file)
        {
            Answer = dialog =>
            {
                var controls = Descendants(dialog).ToList();
                controls.OfType<ComboBox>().Last(box => box.GetType() == typeof(ComboBox) && !box.Text.Contains("*.")).Text = file;
                controls.OfType<Button>().Single(button => button.Text == "Open").PerformClick();
            };
            Click("btnOpen");
        }

        private static IEnumerable<Control> Descendants(Control parent) =>
            parent.Controls.Cast<Control>().SelectMany(child => new[] { child }.Concat(Descendants(child)));

        public void Dispose()
        {
            timer.Dispose();
            Form.Dispose();
        }
    }
}
