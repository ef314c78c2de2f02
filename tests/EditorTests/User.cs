using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Windows.Forms;
using Xunit;

// The tests share the editor's static rules and open its windows: one at a time.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace EditorTests
{
    /// <summary>
    /// Answers the modal windows that the editor opens, as a user would, from the message loop that
    /// runs them: each answer, in the order given, goes to the next modal window on top.
    /// </summary>
    static class User
    {
        static readonly Queue<Action<Form>> answers = new Queue<Action<Form>>();
        static Form answered;

        static User()
        {
            Application.Idle += Answer;
        }

        public static void Expect(params Action<Form>[] windows)
        {
            foreach (Action<Form> window in windows)
                answers.Enqueue(window);
        }

        /// <summary>A file dialog: the name is typed in and Open or Save pressed.</summary>
        public static Action<Form> File(string name)
        {
            return dialog =>
            {
                foreach (Control control in dialog.Controls)
                    if (control is ComboBox && ((ComboBox)control).DropDownStyle == ComboBoxStyle.DropDown)
                        control.Text = name;
                Press(dialog, "Open", "Save");
            };
        }

        /// <summary>A message box: OK is pressed.</summary>
        public static readonly Action<Form> Ok = dialog => Press(dialog, "OK");

        static void Press(Form form, params string[] texts)
        {
            foreach (Control control in form.Controls)
                if (control is Button && Array.IndexOf(texts, control.Text) >= 0)
                {
                    ((Button)control).PerformClick();
                    return;
                }
        }

        static void Answer(object sender, EventArgs e)
        {
            if (answers.Count == 0 || Application.OpenForms.Count == 0)
                return;
            Form top = Application.OpenForms[Application.OpenForms.Count - 1];
            if (!top.Modal || !top.Visible || top == answered)
                return;
            answered = top;
            answers.Dequeue()(top);
        }

        public static T Find<T>(Control form, string name) where T : Control
        {
            return (T)form.Controls.Find(name, true)[0];
        }

        /// <summary>
        /// An 8-bit picture whose palette entry i is (i, 255 - i, 7i mod 256) and whose pixels are
        /// the indexes that index(x, y) gives.
        /// </summary>
        public static Bitmap Indexed(int width, int height, Func<int, int, int> index)
        {
            Bitmap picture = new Bitmap(width, height, PixelFormat.Format8bppIndexed);
            ColorPalette palette = picture.Palette;
            for (int i = 0; i < 256; i++)
                palette.Entries[i] = Entry(i);
            picture.Palette = palette;
            BitmapData data = picture.LockBits(new Rectangle(0, 0, width, height), ImageLockMode.WriteOnly, PixelFormat.Format8bppIndexed);
            byte[] line = new byte[data.Stride];
            for (int y = 0; y < height; y++)
            {
                for (int x = 0; x < width; x++)
                    line[x] = (byte)index(x, y);
                System.Runtime.InteropServices.Marshal.Copy(line, 0, data.Scan0 + y * data.Stride, data.Stride);
            }
            picture.UnlockBits(data);
            return picture;
        }

        public static Color Entry(int i)
        {
            return Color.FromArgb(i, 255 - i, 7 * i % 256);
        }

        /// <summary>A new folder for a test's files, as the editor is started from its own.</summary>
        public static string Folder()
        {
            Directory.SetCurrentDirectory(AppDomain.CurrentDomain.BaseDirectory);
            string folder = Path.Combine(Path.GetTempPath(), "EditorTests-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(folder);
            return folder;
        }
    }
}
