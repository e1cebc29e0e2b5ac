using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using CfrSettings;

namespace CfrPart11.Tests
{
    /// <summary>
    /// A storage folder of its own for each test, the sign-in stand-in's users, and the password
    /// of each ("secret"). The folder setting is put back afterwards.
    /// </summary>
    public abstract class StoreTest : IDisposable
    {
        protected readonly string Store;
        protected readonly string Work;
        private readonly string before;

        protected StoreTest()
        {
            // The program registers the audit source at its start, before any entry is written;
            // an entry written first would register it in the Application log instead.
            SecurityAuditTrail.CreateSource();
            File.WriteAllLines(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "WindowsSecurity.users"), new[]
            {
                "daemon:" + Sha256("secret") + ":Administrator:Dana Admin",
                "bin:" + Sha256("secret") + ":Restricted:Ben Restricted",
                "sys:" + Sha256("secret") + ":ReadOnly:Sam Reader",
                "nobody:" + Sha256("secret") + ":Observer:Olly Observer",
            });
            string root = Path.Combine(Path.GetTempPath(), "cfr" + Guid.NewGuid().ToString("N"));
            Store = Directory.CreateDirectory(Path.Combine(root, "store")).FullName;
            Work = Directory.CreateDirectory(Path.Combine(root, "work")).FullName;
            try { before = FolderSettings.Folder; } catch (FileNotFoundException) { before = null; }
            FolderSettings.Folder = Store;
        }

        public virtual void Dispose()
        {
            if (before != null) FolderSettings.Folder = before;
            Directory.Delete(Path.GetDirectoryName(Store), true);
        }

        private static string Sha256(string text)
        {
            using (var sha = System.Security.Cryptography.SHA256.Create())
                return string.Concat(sha.ComputeHash(System.Text.Encoding.UTF8.GetBytes(text)).Select(b => b.ToString("x2")));
        }

        /// <summary>An image (and its analysis file) in the work folder, added to the store.</summary>
        protected Experiment AddImage(string name = "gel1.tif")
        {
            File.WriteAllText(Path.Combine(Work, name), "image " + name);
            var experiment = new Experiment();
            experiment.AddImage("daemon", "Dana Admin", Path.Combine(Work, name));
            return experiment;
        }
    }

    /// <summary>Private members of the forms, and an answerer for the dialogs a handler opens.</summary>
    internal static class Ui
    {
        internal static T Get<T>(object owner, string field)
        {
            return (T)owner.GetType().GetField(field, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(owner);
        }

        internal static object Call(object owner, string method, params object[] args)
        {
            var flags = BindingFlags.NonPublic | BindingFlags.Instance | BindingFlags.Static;
            var type = owner as Type ?? owner.GetType();
            return type.GetMethod(method, flags).Invoke(owner is Type ? null : owner, args);
        }

        /// <summary>
        /// Runs the action; each form it opens is handed once to answer, which must close it
        /// (a message box is closed here and its text recorded).
        /// </summary>
        internal static List<string> Answering(Action<Form> answer, Action action)
        {
            var messages = new List<string>();
            var seen = new HashSet<Form>(Application.OpenForms.Cast<Form>());
            var timer = new Timer { Interval = 50 };
            timer.Tick += (s, e) =>
            {
                foreach (Form form in Application.OpenForms.Cast<Form>().ToList())
                {
                    if (!form.Visible || !seen.Add(form)) continue;
                    // Mono's message box paints its text itself.
                    var text = form.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance);
                    if (text != null)
                    {
                        messages.Add((string)text.GetValue(form));
                        form.Close();
                    }
                    else
                    {
                        answer(form);
                    }
                }
            };
            timer.Start();
            try { action(); }
            finally { timer.Stop(); timer.Dispose(); }
            return messages;
        }

        internal static void Click(Form form, string button)
        {
            Get<Button>(form, button).PerformClick();
        }
    }
}
