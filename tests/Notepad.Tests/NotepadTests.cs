/*
 * Drives the Notepad form and its DocumentList control against a temporary device folder, set
 * through DEVICE_ROOT and filled by the constructor with text files, a picture and a Personal
 * subfolder. OnNext arms a timer before the call that opens a form, and the timer acts on that
 * form once it is visible, running inside the message loop of the dialog or of Main. An exception
 * thrown by that action is kept in failure and rethrown by Dispose after the forms are closed and
 * the folder is removed. Rows and Activate search the list control's children for its ListView, to
 * read the names it shows and to raise item activation.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using ComHost;
using InTheHand.Notepad;
using InTheHand.Windows.Forms;
using Xunit;

// Each test runs on a fresh device folder (DEVICE_ROOT) whose "\My Documents" holds a few files.
public class NotepadTests : IDisposable
{
    /// <summary>
    /// A unique folder for each test instance, deleted with its contents in Dispose.
    /// </summary>
    readonly string root = Path.Combine(Path.GetTempPath(), "notepad-" + Guid.NewGuid().ToString("N"));
    readonly string docs;
    Exception failure;

    public NotepadTests()
    {
        docs = Path.Combine(root, "My Documents");
        Directory.CreateDirectory(Path.Combine(docs, "Personal"));
        File.WriteAllText(Path.Combine(docs, "Shopping.txt"), "milk");
        File.WriteAllText(Path.Combine(docs, "Text File1.txt"), "one");
        File.WriteAllText(Path.Combine(docs, "Text File3.txt"), "three");
        File.WriteAllText(Path.Combine(docs, "photo.jpg"), "x");
        File.WriteAllText(Path.Combine(docs, "Personal", "Notes.txt"), "notes");
        Environment.SetEnvironmentVariable("DEVICE_ROOT", root);
        // Outbox and Infrared are static and outlive a test, so they are emptied before the send
        // and beam checks.
        DocList.Outbox.Clear();
        DocList.Infrared.Clear();
    }

    public void Dispose()
    {
        // The forms are copied to an array first, because closing a form removes it from OpenForms
        // during the loop.
        foreach (Form f in Application.OpenForms.Cast<Form>().ToArray()) f.Close();
        Environment.SetEnvironmentVariable("DEVICE_ROOT", null);
        Directory.Delete(root, true);
        // An assertion that failed inside a dialog's timer action surfaces here, wrapped, after
        // cleanup.
        if (failure != null) throw new Exception("in a dialog", failure);
    }

    // acts on the next form that opens (a dialog or the main form) from a timer its message loop ticks
    void OnNext(Action<Form> act)
    {
        // The count of open forms before the new one appears. For example, with 1 open (the
        // Notepad form), the tick acts only once the count reaches 2 and the newest form is
        // visible.
        int n = Application.OpenForms.Count;
        Timer t = new Timer { Interval = 50 };
        t.Tick += (s, e) =>
        {
            int count = Application.OpenForms.Count;
            if (count <= n || !Application.OpenForms[count - 1].Visible) return;
            // Stopped first so the action runs only once, even if it opens further forms.
            t.Stop();
            Form f = Application.OpenForms[count - 1];
            // A failing action still closes the form, so the blocking call that opened it returns
            // and the test can finish.
            try { act(f); }
            catch (Exception x) { failure = x; f.Close(); }
        };
        t.Start();
    }

    /// <summary>
    /// Depth-first walk over every control below c, each child before its own descendants.
    /// </summary>
    static IEnumerable<Control> All(Control c)
    {
        foreach (Control child in c.Controls)
        {
            yield return child;
            foreach (Control d in All(child)) yield return d;
        }
    }

    /// <summary>
    /// Single throws unless exactly one DocumentList sits directly on the form.
    /// </summary>
    static DocumentList List(Form f) { return f.Controls.OfType<DocumentList>().Single(); }

    // what the list shows, and the user's activation of a row
    static string[] Rows(Form f) { return All(List(f)).OfType<ListView>().Single().Items.Cast<ListViewItem>().Select(i => i.Text).ToArray(); }

    /// <summary>
    /// Selects the row through the DocumentList's SelectedIndex, then calls ListView's protected
    /// OnItemActivate through reflection to raise ItemActivate as user activation would.
    /// </summary>
    static void Activate(Form f, string row)
    {
        ListView view = All(List(f)).OfType<ListView>().Single();
        ListViewItem item = view.Items.Cast<ListViewItem>().Single(i => i.Text == row);
        List(f).SelectedIndex = item.Index;
        typeof(ListView).GetMethod("OnItemActivate", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(view, new object[] { EventArgs.Empty });
    }

    static TextBox Text(Form f) { return f.Controls.OfType<TextBox>().Single(); }

    [Fact]
    public void Main_ListsTheTextFilesOfMyDocuments()
    {
        string[] rows = null;
        int count = 0;
        OnNext(f => { rows = Rows(f); count = List(f).Count; f.Close(); });
        // Main runs its own message loop and returns only after the OnNext action closes the main
        // form.
        typeof(Notepad).GetMethod("Main", BindingFlags.Static | BindingFlags.NonPublic).Invoke(null, null);
        // Only .txt files are listed, the subfolder's Notes included, shown by name without
        // extension in this order; photo.jpg is left out.
        Assert.Equal(new[] { "Notes", "Shopping", "Text File1", "Text File3" }, rows);
        Assert.Equal(4, count);
    }

    [Fact]
    public void Activate_OpensTheFile_EditIsSavedOnClose()
    {
        Notepad n = new Notepad();
        n.Show();
        string shown = null, title = null;
        OnNext(d => { shown = Text(d).Text; title = d.Text; Text(d).Text = "milk, eggs"; d.Close(); });
        // Activate returns only once the editor dialog it opens has been closed by the OnNext
        // action, so the captured values are ready on the next line.
        Activate(n, "Shopping");
        Assert.Equal("milk", shown);
        Assert.Equal("Shopping.txt", title);
        Assert.Equal(Path.Combine(docs, "Shopping.txt"), List(n).FileName);
        // Closing the dialog writes the changed text back to the file.
        Assert.Equal("milk, eggs", File.ReadAllText(Path.Combine(docs, "Shopping.txt")));
    }

    [Fact]
    public void New_OpensTheFirstFreeTextFileEmpty_SavedFileReopensWithText()
    {
        Notepad n = new Notepad();
        n.Show();
        string shown = null, title = null;
        OnNext(d => { shown = Text(d).Text; title = d.Text; Text(d).Text = "two"; d.Close(); });
        // The first menu item creates a new file. Text File1 and Text File3 exist, so the first
        // free name is Text File2.
        n.Menu.MenuItems[0].PerformClick();
        Assert.Equal("", shown);
        Assert.Equal("Text File2.txt", title);
        Assert.Equal("two", File.ReadAllText(Path.Combine(docs, "Text File2.txt")));

        // Refresh rereads the folder so that the new file appears as a row.
        List(n).Refresh();
        OnNext(d => { shown = Text(d).Text; d.Close(); });
        Activate(n, "Text File2");
        Assert.Equal("two", shown);
    }

    [Fact]
    public void SendViaEmailAndBeam_HandTheFileToTheList()
    {
        Notepad n = new Notepad();
        n.Show();
        OnNext(d =>
        {
            // The editor dialog's first menu holds both the send item and the beam item.
            MenuItem tools = d.Menu.MenuItems[0];
            tools.MenuItems.Cast<MenuItem>().Single(m => m.Text == "Send via Email...").PerformClick();
            tools.MenuItems.Cast<MenuItem>().Single(m => m.Text == "Beam Document...").PerformClick();
            d.Close();
        });
        Activate(n, "Text File3");
        // Each outbox entry pairs the file name with the file's bytes, read back here as UTF-8
        // "three".
        Assert.Equal("Text File3.txt|three", string.Join("", DocList.Outbox.Select(m => m.Key + "|" + System.Text.Encoding.UTF8.GetString(m.Value))));
        Assert.Equal("Text File3.txt", DocList.Infrared.Single().Key);

        // the beamed file reaches a list that receives
        File.Delete(Path.Combine(docs, "Text File3.txt"));
        // The file was deleted just before, so any file found afterwards can only come from the
        // beamed copy that ReceiveIR takes in.
        List(n).ReceiveIR();
        Assert.Equal("three", File.ReadAllText(Path.Combine(docs, "Text File3.txt")));
        Assert.Contains("Text File3", Rows(n));
    }

    [Fact]
    public void FolderSetBeforeTheListExists_IsTheFolderListed()
    {
        using (Form f = new Form())
        {
            // Filter and Folder are set before the list is added to a form. Folder is relative to
            // My Documents.
            f.Controls.Add(new DocumentList { Filter = "Text Files|*.txt", Folder = "Personal" });
            Assert.Equal(new[] { "Notes" }, Rows(f));
        }
    }

    [Fact]
    public void FilterIndex_PicksTheFilter_OutOfRangeThrows()
    {
        using (Form f = new Form())
        {
            DocumentList list = new DocumentList { Filter = "Text Files|*.txt|Pictures|*.jpg" };
            f.Controls.Add(list);
            // FilterIndex counts from 1, so 2 selects the second pair, Pictures|*.jpg.
            list.FilterIndex = 2;
            Assert.Equal(new[] { "photo" }, Rows(f));
            // 3 is beyond the two filters. The rejected value leaves the index at 2.
            Assert.Throws<ArgumentOutOfRangeException>(() => list.FilterIndex = 3);
            Assert.Equal(2, list.FilterIndex);
        }
    }
}
