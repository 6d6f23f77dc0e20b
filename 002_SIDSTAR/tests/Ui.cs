using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Xunit;

/// <summary>
/// Drives the program as a person would: answers each modal dialog in turn, reaches the form's
/// own controls and works in a fresh copy of the FS2004 stand-in.
/// </summary>
static class Ui
{
    /// <summary>
    /// Runs the action while a timer answers every modal dialog that it opens, in order: a
    /// DialogResult closes a message box or dialog with that result, a string is the folder or
    /// file chosen in a common dialog, an Action&lt;Form&gt; fills one of the program's own dialogs.
    /// A dialog beyond the answers is cancelled. Returns what each message box said, as
    /// "caption: text".
    /// </summary>
    public static List<string> Answer(Action action, params object[] answers)
    {
        var said = new List<string>();
        var queue = new Queue<object>(answers);
        var done = new HashSet<Form>();
        var timer = new Timer { Interval = 20 };
        timer.Tick += (s, e) =>
        {
            foreach (Form form in Application.OpenForms.Cast<Form>().Where(f => f.Modal && done.Add(f)).ToList())
            {
                object answer = queue.Count > 0 ? queue.Dequeue() : DialogResult.Cancel;
                object owner = Field(form, "owner");
                if (owner is FileDialog && answer is string)
                {
                    Get<ComboBox>(owner, "fileNameComboBox").Text = (string)answer;
                    Get<Button>(owner, "openSaveButton").PerformClick();
                    continue;
                }
                if (owner is FolderBrowserDialog && answer is string)
                {
                    ((FolderBrowserDialog)owner).SelectedPath = (string)answer;
                    answer = DialogResult.OK;
                }
                if (owner == null && form.GetType().Name == "MessageBoxForm")
                    said.Add(form.Text + ": " + Field(form, "msgbox_text"));
                if (answer is Action<Form>)
                    ((Action<Form>)answer)(form);
                else
                    form.DialogResult = (DialogResult)answer;
            }
        };
        timer.Start();
        try { action(); }
        finally { timer.Dispose(); }
        Assert.Empty(queue);
        return said;
    }

    /// <summary>
    /// A private field of the object, or of one of its base classes; null where there is none.
    /// </summary>
    public static object Field(object o, string name)
    {
        for (Type t = o.GetType(); t != null; t = t.BaseType)
        {
            FieldInfo field = t.GetField(name, BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public);
            if (field != null)
                return field.GetValue(o);
        }
        return null;
    }

    public static T Get<T>(object o, string name) { return (T)Field(o, name); }

    /// <summary>
    /// Calls a protected or private method, such as a control's OnKeyPress.
    /// </summary>
    public static void Call(object o, string name, params object[] args)
    {
        o.GetType().GetMethod(name, BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public).Invoke(o, args);
    }

    /// <summary>
    /// A fresh copy of stubs/FS2004 in a temporary folder, which also becomes the working folder.
    /// </summary>
    public static string CopyOfFs2004()
    {
        string stubs = AppDomain.CurrentDomain.BaseDirectory;
        while (!Directory.Exists(Path.Combine(stubs, "stubs")))
            stubs = Path.GetDirectoryName(stubs);
        string root = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
        foreach (string file in Directory.GetFiles(Path.Combine(stubs, "stubs", "FS2004"), "*", SearchOption.AllDirectories))
        {
            string copy = root + file.Substring(Path.Combine(stubs, "stubs", "FS2004").Length);
            Directory.CreateDirectory(Path.GetDirectoryName(copy));
            File.Copy(file, copy);
        }
        Directory.SetCurrentDirectory(root);
        return root;
    }
}
