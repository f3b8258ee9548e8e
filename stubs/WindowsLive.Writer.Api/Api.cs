// Stand-in for the Windows Live Writer plug-in API (WindowsLive.Writer.Api.dll), which no registry
// serves: only the members this project calls. The editor's own IProperties and ISmartContent live in
// stubs/WriterHost.
using System;
using System.Net;
using System.Windows.Forms;

namespace WindowsLive.Writer.Api
{
    /// <summary>Named values kept by the editor for a plug-in or for one inserted block.</summary>
    public interface IProperties
    {
        string GetString(string key, string defaultValue);
        void SetString(string key, string value);
        bool GetBoolean(string key, bool defaultValue);
        void SetBoolean(string key, bool value);
        int GetInt(string key, int defaultValue);
        void SetInt(string key, int value);
    }

    /// <summary>One block of smart content in a post.</summary>
    public interface ISmartContent
    {
        IProperties Properties { get; }
    }

    /// <summary>What the editor knows of the blog a post is published to.</summary>
    public interface IPublishingContext
    {
    }

    /// <summary>The editor's side of a sidebar.</summary>
    public interface ISmartContentEditorSite
    {
    }

    /// <summary>The sidebar the editor shows for the selected block.</summary>
    public class SmartContentEditor : UserControl
    {
        private ISmartContent selectedContent;

        public event EventHandler SelectedContentChanged;
        public event EventHandler ContentEdited;

        public ISmartContent SelectedContent
        {
            get { return selectedContent; }
            set
            {
                selectedContent = value;
                if (SelectedContentChanged != null) SelectedContentChanged(this, EventArgs.Empty);
            }
        }

        /// <summary>Tells the editor that the selected block changed, so it renders it again.</summary>
        protected virtual void OnContentEdited()
        {
            if (ContentEdited != null) ContentEdited(this, EventArgs.Empty);
        }
    }

    /// <summary>A plug-in that inserts blocks and renders them.</summary>
    public abstract class SmartContentSource
    {
        /// <summary>The plug-in's own options, kept by the editor between blocks.</summary>
        public IProperties Options { get; private set; }

        public virtual void Initialize(IProperties pluginOptions)
        {
            Options = pluginOptions;
        }

        public abstract DialogResult CreateContent(IWin32Window dialogOwner, ISmartContent newContent);

        public abstract string GeneratePublishHtml(ISmartContent content, IPublishingContext publishingContext);

        public abstract SmartContentEditor CreateEditor(ISmartContentEditorSite editorSite);
    }

    [AttributeUsage(AttributeTargets.Class)]
    public class WriterPluginAttribute : Attribute
    {
        public WriterPluginAttribute(string id, string name)
        {
            Id = id;
            Name = name;
        }

        public string Id { get; private set; }
        public string Name { get; private set; }
    }

    [AttributeUsage(AttributeTargets.Class)]
    public class InsertableContentSourceAttribute : Attribute
    {
        public InsertableContentSourceAttribute(string menuText)
        {
            MenuText = menuText;
        }

        public string MenuText { get; private set; }
    }

    public static class PluginHttpRequest
    {
        /// <summary>The proxy the editor uses: the system default, which under Mono follows http_proxy.</summary>
        public static IWebProxy GetWriterProxy()
        {
            return WebRequest.DefaultWebProxy;
        }
    }
}
