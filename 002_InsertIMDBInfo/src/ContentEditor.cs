/*
 * Provides the sidebar panel for editing one inserted IMDb block. When the host selects a block,
 * its properties are wrapped in a PluginSettings object and pushed into the alignment and template
 * controls. Each control's handler writes the user's change back into those settings and calls
 * OnContentEdited so the host sees the edit. A template is either one of three presets or a custom
 * string of five booleans built from the checkboxes, which are shown only for the Custom choice.
 * The default settings object passed to the constructor is kept across selections and changes only
 * through the set-as-default link.
 */
using System;
using System.Windows.Forms;
using ImdbServices;
using WindowsLive.Writer.Api;

namespace InsertIMDBInfo
{
    public partial class ContentEditor : SmartContentEditor
    {
        #region Constructor
        public ContentEditor(PluginSettings defaulttemplate)
        {
            m_default = defaulttemplate;
            InitializeComponent();

            // Settings are loaded per selection rather than here, because the selected content is
            // only known once the host raises this event.
            SelectedContentChanged += new EventHandler(ContentEditor_SelectedContentChanged);

        }
        #endregion

        #region Methods
        void ContentEditor_SelectedContentChanged(object sender, EventArgs e)
        {
            m_content = SelectedContent;
            // The settings object reads and writes the selected content's own property bag, so the
            // handlers below store edits on that block.
            m_settings = new PluginSettings(m_content.Properties);
            ApplySettings();
        }

        private void ApplySettings()
        {
            cbAlignment.SelectedIndex = m_settings.Alignment;
            SetTemplate();
        }

        private void SetTemplate()
        {
            // Options are parsed before the combo box changes, because selecting Custom runs its
            // handler, which rebuilds CustomTemplate from checkboxes that may still show the
            // previous block's state.
            bool[] options = m_settings.ParseTemplateOptions(m_settings.CustomTemplate);
            if (m_settings.CustomTemplate.Equals(m_settings.FullTemplate))
            {
                cbTemplates.SelectedIndex = 2;
                // The handler is called directly so it also runs when the index was already 2 and
                // SelectedIndexChanged would not fire.
                cbTemplates_SelectedIndexChanged(this, null);
            }
            else if (m_settings.CustomTemplate.Equals(m_settings.TinyTemplate))
            {
                cbTemplates.SelectedIndex = 0;
                cbTemplates_SelectedIndexChanged(this, null);
            }
            else if (m_settings.CustomTemplate.Equals(m_settings.MediumTemplate))
            {
                cbTemplates.SelectedIndex = 1;
                cbTemplates_SelectedIndexChanged(this, null);
            }
            else
            { 
                cbTemplates.SelectedIndex=3;
                cbTemplates_SelectedIndexChanged(this, null);
            }
            // Each checkbox whose value changes fires its CheckedChanged handler, which rewrites
            // CustomTemplate from the boxes.
            ApplyTemplate(options);
        }

        private void ApplyTemplate(bool[] options)
        {
            // Index order matches SetCustomTemplate: actors, description, image, title, year.
            chbxActors.Checked = options[0];
            chbxDescription.Checked = options[1];
            chbxImage.Checked = options[2];
            chbxTitle.Checked = options[3];
            chbxYear.Checked = options[4];
        }

        #endregion

        #region Event Handlers
        private void lnklblImdbLink_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            System.Diagnostics.Process prc = new System.Diagnostics.Process();
            prc.StartInfo.UseShellExecute = true;
            prc.StartInfo.FileName = m_settings.IMDbLink;
            // Mono's shell execute hands no link to the desktop, so there it goes to xdg-open.
            if (Environment.OSVersion.Platform == PlatformID.Unix)
            {
                prc.StartInfo.FileName = "xdg-open";
                prc.StartInfo.Arguments = m_settings.IMDbLink;
            }
            prc.Start();
            prc.Dispose();
        }

        private void chbxTitle_CheckedChanged(object sender, EventArgs e)
        {
            // Every checkbox handler does this same rebuild, so after any checkbox change the
            // stored template reflects all five boxes, not just the one clicked.
            m_settings.CustomTemplate = SetCustomTemplate();
            OnContentEdited();
        }

        private void chbxActors_CheckedChanged(object sender, EventArgs e)
        {
            m_settings.CustomTemplate = SetCustomTemplate();
            OnContentEdited();
        }

        private void chbxImage_CheckedChanged(object sender, EventArgs e)
        {
            m_settings.CustomTemplate = SetCustomTemplate();
            OnContentEdited();
        }

        private void chbxDescription_CheckedChanged(object sender, EventArgs e)
        {
            m_settings.CustomTemplate = SetCustomTemplate();
            OnContentEdited();
        }

        private void chbxYear_CheckedChanged(object sender, EventArgs e)
        {
            m_settings.CustomTemplate = SetCustomTemplate();
            OnContentEdited();
        }

        private void cbAlignment_SelectedIndexChanged(object sender, EventArgs e)
        {
            // The index is stored as is: 0 Left, 1 Right, 2 None, in the order the designer fills
            // the list.
            m_settings.Alignment = cbAlignment.SelectedIndex;
            OnContentEdited();
        }

        private void cbTemplates_SelectedIndexChanged(object sender, EventArgs e)
        {
            switch (cbTemplates.SelectedIndex)
            {
                // Indexes follow the designer's item list: Tiny, Medium, Full, Custom; only Custom
                // shows the checkbox group.
                case 0:
                    grpDisplay.Visible = false;
                    m_settings.CustomTemplate = m_settings.TinyTemplate;
                    break;
                case 1:
                    grpDisplay.Visible = false;
                    m_settings.CustomTemplate =  m_settings.MediumTemplate;
                    break;
                case 2:
                    grpDisplay.Visible = false;
                    m_settings.CustomTemplate =  m_settings.FullTemplate;
                    break;
                case 3:
                    grpDisplay.Visible = true;
                    m_settings.CustomTemplate = SetCustomTemplate();
                    break;
            }
            OnContentEdited();
        }

        private string SetCustomTemplate()
        {
            // bool.ToString gives True or False, so with only Title and Year checked the result is
            // False,False,False,True,True.
            return String.Format("{0},{1},{2},{3},{4}", chbxActors.Checked.ToString(), chbxDescription.Checked.ToString(), chbxImage.Checked.ToString(), chbxTitle.Checked.ToString(), chbxYear.Checked.ToString());
        }

        private void lnkDefault_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            // Writes to the default settings held since construction, not to the selected block,
            // whose own settings stay unchanged.
            m_default.DefaultTemplate = m_settings.CustomTemplate;
        }
        #endregion


    }
}
