using System;
using System.Collections.Generic;
using System.Windows.Forms;
using ImdbServices;

namespace InsertIMDBInfo
{
    /// <summary>
    /// Searches a title, lists the popular, exact and partial matches, and on OK downloads the chosen
    /// film's details. The dialog closes with OK once they arrive.
    /// </summary>
    public partial class SearchForm : Form
    {
        #region Constructor
        public SearchForm()
        {
            InitializeComponent();
            m_imdb.SearchResultsDownloaded += new IMDB.SearchResultsDownloadedEventHandler(m_imdb_SearchResultsDownloaded);
            m_imdb.MovieInfoDownloaded += new IMDB.MovieInfoDownloadedEventHandler(m_imdb_MovieInfoDownloaded);
        }
        #endregion

        #region Properties
        /// <summary>The chosen film's details, set when the dialog closes with OK.</summary>
        public Movie Movie
        {
            get { return m_movie; }
        }
        #endregion

        #region Event Handlers
        private void btnSearch_Click(object sender, EventArgs e)
        {
            if (txtTitle.Text.Trim().Length == 0)
            {
                lblStatus.Text = "Type a title to search for.";
                return;
            }
            lstResults.Items.Clear();
            // Only one lookup can run at a time, so both buttons wait for its event.
            btnSearch.Enabled = false;
            btnOK.Enabled = false;
            lblStatus.Text = "Searching...";
            m_imdb.SearchMovieAsync(txtTitle.Text.Trim(), true, true);
        }

        void m_imdb_SearchResultsDownloaded(MoviesResultset M)
        {
            btnSearch.Enabled = true;
            if (M == null)
            {
                lblStatus.Text = "The search failed.";
                return;
            }
            // A film can stand in more than one group; it is listed once.
            List<long> codes = new List<long>();
            foreach (List<Movie> group in new List<Movie>[] { M.PopularTitles, M.ExactMatches, M.PartialMatches })
            {
                foreach (Movie movie in group)
                {
                    if (codes.Contains(movie.ImdbID)) continue;
                    codes.Add(movie.ImdbID);
                    lstResults.Items.Add(movie);
                }
            }
            if (lstResults.Items.Count == 0)
            {
                lblStatus.Text = "No film found.";
                return;
            }
            lstResults.SelectedIndex = 0;
            btnOK.Enabled = true;
            lblStatus.Text = "Choose a film and press OK.";
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            Movie chosen = lstResults.SelectedItem as Movie;
            if (chosen == null) return;
            btnSearch.Enabled = false;
            btnOK.Enabled = false;
            lblStatus.Text = "Downloading the film's details...";
            m_imdb.GetMovieInfoAsync(chosen.ImdbID);
        }

        void m_imdb_MovieInfoDownloaded(Movie M)
        {
            if (M == null)
            {
                btnSearch.Enabled = true;
                btnOK.Enabled = true;
                lblStatus.Text = "The film's details could not be downloaded.";
                return;
            }
            m_movie = M;
            DialogResult = DialogResult.OK;
        }
        #endregion
    }
}
