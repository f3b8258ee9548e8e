/*
 * Connects the plug-in to the editor. Initialize reads the plug-in options into m_default.
 * CreateContent runs SearchForm and writes the chosen film into the new block's properties, along
 * with m_default's DefaultTemplate. GeneratePublishHtml reads those properties back to build the
 * published HTML. CreateEditor gives every sidebar the same m_default, so a template saved as
 * default there applies to later inserts; Initialize must therefore run before CreateContent or
 * CreateEditor.
 */
using System;
using System.Text;
using System.Web;
using System.Windows.Forms;
using ImdbServices;
using WindowsLive.Writer.Api;

namespace InsertIMDBInfo
{
    /// <summary>
    /// The plug-in the editor loads: it inserts a film's details as a block and renders the block from
    /// the values PluginSettings keeps in it.
    /// </summary>
    [WriterPlugin("3b0e6a52-8d1f-4f4b-9a55-1f6c2e7d9a10", "Insert IMDB Info")]
    [InsertableContentSource("IMDb Info")]
    public class ContentSource : SmartContentSource
    {
        #region Class Variables
        private PluginSettings m_default;
        #endregion

        #region Overrides
        public override void Initialize(IProperties pluginOptions)
        {
            base.Initialize(pluginOptions);
            // The plug-in's own options hold the defaults, such as the template "Set as default" saves.
            m_default = new PluginSettings(pluginOptions);
        }

        public override DialogResult CreateContent(IWin32Window dialogOwner, ISmartContent newContent)
        {
            using (SearchForm form = new SearchForm())
            {
                DialogResult result = form.ShowDialog(dialogOwner);
                // On Cancel or any other result the block's properties are left untouched and the
                // result is passed straight back.
                if (result == DialogResult.OK)
                {
                    Movie movie = form.Movie;
                    PluginSettings settings = new PluginSettings(newContent.Properties);
                    settings.Title = movie.Title;
                    settings.Year = movie.Year.ToString();
                    // Actor names are joined with a comma and a space, for example "Keanu Reeves,
                    // Carrie-Anne Moss".
                    settings.Actors = String.Join(", ", movie.Actors.ConvertAll(actor => actor.Name).ToArray());
                    settings.Description = movie.Description;
                    settings.ImageUrl = movie.ImageURL;
                    settings.IMDbLink = "http://www.imdb.com/title/tt" + movie.ImdbID.ToString("0000000") + "/";
                    // The block starts from the saved default template, so the sidebar later shows
                    // it as the matching preset or as the custom boxes.
                    settings.CustomTemplate = m_default.DefaultTemplate;
                }
                return result;
            }
        }

        public override string GeneratePublishHtml(ISmartContent content, IPublishingContext publishingContext)
        {
            PluginSettings settings = new PluginSettings(content.Properties);
            // The flags follow ContentEditor.SetCustomTemplate: actors, description, image, title, year.
            bool[] options = settings.ParseTemplateOptions(settings.CustomTemplate);
            // The alignment is the index stored by the sidebar (0 Left, 1 Right, 2 None).
            string[] floats = { " style=\"float: left; margin: 0 10px 10px 0;\"", " style=\"float: right; margin: 0 0 10px 10px;\"", "" };
            // The link is attribute-encoded once and reused by both the image anchor and the title
            // anchor.
            string link = HttpUtility.HtmlAttributeEncode(settings.IMDbLink);

            StringBuilder html = new StringBuilder();
            // Alignment must be 0, 1 or 2 here, since it indexes floats directly.
            html.Append("<div class=\"imdbinfo\"").Append(floats[settings.Alignment]).Append(">");
            // Fields are written in the order image, title, year, description, actors, which
            // differs from the flag order; the year stays on the title's line.
            if (options[2])
                html.AppendFormat("<a href=\"{0}\"><img src=\"{1}\" alt=\"{2}\" /></a><br />", link, HttpUtility.HtmlAttributeEncode(settings.ImageUrl), HttpUtility.HtmlAttributeEncode(settings.Title));
            if (options[3])
                html.AppendFormat("<a href=\"{0}\"><strong>{1}</strong></a>", link, HttpUtility.HtmlEncode(settings.Title));
            if (options[4])
                html.AppendFormat(" ({0})", HttpUtility.HtmlEncode(settings.Year));
            if (options[1])
                html.AppendFormat("<p>{0}</p>", HttpUtility.HtmlEncode(settings.Description));
            if (options[0])
                html.AppendFormat("<p>Starring: {0}</p>", HttpUtility.HtmlEncode(settings.Actors));
            html.Append("</div>");
            return html.ToString();
        }

        public override SmartContentEditor CreateEditor(ISmartContentEditorSite editorSite)
        {
            return new ContentEditor(m_default);
        }
        #endregion
    }
}
