// Stand-in for the film site www.imdb.com, which can't be reached here: an HTTP server that the
// library reaches as its proxy. Its find, title and name pages have the shape the library's parser
// reads, and are computed from catalog.txt beside it; the images it serves are blank PNGs.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Net;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;

namespace ImdbSite
{
    public class Film
    {
        public long Code;
        public string Title, Year, Rating, Minutes, Tagline, Plot;
        public long Votes;
        public string[] Genres, Languages;
        public long[] Directors, Writers;
        public List<KeyValuePair<long, string>> Cast = new List<KeyValuePair<long, string>>();
    }

    public class Site
    {
        public const string Root = "http://www.imdb.com";
        public readonly Dictionary<long, Film> Films = new Dictionary<long, Film>();
        public readonly Dictionary<long, string> People = new Dictionary<long, string>();
        private HttpListener listener;

        public Site(string catalogPath)
        {
            foreach (string line in File.ReadAllLines(catalogPath))
            {
                string[] f = line.Split('|');
                if (f[0] == "person")
                    People[long.Parse(f[1])] = f[2];
                else if (f[0] == "film")
                {
                    Film film = new Film
                    {
                        Code = long.Parse(f[1]), Title = f[2], Year = f[3], Rating = f[4], Votes = long.Parse(f[5]),
                        Minutes = f[6], Genres = List(f[7]), Languages = List(f[8]),
                        Directors = List(f[9]).Select(long.Parse).ToArray(), Writers = List(f[10]).Select(long.Parse).ToArray(),
                        Tagline = f[11], Plot = f[12]
                    };
                    foreach (string row in f[13].Split(';'))
                    {
                        string[] cell = row.Split('=');
                        film.Cast.Add(new KeyValuePair<long, string>(long.Parse(cell[0]), cell[1]));
                    }
                    Films[film.Code] = film;
                }
            }
        }

        private static string[] List(string field)
        {
            return field.Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries);
        }

        /// <summary>Answers on every address of the port, as Mono's listener needs for proxied requests.</summary>
        public void Start(int port)
        {
            listener = new HttpListener();
            listener.Prefixes.Add("http://*:" + port + "/");
            listener.Start();
            new Thread(Serve) { IsBackground = true }.Start();
        }

        public void Stop()
        {
            listener.Close();
        }

        private void Serve()
        {
            while (listener.IsListening)
            {
                HttpListenerContext context;
                try { context = listener.GetContext(); }
                catch (Exception) { return; }
                ThreadPool.QueueUserWorkItem(_ => Answer(context));
            }
        }

        private void Answer(HttpListenerContext context)
        {
            HttpListenerResponse response = context.Response;
            try
            {
                string path = context.Request.Url.AbsolutePath;
                Match code = Regex.Match(path, @"^/(title/tt|name/nm)(\d+)/?$");
                long number = code.Success ? long.Parse(code.Groups[2].Value) : 0;
                byte[] body = null;
                string type = "text/html; charset=utf-8";
                if (path == "/find")
                {
                    string query = Regex.Match(context.Request.Url.Query, "[?&]q=([^&]*)").Groups[1].Value;
                    string[] words = query.Split(new[] { '+' }, StringSplitOptions.RemoveEmptyEntries).Select(WebUtility.UrlDecode).ToArray();
                    string page = Find(string.Join(" ", words), out long redirect);
                    if (redirect > 0)
                    {
                        response.Redirect(Root + "/title/tt" + redirect.ToString("0000000") + "/");
                        response.Close();
                        return;
                    }
                    body = Encoding.UTF8.GetBytes(page);
                }
                else if (code.Groups[1].Value == "title/tt" && Films.ContainsKey(number))
                    body = Encoding.UTF8.GetBytes(TitlePage(Films[number]));
                else if (code.Groups[1].Value == "name/nm" && People.ContainsKey(number))
                    body = Encoding.UTF8.GetBytes(NamePage(number));
                else if (path.StartsWith("/images/") && path.EndsWith(".png"))
                {
                    body = BlankPng();
                    type = "image/png";
                }
                if (body == null)
                {
                    response.StatusCode = 404;
                    body = Encoding.UTF8.GetBytes("<html><body>Not found</body></html>\n");
                }
                // The page is compressed as the request allows; deflate is taken first when both are.
                string accepted = context.Request.Headers["Accept-Encoding"] ?? "";
                foreach (string encoding in new[] { "deflate", "gzip" })
                    if (accepted.Contains(encoding))
                    {
                        body = Compress(body, encoding);
                        response.AddHeader("Content-Encoding", encoding);
                        break;
                    }
                response.ContentType = type;
                response.ContentLength64 = body.Length;
                response.OutputStream.Write(body, 0, body.Length);
                response.Close();
            }
            catch (Exception e)
            {
                Console.Error.WriteLine(e);
                response.Abort();
            }
        }

        private static byte[] Compress(byte[] body, string encoding)
        {
            using (MemoryStream packed = new MemoryStream())
            {
                using (Stream stream = encoding == "gzip" ? (Stream)new GZipStream(packed, CompressionMode.Compress) : new DeflateStream(packed, CompressionMode.Compress))
                    stream.Write(body, 0, body.Length);
                return packed.ToArray();
            }
        }

        private static string[] Words(string text)
        {
            return Regex.Split(text.ToLowerInvariant(), "[^a-z0-9]+").Where(w => w.Length > 0).ToArray();
        }

        /// <summary>
        /// Exact: the title equals the query. Partial: it holds every word. Approximate: it holds some.
        /// Popular: the three matches with the most votes. A lone exact match is a redirect.
        /// </summary>
        public string Find(string query, out long redirect)
        {
            string[] words = Words(query);
            List<Film> exact = new List<Film>(), partial = new List<Film>(), approx = new List<Film>();
            foreach (Film film in Films.Values)
            {
                string[] titleWords = Words(film.Title);
                if (string.Equals(film.Title, query, StringComparison.OrdinalIgnoreCase)) exact.Add(film);
                else if (words.Length > 0 && words.All(titleWords.Contains)) partial.Add(film);
                else if (words.Any(titleWords.Contains)) approx.Add(film);
            }
            redirect = exact.Count == 1 && partial.Count == 0 && approx.Count == 0 ? exact[0].Code : 0;
            List<Film> popular = exact.Concat(partial).Concat(approx).OrderByDescending(f => f.Votes).Take(3).ToList();
            StringBuilder page = new StringBuilder("<html>\n<head><title>IMDb Search</title></head>\n<body>\n");
            Section(page, "<b>Popular Titles</b>", popular, true);
            Section(page, "<b>Titles (Exact Matches)</b>", exact, false);
            Section(page, "<b>Titles (Partial Matches)</b>", partial, false);
            Section(page, "<b>Titles (Approx Matches)</b>", approx, false);
            return page.Append("</body>\n</html>\n").ToString();
        }

        private static void Section(StringBuilder page, string heading, List<Film> films, bool thumbnails)
        {
            if (films.Count == 0) return;
            page.Append("<p>").Append(heading).Append(" (Displaying ").Append(films.Count).Append(" Results)<table>");
            int n = 0;
            foreach (Film film in films)
            {
                string link = "/title/tt" + film.Code.ToString("0000000") + "/";
                page.Append("<tr>");
                if (thumbnails) page.Append("<td><a href=\"").Append(link).Append("\"><img src=\"").Append(Root).Append("/images/tt").Append(film.Code.ToString("0000000")).Append(".png\" width=\"23\" height=\"32\"/></a></td>");
                page.Append("<td>").Append(++n).Append(".</td><td><a href=\"").Append(link).Append("\">").Append(Html(film.Title)).Append("</a> (").Append(film.Year).Append(")</td></tr>");
            }
            page.Append("</table>\n</p>\n");
        }

        private string PersonLink(long code)
        {
            return "<a href=\"/name/nm" + code.ToString("0000000") + "/\">" + Html(People[code]) + "</a>";
        }

        private string Credits(string heading, long[] codes)
        {
            return "<div class=\"info\">\n<h5>" + heading + (codes.Length > 1 ? "s" : "") + ":</h5>\n"
                + string.Join("<br/>", codes.Select(PersonLink)) + "<br/>\n</div>\n";
        }

        private static string Info(string heading, string body)
        {
            return "<div class=\"info\">\n<h5>" + heading + ":</h5>" + body + "\n</div>\n";
        }

        public string TitlePage(Film film)
        {
            string tt = "tt" + film.Code.ToString("0000000");
            StringBuilder page = new StringBuilder("<html>\n<head>\n<title>" + Html(film.Title) + " (" + film.Year + ")</title>\n</head>\n<body>\n");
            page.Append("<div class=\"photo\">\n<a name=\"poster\" href=\"/title/").Append(tt).Append("/posters\" title=\"").Append(Html(film.Title))
                .Append("\"><img border=\"0\" alt=\"").Append(Html(film.Title)).Append(" poster\" src=\"").Append(Root).Append("/images/").Append(tt).Append(".png\"/></a>\n</div>\n");
            page.Append("<div class=\"rating\">User Rating: <b>").Append(film.Rating).Append("/10</b> (").Append(film.Votes).Append(" votes)</div>\n");
            page.Append("<table class=\"cast\">");
            for (int i = 0; i < film.Cast.Count; i++)
            {
                string character = Html(film.Cast[i].Value);
                if (i == 0) character = "<a href=\"/character/ch" + (film.Code + i).ToString("0000000") + "/\">" + character + "</a>";
                page.Append("<tr class=\"").Append(i % 2 == 0 ? "odd" : "even").Append("\"><td class=\"hs\"></td><td class=\"nm\">").Append(PersonLink(film.Cast[i].Key))
                    .Append("</td><td class=\"ddd\"> ... </td><td class=\"char\">").Append(character).Append("</td></tr>");
            }
            page.Append("</table>\n");
            if (film.Tagline != "") page.Append(Info("Tagline", "\n" + Html(film.Tagline) + "\n<a class=\"tn15more inline\" href=\"/title/" + tt + "/taglines\">more</a>"));
            page.Append(Credits("Director", film.Directors)).Append(Credits("Writer", film.Writers));
            page.Append(Info("Genre", "\n" + string.Join(" | ", film.Genres.Select(g => "<a href=\"/Sections/Genres/" + g + "/\">" + Html(g) + "</a>"))
                + " <a class=\"tn15more inline\" href=\"/title/" + tt + "/keywords\">more</a>"));
            // The plot's text sits on the line after its heading; a video game's page calls it a summary.
            string plot = " <div class=\"info-content\">\n" + Html(film.Plot) + "\n";
            if (film.Title.Contains("(VG)")) page.Append(Info("Plot Summary", plot + "</div>"));
            else page.Append(Info("Plot Outline", plot + "<a class=\"tn15more inline\" href=\"/title/" + tt + "/plotsummary\">full summary</a></div>"));
            if (film.Minutes != "") page.Append(Info("Runtime", "\n" + film.Minutes + " min"));
            if (film.Languages.Length > 0) page.Append(Info("Language", "\n" + string.Join(" | ", film.Languages.Select(l => "<a href=\"/Sections/Languages/" + l + "/\">" + Html(l) + "</a>"))));
            return page.Append("</body>\n</html>\n").ToString();
        }

        public string NamePage(long code)
        {
            string nm = "nm" + code.ToString("0000000");
            return "<html>\n<head>\n<title>" + Html(People[code]) + "</title>\n</head>\n<body>\n<div class=\"photo\">\n"
                + "<a name=\"headshot\" href=\"/name/" + nm + "/photos\"><img src=\"" + Root + "/images/" + nm + ".png\" alt=\"" + Html(People[code]) + "\" width=\"100\" height=\"140\"/></a>\n"
                + "</div>\n<h1>" + Html(People[code]) + "</h1>\n</body>\n</html>\n";
        }

        private static string Html(string text)
        {
            return WebUtility.HtmlEncode(text);
        }

        private static byte[] BlankPng()
        {
            using (Bitmap image = new Bitmap(100, 140))
            using (MemoryStream png = new MemoryStream())
            {
                using (Graphics g = Graphics.FromImage(image)) g.Clear(Color.White);
                image.Save(png, ImageFormat.Png);
                return png.ToArray();
            }
        }
    }
}
