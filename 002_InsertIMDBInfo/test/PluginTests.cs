/*
 * Tests the plug-in through the host's HostProperties and HostContent. A ContentSource initialized
 * over an options object publishes HTML, builds sidebars shown in real windows, and runs the
 * search dialog against SiteOnLoopback, a local film site set as the default web proxy. Block,
 * Sidebar, Find and Click prepare stored blocks and reach controls by their designer names. Insert
 * drives the modal search dialog from a timer, because CreateContent does not return until the
 * dialog closes. PATH and the default proxy are put back after the tests that change them.
 */
using System;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Diagnostics;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using ImdbServices;
using InsertIMDBInfo;
using WriterHost;
using Xunit;

// The plug-in is driven as the Writer stand-in drives it: ContentSource over the host's own
// IProperties and ISmartContent. Windows need a display: run under xvfb-run.
public class PluginTests
{
    /// <summary>
    /// xUnit builds a new instance of the test class for each test, so every test gets its own
    /// source and options.
    /// </summary>
    private readonly ContentSource source = new ContentSource();
    private readonly HostProperties options = new HostProperties();

    public PluginTests()
    {
        // Initialize must run first, since CreateContent and CreateEditor use the defaults it
        // reads from options.
        source.Initialize(options);
    }

    /// <summary>
    /// Searches the whole control tree by Name and takes the first match; an unknown name throws
    /// IndexOutOfRangeException.
    /// </summary>
    private static T Find<T>(Control parent, string name) where T : Control
    {
        return (T)parent.Controls.Find(name, true)[0];
    }

    /// <summary>
    /// OnLinkClicked is protected, so it is reached through reflection to raise LinkClicked as a
    /// click on the first link would.
    /// </summary>
    private static void Click(LinkLabel link)
    {
        typeof(LinkLabel).GetMethod("OnLinkClicked", BindingFlags.NonPublic | BindingFlags.Instance)
            .Invoke(link, new object[] { new LinkLabelLinkClickedEventArgs(link.Links[0]) });
    }

    /// <summary>
    /// Fills a fresh block's properties with one fixed film; the "&amp;" in the title and
    /// "&lt;old&gt;" in the description are there to check encoding.
    /// </summary>
    private static HostContent Block(string template, int alignment)
    {
        HostContent block = new HostContent();
        PluginSettings settings = new PluginSettings(block.Properties);
        settings.Title = "Fast & Furious";
        settings.Year = "2009";
        settings.Actors = "Vin Diesel, Paul Walker";
        settings.Description = "Two <old> rivals";
        settings.ImageUrl = "http://www.imdb.com/images/tt1013752.png";
        settings.IMDbLink = "http://www.imdb.com/title/tt1013752/";
        settings.CustomTemplate = template;
        settings.Alignment = alignment;
        return block;
    }

    /// <summary>The sidebar in a shown window, as the editor shows it, with the block selected.</summary>
    private ContentEditor Sidebar(Form window, HostContent block)
    {
        // The site argument is passed as null, which CreateEditor does not read.
        ContentEditor editor = (ContentEditor)source.CreateEditor(null);
        window.Controls.Add(editor);
        window.Show();
        // The controls take the block's settings from this assignment, through the editor's
        // SelectedContentChanged handler.
        editor.SelectedContent = block;
        return editor;
    }

    [Fact]
    public void ParseTemplateOptionsDropsEmptyEntriesAndRejectsOtherText()
    {
        PluginSettings settings = new PluginSettings(new HostProperties());
        // Each entry is read without regard to case, and surrounding spaces are allowed.
        Assert.Equal(new[] { true, false, false, true, true }, settings.ParseTemplateOptions("True,false,False, true ,TRUE"));
        // Empty entries are dropped, so the result can hold fewer than five flags.
        Assert.Equal(new[] { true, false }, settings.ParseTemplateOptions(",True,,False,"));
        Assert.Throws<FormatException>(() => settings.ParseTemplateOptions("True,yes"));
    }

    [Fact]
    public void PublishHtmlShowsTheTemplatesFieldsFloatedByAlignment()
    {
        PluginSettings presets = new PluginSettings(options);
        // Null is passed as the publishing context, which GeneratePublishHtml does not read.
        string tiny = source.GeneratePublishHtml(Block(presets.TinyTemplate, 0), null);
        Assert.Contains("float: left", tiny);
        Assert.Contains("<a href=\"http://www.imdb.com/title/tt1013752/\"><img src=\"http://www.imdb.com/images/tt1013752.png\"", tiny);
        // The tiny preset shows the image but neither the title text nor the year.
        Assert.DoesNotContain("Furious</", tiny);
        Assert.DoesNotContain("2009", tiny);

        // Actors, description, title and year without the image, encoded, floated right.
        string custom = source.GeneratePublishHtml(Block("True,True,False,True,True", 1), null);
        Assert.Contains("float: right", custom);
        Assert.DoesNotContain("<img", custom);
        // The "&" in the title becomes "&amp;", and the year follows the title's anchor on the
        // same line.
        Assert.Contains("<a href=\"http://www.imdb.com/title/tt1013752/\"><strong>Fast &amp; Furious</strong></a> (2009)", custom);
        Assert.Contains("Two &lt;old&gt; rivals", custom);
        Assert.Contains("Vin Diesel, Paul Walker", custom);

        // Alignment 2 picks the empty style, so no float appears at all.
        Assert.DoesNotContain("float", source.GeneratePublishHtml(Block(presets.FullTemplate, 2), null));
    }

    [Fact]
    public void SidebarSelectsThePresetOrTheCustomBoxesAndStoresEachChange()
    {
        using (Form window = new Form())
        {
            PluginSettings presets = new PluginSettings(options);
            // The medium preset with alignment 2, which is None.
            HostContent preset = Block(presets.MediumTemplate, 2);
            ContentEditor editor = Sidebar(window, preset);
            Assert.Equal(1, Find<ComboBox>(editor, "cbTemplates").SelectedIndex);
            Assert.False(Find<GroupBox>(editor, "grpDisplay").Visible);
            Assert.Equal(2, Find<ComboBox>(editor, "cbAlignment").SelectedIndex);
            // Loading the sidebar writes into the block through CustomTemplate, so this checks
            // that the load leaves the preset as it was.
            Assert.Equal(presets.MediumTemplate, new PluginSettings(preset.Properties).CustomTemplate);

            // A template that matches no preset selects Custom (index 3) and sets the boxes in
            // flag order: actors, description, image, title, year.
            HostContent custom = Block("True,False,False,True,False", 0);
            editor.SelectedContent = custom;
            Assert.Equal(3, Find<ComboBox>(editor, "cbTemplates").SelectedIndex);
            Assert.True(Find<GroupBox>(editor, "grpDisplay").Visible);
            Assert.Equal(new[] { true, false, false, true, false },
                new[] { "chbxActors", "chbxDescription", "chbxImage", "chbxTitle", "chbxYear" }.Select(n => Find<CheckBox>(editor, n).Checked));

            // Edits are counted only from here, after the events raised while the block was
            // loaded.
            int edits = 0;
            editor.ContentEdited += (s, e) => edits++;
            // Checking Year sets the last flag, so "True,False,False,True,False" becomes
            // "True,False,False,True,True".
            Find<CheckBox>(editor, "chbxYear").Checked = true;
            Assert.Equal("True,False,False,True,True", new PluginSettings(custom.Properties).CustomTemplate);
            Find<ComboBox>(editor, "cbAlignment").SelectedIndex = 1;
            Assert.Equal(1, new PluginSettings(custom.Properties).Alignment);
            // One edit comes from the checkbox and one from the alignment.
            Assert.Equal(2, edits);
        }
    }

    [Fact]
    public void GoToImdbPageOpensTheBlocksFilmPage()
    {
        // A fake xdg-open in a fresh temp folder writes its first argument into the file named by
        // opened.
        string bin = Path.Combine(Path.GetTempPath(), "xdg-open-" + Guid.NewGuid().ToString("N"));
        Directory.CreateDirectory(bin);
        string opened = Path.Combine(bin, "opened");
        File.WriteAllText(Path.Combine(bin, "xdg-open"), "#!/bin/sh\necho \"$1\" > '" + opened + "'\n");
        Process.Start("chmod", "+x " + Path.Combine(bin, "xdg-open")).WaitForExit();
        string path = Environment.GetEnvironmentVariable("PATH");
        // With the folder first in PATH, the sidebar's call to xdg-open finds this script.
        Environment.SetEnvironmentVariable("PATH", bin + ":" + path);
        try
        {
            using (Form window = new Form())
            {
                // The link opens the IMDbLink stored in the selected block.
                Click(Find<LinkLabel>(Sidebar(window, Block("True,True,True,True,True", 0)), "lnklblImdbLink"));
            }
            // The script runs in its own process, so the file is polled for up to about ten
            // seconds (100 tries of 100 ms).
            for (int i = 0; i < 100 && !File.Exists(opened); i++) Thread.Sleep(100);
            Assert.Equal("http://www.imdb.com/title/tt1013752/", File.ReadAllText(opened).Trim());
        }
        finally
        {
            // PATH is put back and the folder removed even when the assertion fails.
            Environment.SetEnvironmentVariable("PATH", path);
            Directory.Delete(bin, true);
        }
    }

    [Fact]
    public void SearchDialogSaysWhenThereIsNothingToList()
    {
        // Searches go to the local film site through the proxy that SiteOnLoopback sets.
        using (SiteOnLoopback site = new SiteOnLoopback())
        using (SearchForm form = new SearchForm())
        {
            // With a Windows Forms context, the library's events come back on this thread while
            // messages are pumped.
            SynchronizationContext.SetSynchronizationContext(new WindowsFormsSynchronizationContext());
            form.Show();
            Label status = Find<Label>(form, "lblStatus");
            // An empty title is rejected before any search starts.
            Find<Button>(form, "btnSearch").PerformClick();
            Assert.Equal("Type a title to search for.", status.Text);

            Find<TextBox>(form, "txtTitle").Text = "nothing like it";
            Find<Button>(form, "btnSearch").PerformClick();
            // Pumps messages for up to about six seconds (300 tries of 20 ms) so the search result
            // event can run.
            for (int i = 0; i < 300 && status.Text == "Searching..."; i++) { Application.DoEvents(); Thread.Sleep(20); }
            Assert.Equal("No film found.", status.Text);
            Assert.False(Find<Button>(form, "btnOK").Enabled);
        }
    }

    [Fact]
    public void InsertStoresTheChosenFilmWithTheDefaultTemplate()
    {
        using (SiteOnLoopback site = new SiteOnLoopback())
        {
            // The first insert uses the default template that options held at Initialize.
            HostContent first = Insert("the matrix", "The Matrix Reloaded");
            PluginSettings stored = new PluginSettings(first.Properties);
            Assert.Equal("The Matrix Reloaded", stored.Title);
            Assert.Equal("2003", stored.Year);
            Assert.Equal("Keanu Reeves, Carrie-Anne Moss, Laurence Fishburne", stored.Actors);
            Assert.Equal("Neo and the rebels race to defend Zion while the machines' army digs towards it.", stored.Description);
            Assert.Equal("http://www.imdb.com/images/tt0234215.png", stored.ImageUrl);
            Assert.Equal("http://www.imdb.com/title/tt0234215/", stored.IMDbLink);
            Assert.Equal(new PluginSettings(options).DefaultTemplate, stored.CustomTemplate);

            // "Set as default" on a preset chosen in the sidebar: the next block starts with it.
            using (Form window = new Form())
            {
                ContentEditor editor = Sidebar(window, first);
                // Index 0 selects the Tiny preset, which becomes the block's CustomTemplate before
                // the default link copies it to the shared defaults.
                Find<ComboBox>(editor, "cbTemplates").SelectedIndex = 0;
                Click(Find<LinkLabel>(editor, "lnkDefault"));
            }
            // The next insert reads the same m_default, so it starts with the Tiny template.
            HostContent second = Insert("heat", "Heat");
            Assert.Equal(stored.TinyTemplate, new PluginSettings(second.Properties).CustomTemplate);
            Assert.Equal("http://www.imdb.com/title/tt0113277/", new PluginSettings(second.Properties).IMDbLink);
        }
    }

    /// <summary>Runs the editor's insert command, driving the search dialog as a user would.</summary>
    private HostContent Insert(string title, string choice)
    {
        // step follows the dialog: 0 before the search, 1 while results are awaited, 2 after OK is
        // pressed; ticks counts timer ticks.
        HostContent block = new HostContent();
        int step = 0, ticks = 0;
        // A Windows Forms timer ticks on the UI thread, and ticks keep coming while ShowDialog's
        // modal loop holds CreateContent.
        System.Windows.Forms.Timer timer = new System.Windows.Forms.Timer { Interval = 50 };
        timer.Tick += (s, e) =>
        {
            SearchForm form = Application.OpenForms.OfType<SearchForm>().FirstOrDefault();
            // Ticks that come before the dialog opens do nothing.
            if (form == null) return;
            ListBox results = Find<ListBox>(form, "lstResults");
            // After 600 ticks (about 30 seconds at 50 ms) the dialog is closed, so CreateContent
            // returns Cancel and the assertion fails instead of waiting forever.
            if (++ticks > 600) form.Close();
            else if (step == 0)
            {
                Find<TextBox>(form, "txtTitle").Text = title;
                Find<Button>(form, "btnSearch").PerformClick();
                step = 1;
            }
            else if (step == 1 && results.Items.Count > 0)
            {
                // First throws if no listed film has the chosen title.
                results.SelectedItem = results.Items.Cast<Movie>().First(m => m.Title == choice);
                Find<Button>(form, "btnOK").PerformClick();
                // From step 2 the timer only waits; the dialog closes itself with OK once the
                // film's details arrive.
                step = 2;
            }
        };
        // As in the editor, the library's events come back on the window's thread.
        SynchronizationContext.SetSynchronizationContext(new WindowsFormsSynchronizationContext());
        timer.Start();
        // Disposing the timer after CreateContent returns stops any further ticks.
        using (timer) Assert.Equal(DialogResult.OK, source.CreateContent(null, block));
        return block;
    }
}

/// <summary>The film site stand-in on a free loopback port, set as the proxy the library uses.</summary>
public sealed class SiteOnLoopback : IDisposable
{
    /// <summary>
    /// The site reads catalog.txt from the test's output folder.
    /// </summary>
    private readonly ImdbSite.Site site = new ImdbSite.Site(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "catalog.txt"));
    /// <summary>
    /// The previous default proxy is kept so that Dispose can put it back.
    /// </summary>
    private readonly IWebProxy saved = WebRequest.DefaultWebProxy;

    public SiteOnLoopback()
    {
        // Port 0 lets the system pick a free port, which is read and then released for the site to
        // take.
        TcpListener listener = new TcpListener(IPAddress.Loopback, 0);
        listener.Start();
        int port = ((IPEndPoint)listener.LocalEndpoint).Port;
        listener.Stop();
        site.Start(port);
        WebRequest.DefaultWebProxy = new WebProxy("http://127.0.0.1:" + port);
    }

    public void Dispose()
    {
        // The proxy is restored before the site stops.
        WebRequest.DefaultWebProxy = saved;
        site.Stop();
    }
}
