using System;
using System.Drawing;
using System.Windows.Forms;
using WindowsLive.Writer.Api;
using ImdbServices;


namespace InsertIMDBInfo
{
    partial class ContentEditor
    {
        #region Class Variables

        private System.ComponentModel.IContainer components = null;
        private Label lblHeading;
        private GroupBox grpDisplay;
        private CheckBox chbxYear;
        private CheckBox chbxDescription;
        private CheckBox chbxImage;
        private CheckBox chbxActors;
        private CheckBox chbxTitle;
        private LinkLabel lnklblImdbLink;
        private ISmartContent m_content;
        private GroupBox grpOptions;
        private PluginSettings m_settings;
        private PluginSettings m_default;
        private ComboBox cbAlignment;
        private Label lblAlignment;
        private ComboBox cbTemplates;
        private Label lblTemplate;
        private GroupBox grpTemplate;
        private LinkLabel lnkDefault;
        #endregion

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.lblHeading = new System.Windows.Forms.Label();
            this.grpDisplay = new System.Windows.Forms.GroupBox();
            this.chbxYear = new System.Windows.Forms.CheckBox();
            this.chbxDescription = new System.Windows.Forms.CheckBox();
            this.chbxImage = new System.Windows.Forms.CheckBox();
            this.chbxActors = new System.Windows.Forms.CheckBox();
            this.chbxTitle = new System.Windows.Forms.CheckBox();
            this.lnklblImdbLink = new System.Windows.Forms.LinkLabel();
            this.grpOptions = new System.Windows.Forms.GroupBox();
            this.lblAlignment = new System.Windows.Forms.Label();
            this.cbAlignment = new System.Windows.Forms.ComboBox();
            this.lblTemplate = new System.Windows.Forms.Label();
            this.cbTemplates = new System.Windows.Forms.ComboBox();
            this.grpTemplate = new System.Windows.Forms.GroupBox();
            this.lnkDefault = new System.Windows.Forms.LinkLabel();
            this.grpDisplay.SuspendLayout();
            this.grpOptions.SuspendLayout();
            this.grpTemplate.SuspendLayout();
            this.SuspendLayout();
            // 
            // lblHeading
            // 
            this.lblHeading.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.lblHeading.BackColor = System.Drawing.Color.White;
            this.lblHeading.Font = new System.Drawing.Font("Microsoft Sans Serif", 15F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblHeading.Location = new System.Drawing.Point(0, 0);
            this.lblHeading.Name = "lblHeading";
            this.lblHeading.Size = new System.Drawing.Size(174, 30);
            this.lblHeading.TabIndex = 0;
            this.lblHeading.Text = "IMDb Info";
            this.lblHeading.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // grpDisplay
            // 
            this.grpDisplay.Controls.Add(this.chbxYear);
            this.grpDisplay.Controls.Add(this.chbxDescription);
            this.grpDisplay.Controls.Add(this.chbxImage);
            this.grpDisplay.Controls.Add(this.chbxActors);
            this.grpDisplay.Controls.Add(this.chbxTitle);
            this.grpDisplay.Location = new System.Drawing.Point(5, 230);
            this.grpDisplay.Name = "grpDisplay";
            this.grpDisplay.Size = new System.Drawing.Size(155, 142);
            this.grpDisplay.TabIndex = 1;
            this.grpDisplay.TabStop = false;
            this.grpDisplay.Text = "Display:";
            this.grpDisplay.Visible = false;
            // 
            // chbxYear
            // 
            this.chbxYear.AutoSize = true;
            this.chbxYear.Location = new System.Drawing.Point(16, 107);
            this.chbxYear.Name = "chbxYear";
            this.chbxYear.Size = new System.Drawing.Size(48, 17);
            this.chbxYear.TabIndex = 4;
            this.chbxYear.Text = "Year";
            this.chbxYear.UseVisualStyleBackColor = true;
            this.chbxYear.CheckedChanged += new System.EventHandler(this.chbxYear_CheckedChanged);
            // 
            // chbxDescription
            // 
            this.chbxDescription.AutoSize = true;
            this.chbxDescription.Location = new System.Drawing.Point(16, 86);
            this.chbxDescription.Name = "chbxDescription";
            this.chbxDescription.Size = new System.Drawing.Size(79, 17);
            this.chbxDescription.TabIndex = 3;
            this.chbxDescription.Text = "Description";
            this.chbxDescription.UseVisualStyleBackColor = true;
            this.chbxDescription.CheckedChanged += new System.EventHandler(this.chbxDescription_CheckedChanged);
            // 
            // chbxImage
            // 
            this.chbxImage.AutoSize = true;
            this.chbxImage.Location = new System.Drawing.Point(16, 66);
            this.chbxImage.Name = "chbxImage";
            this.chbxImage.Size = new System.Drawing.Size(76, 17);
            this.chbxImage.TabIndex = 2;
            this.chbxImage.Text = "Film Image";
            this.chbxImage.UseVisualStyleBackColor = true;
            this.chbxImage.CheckedChanged += new System.EventHandler(this.chbxImage_CheckedChanged);
            // 
            // chbxActors
            // 
            this.chbxActors.AutoSize = true;
            this.chbxActors.Location = new System.Drawing.Point(16, 46);
            this.chbxActors.Name = "chbxActors";
            this.chbxActors.Size = new System.Drawing.Size(56, 17);
            this.chbxActors.TabIndex = 1;
            this.chbxActors.Text = "Actors";
            this.chbxActors.UseVisualStyleBackColor = true;
            this.chbxActors.CheckedChanged += new System.EventHandler(this.chbxActors_CheckedChanged);
            // 
            // chbxTitle
            // 
            this.chbxTitle.AutoSize = true;
            this.chbxTitle.Location = new System.Drawing.Point(16, 26);
            this.chbxTitle.Name = "chbxTitle";
            this.chbxTitle.Size = new System.Drawing.Size(46, 17);
            this.chbxTitle.TabIndex = 0;
            this.chbxTitle.Text = "Title";
            this.chbxTitle.UseVisualStyleBackColor = true;
            this.chbxTitle.CheckedChanged += new System.EventHandler(this.chbxTitle_CheckedChanged);
            // 
            // lnklblImdbLink
            // 
            this.lnklblImdbLink.AutoSize = true;
            this.lnklblImdbLink.Location = new System.Drawing.Point(19, 391);
            this.lnklblImdbLink.Name = "lnklblImdbLink";
            this.lnklblImdbLink.Size = new System.Drawing.Size(98, 13);
            this.lnklblImdbLink.TabIndex = 8;
            this.lnklblImdbLink.TabStop = true;
            this.lnklblImdbLink.Text = "Go to IMDb page...";
            this.lnklblImdbLink.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.lnklblImdbLink_LinkClicked);
            // 
            // grpOptions
            // 
            this.grpOptions.Controls.Add(this.grpTemplate);
            this.grpOptions.Controls.Add(this.cbAlignment);
            this.grpOptions.Controls.Add(this.lblAlignment);
            this.grpOptions.Location = new System.Drawing.Point(5, 50);
            this.grpOptions.Name = "grpOptions";
            this.grpOptions.Size = new System.Drawing.Size(153, 174);
            this.grpOptions.TabIndex = 9;
            this.grpOptions.TabStop = false;
            this.grpOptions.Text = "Options";
            // 
            // lblAlignment
            // 
            this.lblAlignment.AutoSize = true;
            this.lblAlignment.Location = new System.Drawing.Point(14, 23);
            this.lblAlignment.Name = "lblAlignment";
            this.lblAlignment.Size = new System.Drawing.Size(56, 13);
            this.lblAlignment.TabIndex = 0;
            this.lblAlignment.Text = "Alignment:";
            // 
            // cbAlignment
            // 
            this.cbAlignment.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbAlignment.FormattingEnabled = true;
            this.cbAlignment.Items.AddRange(new object[] {
            "Left",
            "Right",
            "None"});
            this.cbAlignment.Location = new System.Drawing.Point(15, 46);
            this.cbAlignment.Name = "cbAlignment";
            this.cbAlignment.Size = new System.Drawing.Size(121, 21);
            this.cbAlignment.TabIndex = 1;
            this.cbAlignment.SelectedIndexChanged += new System.EventHandler(this.cbAlignment_SelectedIndexChanged);
            // 
            // lblTemplate
            // 
            this.lblTemplate.AutoSize = true;
            this.lblTemplate.Location = new System.Drawing.Point(6, 16);
            this.lblTemplate.Name = "lblTemplate";
            this.lblTemplate.Size = new System.Drawing.Size(54, 13);
            this.lblTemplate.TabIndex = 2;
            this.lblTemplate.Text = "Template:";
            // 
            // cbTemplates
            // 
            this.cbTemplates.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbTemplates.FormattingEnabled = true;
            this.cbTemplates.Items.AddRange(new object[] {
            "Tiny",
            "Medium",
            "Full",
            "Custom"});
            this.cbTemplates.Location = new System.Drawing.Point(9, 36);
            this.cbTemplates.Name = "cbTemplates";
            this.cbTemplates.Size = new System.Drawing.Size(121, 21);
            this.cbTemplates.TabIndex = 3;
            this.cbTemplates.SelectedIndexChanged += new System.EventHandler(this.cbTemplates_SelectedIndexChanged);
            // 
            // grpTemplate
            // 
            this.grpTemplate.Controls.Add(this.lnkDefault);
            this.grpTemplate.Controls.Add(this.lblTemplate);
            this.grpTemplate.Controls.Add(this.cbTemplates);
            this.grpTemplate.Location = new System.Drawing.Point(6, 74);
            this.grpTemplate.Name = "grpTemplate";
            this.grpTemplate.Size = new System.Drawing.Size(141, 94);
            this.grpTemplate.TabIndex = 4;
            this.grpTemplate.TabStop = false;
            this.grpTemplate.Text = "Template Options";
            // 
            // lnkDefault
            // 
            this.lnkDefault.AutoSize = true;
            this.lnkDefault.Location = new System.Drawing.Point(8, 63);
            this.lnkDefault.Name = "lnkDefault";
            this.lnkDefault.Size = new System.Drawing.Size(72, 13);
            this.lnkDefault.TabIndex = 4;
            this.lnkDefault.TabStop = true;
            this.lnkDefault.Text = "Set as default";
            this.lnkDefault.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.lnkDefault_LinkClicked);
            // 
            // ContentEditor
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.grpOptions);
            this.Controls.Add(this.lnklblImdbLink);
            this.Controls.Add(this.grpDisplay);
            this.Controls.Add(this.lblHeading);
            this.Name = "ContentEditor";
            this.Size = new System.Drawing.Size(174, 431);
            this.grpDisplay.ResumeLayout(false);
            this.grpDisplay.PerformLayout();
            this.grpOptions.ResumeLayout(false);
            this.grpOptions.PerformLayout();
            this.grpTemplate.ResumeLayout(false);
            this.grpTemplate.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }
        #endregion
    }
}
