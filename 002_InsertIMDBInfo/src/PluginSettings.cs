/*
 * Keeps a film's link, text fields, image address, display flags, alignment and template strings
 * in the host-supplied IProperties store, each under its own string key. Every getter supplies a
 * default for keys never written. Only the store is held, so values live and persist there.
 * Template strings are comma-separated booleans, which ParseTemplateOptions turns into a bool
 * array.
 */
using System;
using System.Collections.Generic;
using System.Text;

using WindowsLive.Writer.Api;

namespace InsertIMDBInfo
{
    public class PluginSettings
    {
        /// <summary>
        /// Every property reads and writes through this store, so it must be set by the constructor
        /// before any property is used.
        /// </summary>
        private IProperties m_properties;
        /// <summary>
        /// These strings are the storage keys; renaming one leaves earlier saved values
        /// unreachable, and the getter then returns its default.
        /// </summary>
        private const string IMDBLINK = "IMDBLINK";

        private const string FILMTITLE = "FILMTITLE";
        private const string FILMYEAR = "FILMYEAR";
        private const string FILMACTORS = "FILMACTORS";
        private const string FILMDESCRIPTION = "FILMDESCRIPTION";
        private const string IMAGEURL = "IMAGEURL";

        private const string DISPLAYIMAGE = "DISPLAYIMAGE";
        private const string DISPLAYTITLE = "DISPLAYTITLE";
        private const string DISPLAYACTORS = "DISPLAYACTORS";
        private const string DISPLAYDESCRIPTION = "DISPLAYDESCRIPTION";
        private const string DISPLAYYEAR = "DISPLAYYEAR";

        private const string ALIGNMENT = "ALIGNMENT";

        private const string CUSTOMTEMPLATE = "CUSTOMTEMPLATE";
        private const string DEFAULTTEMPLATE = "DEFAULTTEMPLATE";

        /// <summary>
        /// Plain fields, not saved in the store; each holds five flags, so parsing TinyTemplate
        /// gives {false,false,true,false,false}, with only the third flag on.
        /// </summary>
        public string FullTemplate = "True,True,True,True,True";
        public string TinyTemplate = "False,False,True,False,False";
        public string MediumTemplate = "False,True,True,True,False";

        public PluginSettings(IProperties properties)
        {
            this.m_properties = properties;
        }

        #region Properties

        public string IMDbLink
        {
            // Returns an empty string when the key has never been set.
            get { return m_properties.GetString(IMDBLINK, ""); }
            set { m_properties.SetString(IMDBLINK, value); }
        }

        public string Title
        {
            get { return m_properties.GetString(FILMTITLE, ""); }
            set { m_properties.SetString(FILMTITLE, value); }
        }

        public string Year
        {
            get { return m_properties.GetString(FILMYEAR, ""); }
            set { m_properties.SetString(FILMYEAR, value); }
        }

        public string Actors
        {
            get { return m_properties.GetString(FILMACTORS, ""); }
            set { m_properties.SetString(FILMACTORS, value); }
        }

        public string Description
        {
            get { return m_properties.GetString(FILMDESCRIPTION, ""); }
            set { m_properties.SetString(FILMDESCRIPTION, value); }
        }

        public string ImageUrl
        {
            get { return m_properties.GetString(IMAGEURL, ""); }
            set { m_properties.SetString(IMAGEURL, value); }
        }

        public bool DisplayActors
        {
            // Display flags default to true, so a section counts as shown until it is turned off.
            get { return m_properties.GetBoolean(DISPLAYACTORS, true); }
            set { m_properties.SetBoolean(DISPLAYACTORS, value); }
        }

        public bool DisplayDescription
        {
            get { return m_properties.GetBoolean(DISPLAYDESCRIPTION, true); }
            set { m_properties.SetBoolean(DISPLAYDESCRIPTION, value); }
        }

        public bool DisplayImage
        {
            get { return m_properties.GetBoolean(DISPLAYIMAGE, true); }
            set { m_properties.SetBoolean(DISPLAYIMAGE, value); }
        }

        public bool DisplayTitle
        {
            get { return m_properties.GetBoolean(DISPLAYTITLE, true); }
            set { m_properties.SetBoolean(DISPLAYTITLE, value); }
        }

        public bool DisplayYear
        {
            get { return m_properties.GetBoolean(DISPLAYYEAR, true); }
            set { m_properties.SetBoolean(DISPLAYYEAR, value); }
        }

        public int Alignment
        {
            // Defaults to 0 when unset.
            get { return m_properties.GetInt(ALIGNMENT, 0); }
            set { m_properties.SetInt(ALIGNMENT, value); }
        }

        public string CustomTemplate
        {
            // Lower-case defaults still parse, because Convert.ToBoolean ignores case.
            get { return m_properties.GetString(CUSTOMTEMPLATE, "true,true,true,true,true"); }
            set { m_properties.SetString(CUSTOMTEMPLATE, value); }
        }

        public string DefaultTemplate
        {
            get { return m_properties.GetString(DEFAULTTEMPLATE, "true,true,true,true,true"); }
            set { m_properties.SetString(DEFAULTTEMPLATE, value); }
        }

        #endregion

        /// <summary>
        /// Splits on commas and drops empty entries, so "true,,false" yields two values and an
        /// empty string yields an empty array; the count is not checked against five.
        /// </summary>
        public bool[] ParseTemplateOptions(string options)
        {
            char[] delimiters = new char[] { ',' };
            List<bool> options_list = new List<bool>();
            string[] string_options = options.Split(delimiters, StringSplitOptions.RemoveEmptyEntries);
            foreach (string item in string_options)
            {
                // Throws FormatException for any entry that is not a boolean word.
                options_list.Add(Convert.ToBoolean(item));
            }
            return options_list.ToArray();
        }
    }
}
