// Stand-in for the Windows Live Writer blog editor: a plain window that does the editor's part for a
// smart-content plug-in and no more. It loads the class marked [WriterPlugin], inserts blocks through
// it, shows its sidebar for the selected block, and shows the post's HTML (also written to standard
// output) after each insert and each edit.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using WindowsLive.Writer.Api;

namespace WriterHost
{
    /// <summary>The editor's store of named values, for the plug-in's options and for each block.</summary>
    public class HostProperties : IProperties
    {
        private readonly Dictionary<string, string> values = new Dictionary<string, string>();

        public string GetString(string key, string defaultValue)
        {
            string value;
            return values.TryGetValue(key, out value) ? value : defaultValue;
        }

        public void SetString(string key, string value) { values[key] = value; }

        public bool GetBoolean(string key, bool defaultValue)
        {
            return values.ContainsKey(key) ? bool.Parse(values[key]) : defaultValue;
        }

        public void SetBoolean(string key, bool value) { values[key] = value.ToString(); }

        public int GetInt(string key, int defaultValue)
        {
            return values.ContainsKey(key) ? int.Parse(values[key]) : defaultValue;
        }

        public void SetInt(string key, int value) { values[key] = value.ToString(); }
    }

    /// <summary>One block of the post.</summary>
    public class HostContent : ISmartContent
    {
        private readonly HostProperties properties = new HostProperties();
        public IProperties Properties { get { return properties; } }
        public string Name;
        public override string ToString() { return Name; }
    }

    public class MainForm : Form
    {
        private readonly SmartContentSource source;
        private readonly SmartContentEditor sidebar;
        private readonly ListBox post = new ListBox { Dock = DockStyle.Top, Height = 120, Name = "post" };
        private readonly TextBox html = new TextBox { Dock = DockStyle.Fill, Multiline = true, ReadOnly = true, ScrollBars = ScrollBars.Both, Name = "html" };

        public MainForm(string pluginPath)
        {
            Type type = Assembly.LoadFrom(pluginPath).GetTypes().First(t => Attribute.IsDefined(t, typeof(WriterPluginAttribute)));
            WriterPluginAttribute plugin = (WriterPluginAttribute)Attribute.GetCustomAttribute(type, typeof(WriterPluginAttribute));
            InsertableContentSourceAttribute insertable = (InsertableContentSourceAttribute)Attribute.GetCustomAttribute(type, typeof(InsertableContentSourceAttribute));
            source = (SmartContentSource)Activator.CreateInstance(type);
            source.Initialize(new HostProperties());

            Text = "Writer stand-in - " + plugin.Name;
            ClientSize = new Size(760, 480);
            Button insert = new Button { Text = "Insert " + insertable.MenuText + "...", Dock = DockStyle.Top, Height = 30, Name = "insert" };
            insert.Click += (s, e) => Insert();
            post.SelectedIndexChanged += (s, e) => Select(post.SelectedItem as HostContent);

            // The sidebar is created once with a null editor site, where Windows Live Writer
            // passes a real site object, and this one sidebar is reused for every block.
            sidebar = source.CreateEditor(null);
            sidebar.Dock = DockStyle.Right;
            sidebar.Visible = false;
            sidebar.ContentEdited += (s, e) => Render();

            Controls.Add(html);
            Controls.Add(new Label { Text = "The post's HTML:", Dock = DockStyle.Top });
            Controls.Add(post);
            Controls.Add(insert);
            Controls.Add(sidebar);
        }

        private void Insert()
        {
            HostContent block = new HostContent { Name = "Block " + (post.Items.Count + 1) };
            if (source.CreateContent(this, block) == DialogResult.OK)
            {
                post.Items.Add(block);
                post.SelectedItem = block;
            }
            Render();
        }

        private void Select(HostContent block)
        {
            if (block == null) return;
            sidebar.SelectedContent = block;
            sidebar.Visible = true;
        }

        private void Render()
        {
            // Every block's HTML is generated again on each render, and the publishing context is
            // passed as null, where Windows Live Writer passes one describing the target blog.
            html.Text = String.Join(Environment.NewLine, post.Items.Cast<HostContent>().Select(b => source.GeneratePublishHtml(b, null)).ToArray());
            Console.WriteLine(html.Text);
        }

        [STAThread]
        public static void Main(string[] args)
        {
            Application.EnableVisualStyles();
            string plugin = args.Length > 0 ? args[0] : Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "InsertIMDBInfo.dll");
            Application.Run(new MainForm(plugin));
        }
    }
}
