/*
 * Provides static helpers for an ASP.NET rich text editor, grouped by task: converting physical,
 * virtual and relative paths; rewriting query strings and link URLs; turning HTML into plain text;
 * repairing, sanitizing and Word-cleaning markup; escaping non-ASCII characters; and building file
 * names. Most methods are standalone string transforms that run a fixed chain of regular
 * expressions, so the order of the Replace calls inside a method matters. Plain-text extraction
 * first tries a tree parse through ConvertToXmlDocument and SafeHtmlParser, and uses regex
 * stripping when that parse throws. Sanitizing goes from StripTagsFromInput through a per-call
 * StripHandler, which reads its StripTagOption flags. The methods share no state.
 */
using System;
using System.IO;
using System.Xml;
using System.Text;
using System.Web;
using System.Web.UI;
using RTE.Tools;
using RTE.Impl;
using System.Text.RegularExpressions;

namespace RTE
{
	
	/// <summary>
	/// Stateless collection of helpers; every member except GetPlainText is static, so GetPlainText
	/// needs an instance.
	/// </summary>
	internal class EditorUtility
    {
        #region ProcessPhyPath
        /// <summary>
        /// Returns a file-system path: UNC and drive-letter paths unchanged, everything else
        /// resolved through ProcessWebPath and then Server.MapPath, so "~/", site-rooted and
        /// control-relative forms all map correctly.
        /// </summary>
        public static string ProcessPhyPath(HttpContext context, Control ctrl, string path)
        {
            if (context == null)
                throw new ArgumentNullException("context");
            if (path == null)
                throw new ArgumentNullException("path");

            // A leading double backslash (UNC) or a colon as the second character (drive letter,
            // e.g. "C:") marks the path as already physical.
            if (path.StartsWith(@"\\") || (path.Length > 1 && path[1] == ':'))
            {
                return path;
            }
            // ProcessWebPath would also accept a physical path, but those have already returned
            // above, so only virtual or relative forms reach this call.
            return context.Server.MapPath(ProcessWebPath(context, ctrl, path));
        }
        #endregion

        #region ProcessWebPath
        /// <summary>
        /// Normalizes any path form to a URL usable in the page: physical paths become "~/" or "/"
        /// paths, "~/" paths get the application root, site-rooted paths and full URLs pass
        /// through, and anything else is made relative to the control's or request's folder. The
        /// order of the checks decides which rule wins.
        /// </summary>
        public static string ProcessWebPath(HttpContext context, Control ctrl, string path)
        {
            if (context == null)
                throw new ArgumentNullException("context");
            if (path == null)
                throw new ArgumentNullException("path");

            string servbase;
            string curctrpath;
            #region Phy path translation

            // Same physical-path test as ProcessPhyPath; it must come before the "/" check because
            // a UNC path would otherwise not be recognised.
            if (path.StartsWith(@"\\")
                || (path.Length > 1 && path[1] == ':'))
            {
                // Forward slashes become backslashes so the prefix comparisons below against the
                // server's backslash paths can match.
                path = path.Replace('/', '\\');

                servbase = context.Request.PhysicalApplicationPath;
                // Case-insensitive prefix match against the application's physical root. Example:
                // root "C:\site\app\" and path "C:\site\app\img\a.gif" give "~/img/a.gif".
                if (path.ToLower().IndexOf(servbase.ToLower()) == 0)
                {
                    return "~/" + path.Remove(0, servbase.Length).Replace('\\', '/').TrimStart(new char[] { '/' });
                }

                // Falls back to the physical folder of the site root; a match produces a
                // site-rooted path starting with "/" instead of "~/".
                servbase = context.Server.MapPath("/");
                if (path.ToLower().IndexOf(servbase.ToLower()) == 0)
                {
                    return "/" + path.Remove(0, servbase.Length).Replace('\\', '/').TrimStart(new char[] { '/' });
                }

                // Physical paths outside both the application and the site root have no URL, so
                // the method throws rather than returning a file path.
                throw new Exception("Unable to translate physical path " + path + " to virtual path");
            }
            #endregion

            #region Partial virtual path translation
            // Already site-rooted; returned as is.
            if (path.StartsWith("/"))
                return path;

            // Replaces "~" with the application path minus its trailing slash. Example:
            // ApplicationPath "/app" and "~/img/a.gif" give "/app/img/a.gif"; for a root
            // application "/" trims to "" and the result is "/img/a.gif".
            if (path.StartsWith("~/"))
            {
                return context.Request.ApplicationPath.TrimEnd(new char[] { '/' }) + path.Remove(0, 1);
            }
            #endregion

            // Anything with a scheme separator is treated as a full URL and left untouched.
            if (path.IndexOf("://") != -1)
                return path;

            #region Relative path translation

            // Relative paths are anchored at the folder of the user control's template when a
            // control is given.
            if (ctrl != null)
            {
                curctrpath = ctrl.TemplateSourceDirectory;
            }
            else
            {
                // Without a control, uses the folder of the current request. Example: Request.Path
                // "/app/pages/edit.aspx" yields "/app/pages", and "x.gif" becomes
                // "/app/pages/x.gif".
                curctrpath = context.Request.Path;
                curctrpath = curctrpath.Substring(0, curctrpath.LastIndexOf("/"));
            }

            return curctrpath.TrimEnd(new char[] { '/' }) + "/" + path;
            #endregion
        }
        #endregion

        #region ReplaceParam
        /// <summary>
        /// Sets one query parameter in a URL and keeps every other part of the query in its
        /// original order. pname is matched case-insensitively, and the existing name's spelling is
        /// kept. pvalue is inserted exactly as given, with no URL encoding.
        /// </summary>
        public static string ReplaceParam(string url, string pname, string pvalue)
        {
            int tagsep = url.IndexOf("?");

            // With no query string at all, the parameter simply becomes the first one.
            if (tagsep == -1)
            {
                return url + "?" + pname + "=" + pvalue;
            }
            else
            {
                // Splits only at the first "?", so any later "?" stays in the query part.
                string[] items = url.Split("?".ToCharArray(), 2);

                StringBuilder sb = new StringBuilder();
                sb.Append(items[0]);
                sb.Append("?");

                bool valuereplaced = false;
                // An empty query, as in "a.aspx?", produces one empty pair; it is copied as empty
                // and the parameter is then appended, giving "a.aspx?&p=9".
                string[] pairs = items[1].Split("&".ToCharArray());
                for (int i = 0; i < pairs.Length; i++)
                {
                    if (i != 0)
                        sb.Append("&");

                    // Splitting at most twice keeps any "=" inside a value intact. Example:
                    // "x=a=b" gives name "x" and value "a=b".
                    string[] paraData = pairs[i].Split("=".ToCharArray(), 2);
                    // Flags without "=" (e.g. "debug") are copied unchanged and never count as a
                    // match.
                    if (paraData.Length != 2)
                    {
                        sb.Append( paraData[0] );
                        continue;
                    }

                    sb.Append(paraData[0]);
                    sb.Append("=");

                    // Every pair with a matching name is replaced, not only the first. Example:
                    // "a.aspx?x=1&p=2" with pname "P" and pvalue "9" gives "a.aspx?x=1&p=9".
                    if (String.Compare(paraData[0], pname, true) == 0)
                    {
                        // got it
                        valuereplaced = true;
                        sb.Append(pvalue);
                    }
                    else
                    {
                        // not the param we want to replace
                        sb.Append(paraData[1]);
                    }
                }

                // No existing pair matched, so the parameter is appended at the end of the query.
                if (valuereplaced == false)
                {
                    // not replaced
                    sb.Append("&");
                    sb.Append(pname);
                    sb.Append("=");
                    sb.Append(pvalue);
                }

                return sb.ToString();
            }
        }
        #endregion

        #region GetPlainText
        /// <summary>
        /// Parses the HTML into a DOM and returns the concatenated text of all nodes; unlike
        /// ExtractPlainTextOutOfHtml it has no fallback, so parse failures propagate to the caller.
        /// </summary>
        public string GetPlainText(string html)
        {
            XmlDocument doc = ConvertToXmlDocument(html);
            string text = doc.DocumentElement.InnerText;
            return text;
        }
        #endregion

        #region ConvertWordToHTML
        /// <summary>
        /// Thin wrapper; all Word-specific cleanup happens in WordFilter.CleanWord.
        /// </summary>
        public static string ConvertWordToHTML(string String_Word)
        {
            return WordFilter.CleanWord(String_Word);
        }
        #endregion

        #region ExtractPlainTextOutOfHtml
        /// <summary>
        /// Strip all html tags out of the string.
        /// </summary>
        /// <param name="html">html text</param>
        /// <returns>plain string</returns>
        public static string ExtractPlainTextOutOfHtml(string html)
        {
            // Null and empty input both give an empty string, never null.
            if (html == null || html == "")
                return "";
            try {
                // The DOM route is tried first; its InnerText joins text nodes with no line breaks
                // added.
                return ConvertToXmlDocument(html).DocumentElement.InnerText;
            } catch {
                // Fallback used when the parser throws: a regex chain that approximates line
                // structure from br, p, hr and heading tags.
                string noHTML = html;
                RegexOptions std = RegexOptions.IgnoreCase | RegexOptions.Multiline;
               
                if (noHTML != null     || noHTML != string.Empty)
                {
                    // Runs of spaces and newlines are collapsed first, so the newlines inserted by
                    // the later steps for br and p are not collapsed away.
                    noHTML = System.Text.RegularExpressions.Regex.Replace(noHTML
                        , "[ \n]+", " "
                        , std);

                    noHTML = System.Text.RegularExpressions.Regex.Replace(noHTML
                        , "<script[^>]*>.*\\?</script>", ""
                        , std);

                    // Must run before the generic tag removal further down, otherwise the br tags
                    // would vanish without leaving a line break.
                    noHTML = System.Text.RegularExpressions.Regex.Replace(noHTML
                        , "<br[^>]*>", "\n"
                        , std);

                    noHTML = System.Text.RegularExpressions.Regex.Replace(noHTML
                        , "<p [^>]*>", "\n\n"
                        , std);

                    noHTML = System.Text.RegularExpressions.Regex.Replace(noHTML
                        , "</p [^>]*>", "\n\n"
                        , std);

                    noHTML = System.Text.RegularExpressions.Regex.Replace(noHTML
                        , "<p>", "\n\n"
                        , std);

                    noHTML = System.Text.RegularExpressions.Regex.Replace(noHTML
                        , "</p>", "\n\n"
                        , std);

                    noHTML = System.Text.RegularExpressions.Regex.Replace(noHTML
                        , "<hr>", "\n"
                        , std);

                    noHTML = System.Text.RegularExpressions.Regex.Replace(noHTML
                        , "<!--.*\\?-->", ""
                        , std);

                    noHTML = System.Text.RegularExpressions.Regex.Replace(noHTML
                        , "</h2>", "\n"
                        , std);

                    noHTML = System.Text.RegularExpressions.Regex.Replace(noHTML
                        , "</h3>"
                        , "\n", std);

                    noHTML = System.Text.RegularExpressions.Regex.Replace(noHTML
                        , "</h4>", "\n"
                        , std);

                    // Removes every remaining tag; only the tags converted above leave a trace in
                    // the output.
                    noHTML = System.Text.RegularExpressions.Regex.Replace(noHTML
                        , "<[^>]*>", ""
                        , std);

                    // Drops the single space that the first collapse can leave after an inserted
                    // newline.
                    noHTML = System.Text.RegularExpressions.Regex.Replace(noHTML
                        , "\n ", "\n"
                        , std);

                    noHTML = System.Text.RegularExpressions.Regex.Replace(noHTML
                        , "<p>", "\n\n"
                        , std);
                }
                return noHTML;
            }
            
        }
        #endregion

        #region ExtractPlainTextWithLinefeedsOutOfHtml
        /// <summary>
        /// Strip out tags but leave linefeeds between paragraphs
        /// to make the result more readable.
        /// </summary>
        /// <param name="source">html text</param>
        /// <returns>plain string</returns>
        public static string ExtractPlainTextWithLinefeedsOutOfHtml(string source)
        {
            // Any exception in the whole pipeline, including a null source, makes the method
            // return source unchanged.
            try
            {
                // First all CR, LF and tab characters are flattened to spaces, as a browser
                // renders them, so the following patterns, which run without Singleline, can still
                // match across original lines because no newlines are left.
                string result;

                // Remove HTML Development formatting
                // Replace line breaks with space
                // because browsers inserts space
                result = source.Replace("\r", " ");
                // Replace line breaks with space
                // because browsers inserts space
                result = result.Replace("\n", " ");
                // Remove step-formatting
                result = result.Replace("\t", string.Empty);
                // Remove repeating speces becuase browsers ignore them
                result = System.Text.RegularExpressions.Regex.Replace(result,
                                                                      @"( )+", " ");

                // Remove the header (prepare first by clearing attributes)
                result = System.Text.RegularExpressions.Regex.Replace(result,
                         @"<( )*head([^>])*>", "<head>",
                         System.Text.RegularExpressions.RegexOptions.IgnoreCase);
                // Closing head tags are normalised to the plain "</head>" form the removal pattern
                // on the next statement expects.
                result = System.Text.RegularExpressions.Regex.Replace(result,
                         @"(<( )*(/)( )*head( )*>)", "</head>",
                         System.Text.RegularExpressions.RegexOptions.IgnoreCase);
                // Greedy ".*" removes everything from the first "<head>" to the last "</head>"
                // together with the header itself.
                result = System.Text.RegularExpressions.Regex.Replace(result,
                         "(<head>).*(</head>)", string.Empty,
                         System.Text.RegularExpressions.RegexOptions.IgnoreCase);

                // remove all scripts (prepare first by clearing attributes)
                result = System.Text.RegularExpressions.Regex.Replace(result,
                         @"<( )*script([^>])*>", "<script>",
                         System.Text.RegularExpressions.RegexOptions.IgnoreCase);
                // Same two-step normalisation as for head: opening and closing script tags are
                // reduced to bare forms first.
                result = System.Text.RegularExpressions.Regex.Replace(result,
                         @"(<( )*(/)( )*script( )*>)", "</script>",
                         System.Text.RegularExpressions.RegexOptions.IgnoreCase);
                // Lazy ".*?" removes each script block separately, so text between two scripts
                // survives.
                result = System.Text.RegularExpressions.Regex.Replace(result,
                         @"(<script>).*?(</script>)", string.Empty,
                         System.Text.RegularExpressions.RegexOptions.IgnoreCase);

                // remove all styles (prepare first by clearing attributes)
                result = System.Text.RegularExpressions.Regex.Replace(result,
                         @"<( )*style([^>])*>", "<style>",
                         System.Text.RegularExpressions.RegexOptions.IgnoreCase);
                result = System.Text.RegularExpressions.Regex.Replace(result,
                         @"(<( )*(/)( )*style( )*>)", "</style>",
                         System.Text.RegularExpressions.RegexOptions.IgnoreCase);
                // Style blocks are removed block by block, like scripts.
                result = System.Text.RegularExpressions.Regex.Replace(result,
                         @"(<style>).*?(</style>)", string.Empty,
                         System.Text.RegularExpressions.RegexOptions.IgnoreCase);

                // insert tabs in spaces of <td> tags
                result = System.Text.RegularExpressions.Regex.Replace(result,
                         @"<( )*td([^>])*>", "\t",
                         System.Text.RegularExpressions.RegexOptions.IgnoreCase);
                
                // insert spaces in places of <BR> and <LI> tags
                result = System.Text.RegularExpressions.Regex.Replace(result,
                         @"<( )*br[^>]*>", "\r",
                         System.Text.RegularExpressions.RegexOptions.IgnoreCase);
                // List items start a new line, the same as br; table cells above become tabs so
                // columns stay apart.
                result = System.Text.RegularExpressions.Regex.Replace(result,
                         @"<( )*li[^>]*>", "\r",
                         System.Text.RegularExpressions.RegexOptions.IgnoreCase);
                
                // insert line paragraphs (double line breaks) in place
                // if <P>, <DIV> and <TR> tags
                result = System.Text.RegularExpressions.Regex.Replace(result,
                         @"<( )*div([^>])*>", "\r\r",
                         System.Text.RegularExpressions.RegexOptions.IgnoreCase);
                // Block-level tags (div, tr, p) start a paragraph, i.e. two line breaks.
                result = System.Text.RegularExpressions.Regex.Replace(result,
                         @"<( )*tr([^>])*>", "\r\r",
                         System.Text.RegularExpressions.RegexOptions.IgnoreCase);
                // Must run before the generic tag removal below, which would otherwise erase these
                // tags without a break.
                result = System.Text.RegularExpressions.Regex.Replace(result,
                         @"<( )*p([^>])*>", "\r\r",
                         System.Text.RegularExpressions.RegexOptions.IgnoreCase);

                // Remove remaining tags like <a>, links, images,
                // comments etc - anything thats enclosed inside < >
                result = System.Text.RegularExpressions.Regex.Replace(result,
                         @"<[^>]*>", string.Empty,
                         System.Text.RegularExpressions.RegexOptions.IgnoreCase);

                // replace special characters:
                result = System.Text.RegularExpressions.Regex.Replace(result,
                         @"&nbsp;", " ",
                         System.Text.RegularExpressions.RegexOptions.IgnoreCase);

                // The named entities are mapped one by one before the catch-all below, which would
                // otherwise delete them.
                result = System.Text.RegularExpressions.Regex.Replace(result,
                         @"&bull;", " * ",
                         System.Text.RegularExpressions.RegexOptions.IgnoreCase);
                result = System.Text.RegularExpressions.Regex.Replace(result,
                         @"&lsaquo;", "<",
                         System.Text.RegularExpressions.RegexOptions.IgnoreCase);
                result = System.Text.RegularExpressions.Regex.Replace(result,
                         @"&rsaquo;", ">",
                         System.Text.RegularExpressions.RegexOptions.IgnoreCase);
                result = System.Text.RegularExpressions.Regex.Replace(result,
                         @"&trade;", "(tm)",
                         System.Text.RegularExpressions.RegexOptions.IgnoreCase);
                result = System.Text.RegularExpressions.Regex.Replace(result,
                         @"&frasl;", "/",
                         System.Text.RegularExpressions.RegexOptions.IgnoreCase);
                result = System.Text.RegularExpressions.Regex.Replace(result,
                         @"&lt;", "<",
                         System.Text.RegularExpressions.RegexOptions.IgnoreCase);
                result = System.Text.RegularExpressions.Regex.Replace(result,
                         @"&gt;", ">",
                         System.Text.RegularExpressions.RegexOptions.IgnoreCase);
                result = System.Text.RegularExpressions.Regex.Replace(result,
                         @"&copy;", "(c)",
                         System.Text.RegularExpressions.RegexOptions.IgnoreCase);
                result = System.Text.RegularExpressions.Regex.Replace(result,
                         @"&reg;", "(r)",
                         System.Text.RegularExpressions.RegexOptions.IgnoreCase);
                // Remove all others
                result = System.Text.RegularExpressions.Regex.Replace(result,
                         @"&(.{2,6});", string.Empty,
                         System.Text.RegularExpressions.RegexOptions.IgnoreCase);


                // make line breaking consistent
                result = result.Replace("\n", "\r");

                // Remove extra line breaks and tabs:
                // replace over 2 breaks with 2 and over 4 tabs with 3 tabs
                // prepare first to remove any whitepsaces in between
                // the escaped characters and remove redundant tabs inbetween linebreaks
                result = System.Text.RegularExpressions.Regex.Replace(result,
                         "(\r)( )+(\r)", "\r\r",
                         System.Text.RegularExpressions.RegexOptions.IgnoreCase);
                // These four patterns remove spaces trapped between breaks and tabs so the
                // run-collapsing steps that follow see unbroken runs.
                result = System.Text.RegularExpressions.Regex.Replace(result,
                         "(\t)( )+(\t)", "\t\t",
                         System.Text.RegularExpressions.RegexOptions.IgnoreCase);
                result = System.Text.RegularExpressions.Regex.Replace(result,
                         "(\t)( )+(\r)", "\t\r",
                         System.Text.RegularExpressions.RegexOptions.IgnoreCase);
                result = System.Text.RegularExpressions.Regex.Replace(result,
                         "(\r)( )+(\t)", "\r\t",
                         System.Text.RegularExpressions.RegexOptions.IgnoreCase);
                // Remove redundant tabs
                result = System.Text.RegularExpressions.Regex.Replace(result,
                         "(\r)(\t)+(\r)", "\r\r",
                         System.Text.RegularExpressions.RegexOptions.IgnoreCase);
                // Remove multible tabs followind a linebreak with just one tab
                result = System.Text.RegularExpressions.Regex.Replace(result,
                         "(\r)(\t)+", "\r\t",
                         System.Text.RegularExpressions.RegexOptions.IgnoreCase);
                // Initial replacement target string for linebreaks
                string breaks = "\r\r\r";
                // Initial replacement target string for tabs
                string tabs = "\t\t\t\t\t";
                // Each pass replaces runs one character longer than the previous pass. Example:
                // six CRs become four in the first pass (two non-overlapping "\r\r\r" matches) and
                // two in the second, when the target is four CRs; tabs are capped at four in the
                // same way.
                for (int index = 0; index < result.Length; index++)
                {
                    // Runs of up to two CRs are never matched, so single and double line breaks
                    // survive.
                    result = result.Replace(breaks, "\r\r");
                    result = result.Replace(tabs, "\t\t\t\t");
                    breaks = breaks + "\r";
                    tabs = tabs + "\t";
                }

                // Thats it.
                try
                {
                    // Entity decoding is optional: if it throws, the text is returned with
                    // whatever entities remain.
                    result = SafeHtmlParser.ProcessEntities(result);
                }
                catch { }
                return result;
            
            }
            catch
            {
                // Any failure yields the original input rather than a partly stripped string.
                return source;
            }
	    }
        #endregion

        #region ConvertToXml()
        /// <summary>
        /// Fix malformatted html source.
        /// </summary>
        public static string ConvertToXml(string str, bool bLineAndIndent, bool encodeuniquechars, bool editcompletedocument)
        {
            // Repairs HTML by running it through SgmlReader and HtmlWriter. Any exception in that
            // step makes the original input the starting point. The later steps then run on
            // whichever string results: the "&amp;" fix, the optional html/body removal and the
            // optional non-ASCII escaping.
            string retString;
            try
            {
                // The reader parses with HTML DTD rules, folds element and attribute names to
                // lower case and drops whitespace-only nodes, so the writer's indentation is the
                // only formatting in the output.
                SgmlReader sr = new SgmlReader();
                sr.DocType = "HTML";
                sr.InputStream = new StringReader(str);
                sr.CaseFolding = CaseFolding.ToLower;
                sr.WhitespaceHandling = WhitespaceHandling.None;

                StringWriter outStringWriter = new StringWriter();
                // bLineAndIndent selects indented, multi-line output; otherwise everything is
                // written without added whitespace.
                HtmlWriter xw = new HtmlWriter(outStringWriter);
                if (bLineAndIndent)
                    xw.Formatting = Formatting.Indented;
                else
                    xw.Formatting = Formatting.None;

                // Copies node by node until the reader is exhausted; each WriteNode call writes
                // the current node with all its children.
                while (!sr.EOF)
                {
                    xw.WriteNode(sr, true);
                }
                xw.Close();
                retString = outStringWriter.ToString();
            }
            catch (Exception)
            {
                // Reached when parsing or writing throws.
                retString = str;	// return original input
            }
            // Some bug in .NET Xml Writer will quote the &quote; amp; entities.
            // We have to patch it after finished.
            retString = retString.Replace("&amp;", "&");

            // For fragment editing, the html and body wrappers the parser adds are removed and
            // only their contents are kept; head content stays.
            if (!editcompletedocument)
            {
                // strip out parent HTML tags
                retString = Regex.Replace(retString, "<html[^>]*>", "", RegexOptions.IgnoreCase | RegexOptions.Multiline);
                retString = Regex.Replace(retString, "</html[^>]*>", "", RegexOptions.IgnoreCase | RegexOptions.Multiline);
                retString = Regex.Replace(retString, "<body[^>]*>", "", RegexOptions.IgnoreCase | RegexOptions.Multiline);
                retString = Regex.Replace(retString, "</body[^>]*>", "", RegexOptions.IgnoreCase | RegexOptions.Multiline);
            }

            // escape unicode characters, like chinese and japanese into &#xxxxx; to properly display
            // in IE w/ lang in meta tag not defined
            if (encodeuniquechars)
                retString = EncodeUnicodeChars(retString);


            

            // The result is never null as long as str is not null.
            return retString;
        }
        #endregion

        #region ConvertToXmlDocument
        /// <summary>
        /// Builds a DOM with a synthetic &lt;xml/&gt; root and lets SafeHtmlParser fill it from the
        /// HTML, so the caller always gets a single root element even for fragments or several
        /// top-level tags.
        /// </summary>
        public static XmlDocument ConvertToXmlDocument(string str)
        {
            XmlDocument doc = new XmlDocument();
            doc.LoadXml("<xml/>");
            SafeHtmlParser.ParseHtml(doc.DocumentElement, str);
            return doc;
        }
        #endregion

        #region RemoveServerNamesFromUrls()
        public static string RemoveServerNamesFromUrls(string input, string servername)
        {
            if (input == null)
                throw new ArgumentNullException("input");
            if (servername == null)
                throw new ArgumentNullException("servername");

            // Group 1 keeps the attribute name and group 2 the optional opening quote, so the
            // replacement can write them back.
            StringBuilder sb = new StringBuilder("(href|src)\\s*=\\s*([\"']?)http(s?)://");
            foreach (char c in servername)
            {
                sb.Append("\\u");
                sb.Append(((int)c).ToString("x").PadLeft(4, '0'));
            }
            sb.Append("/");

            Regex regex = new Regex(sb.ToString(), RegexOptions.IgnoreCase | RegexOptions.Compiled | RegexOptions.Singleline);
            // The matched scheme and host are dropped, and the slash that ended the match is
            // written back so the path stays rooted.
            return regex.Replace(input, "$1=$2/");
        }
        #endregion

        #region ConvertRelativeToAbsoluteRefs()
        public static string ConvertRelativeToAbsoluteRefs(string UrlRoot, string UrlFolder, string html)
        {
            Regex re;

            // The attribute name must follow whitespace, and up to two quote or backslash
            // characters are accepted on each side so escaped quotes in script strings also match.
            string patt = @"(?<attrib>\shref|\ssrc|\sbackground)\s*?=\s*?(?<delim1>[""'\\]{0,2})(?!#|http|ftp|mailto|javascript)/(?<url>[^""'>\\]+)(?<delim2>[""'\\]{0,2})";
            string patt2 = @"@import\s+?(url)*['""(]{1,2}(?!http)\s*/(?<url>[^""')]+)['"")]{1,2}";

            re = new Regex(patt, RegexOptions.Multiline | RegexOptions.IgnoreCase);
            html = re.Replace(html, @"${attrib}=${delim1}" + UrlRoot + @"/${url}${delim2}");
            // Stupid regular expressions don't have partial substitutions
            re = new Regex(patt.Replace("/", ""), RegexOptions.Multiline | RegexOptions.IgnoreCase);
            html = re.Replace(html, @"${attrib}=${delim1}" + UrlFolder + @"/${url}${delim2}");

            // Handles @import url("/s.css") and the quoted-string form; each is rewritten to
            // @import url(UrlRoot/s.css).
            re = new Regex(patt2, RegexOptions.Multiline | RegexOptions.IgnoreCase);
            html = re.Replace(html, @"@import url(" + UrlRoot + @"/${url})");
            // Same two-pass order as above: after the root pass, relative @import targets get
            // UrlFolder.
            re = new Regex(patt2.Replace("/", ""), RegexOptions.Multiline | RegexOptions.IgnoreCase);
            html = re.Replace(html, @"@import url(" + UrlFolder + @"/${url})");

            return html;
        }
        #endregion

        #region RemoveAbsolutelLinkPaths()
        /// <summary>
        /// Removes a page's folder from link targets so they become relative to that folder.
        /// Example: abspath "/app/pages/edit.aspx" turns src="/app/pages/img/a.gif" into
        /// src="img/a.gif".
        /// </summary>
        public static string RemoveAbsolutelLinkPaths(string input, string abspath)
        {
            if (input == null)
                throw new ArgumentNullException("input");
            if (abspath == null)
                throw new ArgumentNullException("abspath");
            // A site-rooted path is required, so the LastIndexOf below always finds at least the
            // leading slash.
            if (! abspath.StartsWith("/"))
                throw new ArgumentException("abspath must starts with '/'", "abspath");

            // Keeps everything up to and including the last slash, i.e. the folder. Example:
            // "/app/pages/edit.aspx" becomes "/app/pages/".
            abspath = abspath.Substring(0, abspath.LastIndexOf('/') + 1);

            StringBuilder sb = new StringBuilder("(href|src)\\s*=\\s*([\"']?)");
            foreach (char c in abspath)
            {
                sb.Append("\\u");
                sb.Append(((int)c).ToString("x").PadLeft(4, '0'));
            }


            Regex regex = new Regex(sb.ToString(), RegexOptions.IgnoreCase | RegexOptions.Compiled | RegexOptions.Singleline);
            // Only the folder prefix is removed; the quote in group 2 is put back, and links
            // outside that folder do not match.
            return regex.Replace(input, "$1=$2");
        }
        #endregion

        #region StripScriptTagsFromInput()
        /// <summary>
        /// Convenience entry point: script removal with StripScriptTags set, other flags left as a
        /// new StripTagOption has them.
        /// </summary>
        public static string StripScriptTagsFromInput(string dirtyText)
        {
            StripTagOption option = new StripTagOption();
            option.StripScriptTags = true;
            return StripTagsFromInput(dirtyText, option);
        }
        #endregion

        #region StripTagsFromInput()
        /// <summary>
        /// Carries the option flags for one strip run and holds the tag and attribute regexes that
        /// the script-removal step uses.
        /// </summary>
        class StripHandler
        {
            /// <summary>
            /// Set by StripTagsFromInput before DoStrip runs; DoStrip reads it without a null
            /// check.
            /// </summary>
            public StripTagOption option;

            #region DoStrip
            /// <summary>
            /// Applies each enabled option in a fixed order. For iframe, link and style only the
            /// opening and closing tags are removed and any text between them stays in place.
            /// Script removal also rewrites the attributes of every remaining tag.
            /// </summary>
            internal string DoStrip(string dirtyText)
            {
                if (dirtyText == null)
                    throw new ArgumentNullException("dirtyText");

                if (option.StripIframeTags) {
                    dirtyText = Regex.Replace(dirtyText, "<iframe[^>]*>", "", RegexOptions.IgnoreCase | RegexOptions.Multiline);
                    dirtyText = Regex.Replace(dirtyText, "</iframe[^>]*>", "", RegexOptions.IgnoreCase | RegexOptions.Multiline);
                }

                if (option.StripLinkTags) {
                    dirtyText = Regex.Replace(dirtyText, "<link[^>]*>", "", RegexOptions.IgnoreCase | RegexOptions.Multiline);
                    dirtyText = Regex.Replace(dirtyText, "</link[^>]*>", "", RegexOptions.IgnoreCase | RegexOptions.Multiline);
                }

                if (option.StripStyleTags) {
                    dirtyText = Regex.Replace(dirtyText, "<style[^>]*>", "", RegexOptions.IgnoreCase | RegexOptions.Multiline);
                    dirtyText = Regex.Replace(dirtyText, "</style[^>]*>", "", RegexOptions.IgnoreCase | RegexOptions.Multiline);
                }

                if (option.StripScriptTags) {
                    // Whole script blocks, across line breaks, become a visible escaped comment
                    // text instead of vanishing.
                    dirtyText = Regex.Replace(dirtyText, "<script((.|\n)*?)</script>", "&lt;!-- Inject Script Filtered --&gt;", RegexOptions.IgnoreCase | RegexOptions.Multiline);
                    // Opening script tags with no closing tag after them are removed on their own.
                    dirtyText = Regex.Replace(dirtyText, "<script[^>]*>", "", RegexOptions.IgnoreCase | RegexOptions.Multiline);
                    // Finally every remaining opening tag with attributes is passed to OnTag to
                    // neutralise event handlers and script-carrying values.
                    dirtyText = DoTag(dirtyText);
                }

                return dirtyText; ;
            }
            #endregion

            #region
            /// <summary>
            /// Group 1 is the tag name and group 2 the raw attribute text; closing tags never match
            /// because the name may not start with "/".
            /// </summary>
            Regex re_tag = new Regex("<([^>\\s/]+)\\s*([^>]*)>", RegexOptions.Multiline);

            private string DoTag(string html)
            {
                return re_tag.Replace(html, new MatchEvaluator(OnTag));
            }

            /// <summary>
            /// Leaves tags without attribute text unchanged and rebuilds the others from the name
            /// and the sanitized attribute text.
            /// </summary>
            private string OnTag(Match m)
            {
                string tagname = m.Groups[2].Value;
                // tagname holds group 2, the attribute text, so this is the no-attributes case.
                if (tagname.Length == 0)
                    return m.Value;		// no attributes, return the original tag

                string attrline = m.Groups[2].Value;

                return "<" + m.Groups[1].Value + " " + DoAttr(attrline) + ">";
            }
            #endregion

            #region
            /// <summary>
            /// The value group takes everything after the first "=" to the end of the attribute
            /// text; OnAttr then separates the real value and passes the rest back through DoAttr.
            /// </summary>
            Regex re_attr = new Regex("\\s*([-a-zA-Z0-9_:]+)\\s*=\\s*([\\s\\S]*)", RegexOptions.Multiline);

            private string DoAttr(string attrline)
            {
                return re_attr.Replace(attrline, new MatchEvaluator(OnAttr));
            }

            /// <summary>
            /// Handles one name=value pair and recursively the text after it. Example: "width=100
            /// height=20" gives ' width="100"' followed by the result for "height=20", i.e. '
            /// height="20"'.
            /// </summary>
            private string OnAttr(Match m)
            {
                string sp = " ";
                string attrname = m.Groups[1].Value;
                string attrvalue = m.Groups[2].Value;
                // A trailing "name=" with nothing after it gets an explicit empty quoted value.
                if (attrvalue.Length == 0)
                    return sp + attrname + "=''";	// attribute without value

                string verify_name = attrname.ToLower();
                // Any attribute whose name starts with "on", in any case, is renamed with a
                // leading underscore (onclick becomes _onclick), so it no longer names an event
                // handler.
                if (verify_name.StartsWith("on"))
                {
                    attrname = "_" + attrname;
                }
                // A value starting with a double or single quote runs to the matching quote, and
                // that quote is kept in the output.
                char delimit = attrvalue[0];
                char new_delimit = delimit;
                int start = 1;
                // Unquoted values end at the next space and are rewritten with double quotes.
                if (delimit != '\"' && delimit != '\'')
                {
                    delimit = ' ';			// no delimitor
                    new_delimit = '\"';
                    start = 0;
                }
                // The search starts after the opening quote (start 1), or at the first character
                // for unquoted values (start 0).
                int nextpos = attrvalue.IndexOf(delimit, start);
                string value;
                string rest = null;
                // With no closing delimiter, the value runs to the end of the attribute text and
                // there is nothing left to process.
                if (nextpos == -1)
                {
                    //	not closed
                    value = attrvalue.Substring(start);
                }
                else
                {
                    value = attrvalue.Substring(start, nextpos - start);
                    rest = attrvalue.Substring(nextpos + 1);
                }
                value = DoAttrValue(value, attrname);
                // Unquoted values are now wrapped in double quotes, so any double quote inside
                // them is escaped to keep the attribute well formed.
                if (start == 0)
                    value = value.Replace("\"", "&quot;");

                // The last pair in the attribute text ends the recursion.
                if (rest == null)
                    return sp + attrname + "=" + new_delimit + value + new_delimit;
                // Text after the closing delimiter may hold further attributes, so it goes back
                // through DoAttr.
                return sp + attrname + "=" + new_delimit + value + new_delimit + " " + DoAttr(rest);
            }
            #endregion

            #region
            /// <summary>
            /// Returns "" for values that would run script after decoding, and the original value
            /// otherwise. The checks run on a normalised copy and never change the value that is
            /// kept.
            /// </summary>
            private string DoAttrValue(string attrvalue, string prefix)
            {

                // remove "script:", "behavior:" and "expression:" values
                string allValue = Regex.Replace(attrvalue, "(&#[0-9]+)(?![0-9;])", "$1;");
                // Numeric entities written without the closing semicolon, decimal above and hex
                // here, get one added so HtmlDecode recognises them. Example: "&#106" becomes
                // "&#106;".
                allValue = Regex.Replace(allValue, "(&#[xX][0-9a-fA-F]+)(?![0-9a-fA-F;])", "$1;");
                // After decoding, all whitespace and control characters 0x00 to 0x1F are removed
                // and the text is lower-cased. Example: "Java Script:x" becomes "javascript:x".
                allValue = Regex.Replace(HttpUtility.HtmlDecode(allValue), "[\\s\\x00-\\x1f]", "").ToLower();
                // Any scheme ending in "script:" (or "script" followed by "&") empties the value,
                // as do CSS behavior: and expression:.
                if(allValue.IndexOf("script:") != -1 || allValue.IndexOf("script&") != -1)
                    return "";
                else if(allValue.IndexOf("behavior:") != -1)
                    return "";
                else if(allValue.IndexOf("expression:") != -1)
                    return "";
                else
                    return attrvalue;
            }
            #endregion
        }

        /// <summary>
        /// Removes markup typical of Word-generated HTML with a fixed chain of regexes; null and
        /// empty input are returned as is. The order matters: empty o:p pairs go before the lazy
        /// o:p match, and namespaced tags go before the attribute and style cleanup.
        /// </summary>
        public static string CleanUpHTMLCode(string dirtyText)
        {
            string cleanText = dirtyText;
            // Both null and empty skip every step.
            if (cleanText != null && cleanText != string.Empty)
            {
                // XML processing instructions are dropped.
                cleanText = Regex.Replace(cleanText, "<\\?xml[^>]*>", "",
                    RegexOptions.IgnoreCase | RegexOptions.Multiline);

                // o:p elements are removed together with their content.
                cleanText = Regex.Replace(cleanText, "<o:p>\\s*<\\/o:p>", "",
                    RegexOptions.IgnoreCase | RegexOptions.Multiline);
                cleanText = Regex.Replace(cleanText, "<o:p>.*?<\\/o:p>", "",
                    RegexOptions.IgnoreCase | RegexOptions.Multiline);

                // st1 tags go first by the shortest match, then by the longest match on the same
                // line, and then any other tag of the form prefix:name, opening or closing.
                cleanText = Regex.Replace(cleanText, "<st1:.*?>", ""
                    , RegexOptions.IgnoreCase | RegexOptions.Multiline);
                cleanText = Regex.Replace(cleanText, "<st1:.*>", ""
                    , RegexOptions.IgnoreCase | RegexOptions.Multiline);
                cleanText = Regex.Replace(cleanText, "<\\/?[a-z]+:[^>]*>", ""
                    , RegexOptions.IgnoreCase | RegexOptions.Multiline);

                // Removes one lang attribute per tag while keeping the rest. Example: <p
                // lang=EN-US class=x> becomes <p class=x>.
                cleanText = Regex.Replace(cleanText, "<(\\w[^>]*) lang=([^ |>]*)([^>]*)"
                    , "<$1$3", RegexOptions.IgnoreCase | RegexOptions.Multiline);
                // Style attributes that hold only whitespace are dropped.
                cleanText = Regex.Replace(cleanText, "\\s*style=\"\\s*\"", "", RegexOptions.IgnoreCase | RegexOptions.Multiline);
                // A span holding only a non-breaking space is reduced to the entity; the next step
                // removes spans with no content at all.
                cleanText = Regex.Replace(cleanText, "<span\\s*[^>]*>\\s*&nbsp;\\s*<\\/span>"
                    , "&nbsp;", RegexOptions.IgnoreCase | RegexOptions.Multiline);

                cleanText = Regex.Replace(cleanText, "<span\\s*[^>]*><\\/span>"
                    , "", RegexOptions.IgnoreCase | RegexOptions.Multiline);

                // Zero-margin and zero-indent declarations are replaced with line breaks.
                cleanText = Regex.Replace(cleanText, "\\s*MARGIN: 0cm 0cm 0pt\\s*;"
                    , "\n", RegexOptions.IgnoreCase | RegexOptions.Multiline);
                cleanText = Regex.Replace(cleanText, "\\s*MARGIN: 0cm 0cm 0pt\\s*"
                    , "\n\n", RegexOptions.IgnoreCase | RegexOptions.Multiline);

                cleanText = Regex.Replace(cleanText, "\\s*TEXT-INDENT: 0cm\\s*;"
                    , "\n\n", RegexOptions.IgnoreCase | RegexOptions.Multiline);
                cleanText = Regex.Replace(cleanText, "\\s*TEXT-INDENT: 0cm\\s*"
                    , "\n\n", RegexOptions.IgnoreCase | RegexOptions.Multiline);

                // A page-break declaration that ends right before a closing quote is replaced with
                // a line break.
                cleanText = Regex.Replace(cleanText, "\\s*PAGE-BREAK-BEFORE: [^\\s;]+;?\""
                    , "\n", RegexOptions.IgnoreCase | RegexOptions.Multiline);

                // Removes an mso- declaration that ends at the closing quote of a style attribute
                // and puts the quote back. Example: style="mso-bidi-font-size:12pt" becomes
                // style="".
                cleanText = Regex.Replace(cleanText, "\\s*mso-[^:]+:[^\\s;]+;?\"", "\"",
                    RegexOptions.IgnoreCase | RegexOptions.Multiline);

                // Font tags with no attributes are unwrapped and their content kept.
                cleanText = Regex.Replace(cleanText, "<font\\s*>(.*?)<\\/font>",
                    "$1", RegexOptions.IgnoreCase | RegexOptions.Multiline);

            }
            return cleanText;
        }

        /// <summary>
        /// Alias of ConvertWordToHTML; both end in WordFilter.CleanWord.
        /// </summary>
        public static string CleanUpMicrosoftWordHTML(string dirtyText)
        {
            return ConvertWordToHTML(dirtyText);
        }

        /// <summary>
        /// Regex-based stripping on the raw string; both arguments are required.
        /// </summary>
        public static string StripTagsFromInput(string dirtyText, StripTagOption option)
        {
            if (dirtyText == null)
                throw new ArgumentNullException("dirtyText");
            if (option == null)
                throw new ArgumentNullException("option");

            // A new handler per call keeps the option of one request from leaking into another.
            StripHandler handler = new StripHandler();
            handler.option = option;
            return handler.DoStrip(dirtyText);
        }
        #endregion

        #region StripTagsRecursive()
        /// <summary>
        /// DOM-based stripping of one element and its subtree. Returns true only when the element
        /// removed itself from its parent, so the caller's loop index must step back; every element
        /// that may be removed needs a parent node.
        /// </summary>
        private static bool StripTagsRecursive(XmlElement element, StripTagOption option)
        {
            string strlower = element.LocalName.ToLower();
            // Element names are compared in lower case, so SCRIPT and script are treated alike.
            if (strlower == "script")
            {
                if (option.StripScriptTags)
                {
                    element.ParentNode.RemoveChild(element);
                    return true;
                }
            }
            if (strlower == "iframe")
            {
                if (option.StripIframeTags)
                {
                    element.ParentNode.RemoveChild(element);
                    return true;
                }
            }
            if (strlower == "link")
            {
                if (option.StripLinkTags)
                {
                    element.ParentNode.RemoveChild(element);
                    return true;
                }
            }
            // Style elements are removed outright with StripStyleTags; otherwise their text is
            // checked against the script and link rules below.
            if (strlower == "style")
            {
                if (option.StripStyleTags)
                {
                    element.ParentNode.RemoveChild(element);
                    return true;
                }

                // Lower-cased text is computed at most once and only when one of the checks needs
                // it.
                string lowerInnerText = null;

                // CSS behavior or expression inside a style block counts as script.
                if (option.StripScriptTags)
                {
                    if (lowerInnerText == null)
                        lowerInnerText = element.InnerText.ToLower();

                    if (lowerInnerText.IndexOf("behavior") != -1 ||
                        lowerInnerText.IndexOf("expression") != -1)
                    {
                        element.ParentNode.RemoveChild(element);
                        return true;
                    }
                }

                // An @import inside a style block counts as a link.
                if (option.StripLinkTags)
                {
                    if (lowerInnerText == null)
                        lowerInnerText = element.InnerText.ToLower();

                    if (lowerInnerText.IndexOf("@import") != -1)
                    {
                        element.ParentNode.RemoveChild(element);
                        return true;
                    }
                }
            }

            // Attribute scan: event handlers (names starting with "on"), any value containing
            // "javascript:", and style values with behavior or expression are removed.
            if (option.StripScriptTags)
            {
                for (int i = 0; i < element.Attributes.Count; i++)
                {
                    XmlAttribute attr = element.Attributes[i];

                    string lowername = attr.LocalName.ToLower();
                    string lowervalue = attr.Value.ToLower();

                    if (lowername.StartsWith("on") ||
                        lowervalue.IndexOf("javascript:") != -1)
                    {
                        // Removing shifts the later attributes down by one, so the index steps
                        // back to recheck the same position.
                        element.RemoveAttributeAt(i);
                        i--;
                    }
                    else if (lowername == "style")
                    {
                        if (lowervalue.IndexOf("behavior") != -1 ||
                            lowervalue.IndexOf("expression") != -1)
                        {
                            element.RemoveAttributeAt(i);
                            i--;
                        }
                    }
                }
            }

            // Only element children are visited; text and comment nodes are never removed.
            for (int i = 0; i < element.ChildNodes.Count; i++)
            {
                XmlElement childElement = element.ChildNodes[i] as XmlElement;
                if (childElement != null)
                {
                    // A child that removed itself shifts its siblings left, so the same index is
                    // visited again.
                    if (StripTagsRecursive(childElement, option))
                        i--;
                }
            }
            // The element itself stays in place; only its attributes or descendants may have
            // changed.
            return false;
        }
        #endregion

        // The function will replace all ansi characters to 
        // Unicode characters.
        // All the operations has to be done manually because
        // there's some posibility that the text dirty is not 
        // treated as Utf-8.
        #region EncodeUnicodeChars()
        public static string EncodeUnicodeChars(string text)
        {
            // Null throws ArgumentNullException; empty input returns "" without allocating a
            // builder.
            if (text == null)
                throw new ArgumentNullException("text");
            if (text == "")
                return "";

            StringBuilder str = new StringBuilder();

            // Iterates UTF-16 code units, so characters outside the Basic Multilingual Plane
            // arrive as two surrogate units, match no case and are copied unchanged.
            foreach (char c in text)
            {
                // ASCII passes through unchanged, including "<", ">" and "&", so markup stays
                // markup.
                if (c < 128)
                {
                    str.Append((char)c);
                    continue;
                }
                
                // Each listed code is written as its decimal numeric character reference, e.g.
                // char 233 becomes "&#233;". 160 is the exception and becomes the named "&nbsp;".
                switch ((int)c) {
            		case 151: str.Append("&#151;"); break;
                    case 8216: str.Append("&#8216;"); break;
                    case 8217: str.Append("&#8217;"); break;
                    case 8218: str.Append("&#8218;"); break;
                    case 8220: str.Append("&#8220;"); break;
                    case 8221: str.Append("&#8221;"); break;
                    case 8222: str.Append("&#8222;"); break;
                    case 8224: str.Append("&#8224;"); break;
                    case 8225: str.Append("&#8225;"); break;
                    case 8226: str.Append("&#8226;"); break;
                    case 8230: str.Append("&#8230;"); break;
                    case 8240: str.Append("&#8240;"); break;
                    case 8249: str.Append("&#8249;"); break;
                    case 8250: str.Append("&#8250;"); break;
                    case 8242: str.Append("&#8242;"); break;
    		    	case 8243: str.Append("&#8243;"); break;
                    case 8254: str.Append("&#8254;"); break;
                    case 8260: str.Append("&#8260;"); break;
                    // update 2003/10/03
                    case 160: str.Append("&nbsp;"); break;
                    case 161: str.Append("&#161;"); break;
                    case 162: str.Append("&#162;"); break;
                    case 163: str.Append("&#163;"); break;
                    case 164: str.Append("&#164;"); break;
                    case 165: str.Append("&#165;"); break;
                    case 166: str.Append("&#166;"); break;
                    case 167: str.Append("&#167;"); break;
                    case 168: str.Append("&#168;"); break;
                    case 169: str.Append("&#169;"); break;
                    case 170: str.Append("&#170;"); break;
                    case 171: str.Append("&#171;"); break;
                    case 172: str.Append("&#172;"); break;
                    case 173: str.Append("&#173;"); break;
                    case 174: str.Append("&#174;"); break;
                    case 175: str.Append("&#175;"); break;
                    case 176: str.Append("&#176;"); break;
                    case 177: str.Append("&#177;"); break;
                    case 178: str.Append("&#178;"); break;
                    case 179: str.Append("&#179;"); break;
                    case 180: str.Append("&#180;"); break;
                    case 181: str.Append("&#181;"); break;
                    case 182: str.Append("&#182;"); break;
                    case 183: str.Append("&#183;"); break;
                    case 184: str.Append("&#184;"); break;
                    case 185: str.Append("&#185;"); break;
                    case 186: str.Append("&#186;"); break;
                    case 187: str.Append("&#187;"); break;
                    case 188: str.Append("&#188;"); break;
                    case 189: str.Append("&#189;"); break;
                    case 190: str.Append("&#190;"); break;
                    case 191: str.Append("&#191;"); break;
                    case 192: str.Append("&#192;"); break;
                    case 193: str.Append("&#193;"); break;
                    case 194: str.Append("&#194;"); break;
                    case 195: str.Append("&#195;"); break;
                    case 196: str.Append("&#196;"); break;
                    case 197: str.Append("&#197;"); break;
                    case 198: str.Append("&#198;"); break;
                    case 199: str.Append("&#199;"); break;
                    case 200: str.Append("&#200;"); break;
                    case 201: str.Append("&#201;"); break;
                    case 202: str.Append("&#202;"); break;
                    case 203: str.Append("&#203;"); break;
                    case 204: str.Append("&#204;"); break;
                    case 205: str.Append("&#205;"); break;
                    case 206: str.Append("&#206;"); break;
                    case 207: str.Append("&#207;"); break;
                    case 208: str.Append("&#208;"); break;
                    case 209: str.Append("&#209;"); break;
                    case 210: str.Append("&#210;"); break;
                    case 211: str.Append("&#211;"); break;
                    case 212: str.Append("&#212;"); break;
                    case 213: str.Append("&#213;"); break;
                    case 214: str.Append("&#214;"); break;
                    case 215: str.Append("&#215;"); break;
                    case 216: str.Append("&#216;"); break;
                    case 217: str.Append("&#217;"); break;
                    case 218: str.Append("&#218;"); break;
                    case 219: str.Append("&#219;"); break;
                    case 220: str.Append("&#220;"); break;
                    case 221: str.Append("&#221;"); break;
                    case 222: str.Append("&#222;"); break;
                    case 223: str.Append("&#223;"); break;
                    case 224: str.Append("&#224;"); break;
                    case 225: str.Append("&#225;"); break;
                    case 226: str.Append("&#226;"); break;
                    case 227: str.Append("&#227;"); break;
                    case 228: str.Append("&#228;"); break;
                    case 229: str.Append("&#229;"); break;
                    case 230: str.Append("&#230;"); break;
                    case 231: str.Append("&#231;"); break;
                    case 232: str.Append("&#232;"); break;
                    case 233: str.Append("&#233;"); break;
                    case 234: str.Append("&#234;"); break;
                    case 235: str.Append("&#235;"); break;
                    case 236: str.Append("&#236;"); break;
                    case 237: str.Append("&#237;"); break;
                    case 238: str.Append("&#238;"); break;
                    case 239: str.Append("&#239;"); break;
                    case 240: str.Append("&#240;"); break;
                    case 241: str.Append("&#241;"); break;
                    case 242: str.Append("&#242;"); break;
                    case 243: str.Append("&#243;"); break;
                    case 244: str.Append("&#244;"); break;
                    case 245: str.Append("&#245;"); break;
                    case 246: str.Append("&#246;"); break;
                    case 247: str.Append("&#247;"); break;
                    case 248: str.Append("&#248;"); break;
                    case 249: str.Append("&#249;"); break;
                    case 250: str.Append("&#250;"); break;
                    case 251: str.Append("&#251;"); break;
                    case 252: str.Append("&#252;"); break;
                    case 253: str.Append("&#253;"); break;
                    case 254: str.Append("&#254;"); break;
                    case 255: str.Append("&#255;"); break;
                    case 8211: str.Append("&#8211;"); break;
                    case 402: str.Append("&#402;"); break;
                    // Symbols
                    case 913: str.Append("&#913;"); break;
                    case 914: str.Append("&#914;"); break;
                    case 915: str.Append("&#915;"); break;
                    case 916: str.Append("&#916;"); break;
                    case 917: str.Append("&#917;"); break;
                    case 918: str.Append("&#918;"); break;
                    case 919: str.Append("&#919;"); break;
                    case 920: str.Append("&#920;"); break;
                    case 921: str.Append("&#921;"); break;
                    case 922: str.Append("&#922;"); break;
                    case 923: str.Append("&#923;"); break;
                    case 924: str.Append("&#924;"); break;
                    case 925: str.Append("&#925;"); break;
                    case 926: str.Append("&#926;"); break;
                    case 927: str.Append("&#927;"); break;
                    case 928: str.Append("&#928;"); break;
                    case 929: str.Append("&#929;"); break;
                    case 931: str.Append("&#931;"); break;
                    case 932: str.Append("&#932;"); break;
                    case 933: str.Append("&#933;"); break;
                    case 934: str.Append("&#934;"); break;
                    case 935: str.Append("&#935;"); break;
                    case 936: str.Append("&#936;"); break;
                    case 937: str.Append("&#937;"); break;
                    case 945: str.Append("&#945;"); break;
                    case 946: str.Append("&#946;"); break;
                    case 947: str.Append("&#947;"); break;
                    case 948: str.Append("&#948;"); break;
                    case 949: str.Append("&#949;"); break;
                    case 950: str.Append("&#950;"); break;
                    case 951: str.Append("&#951;"); break;
                    case 952: str.Append("&#952;"); break;
                    case 953: str.Append("&#953;"); break;
                    case 954: str.Append("&#954;"); break;
                    case 955: str.Append("&#955;"); break;
                    case 956: str.Append("&#956;"); break;
                    case 957: str.Append("&#957;"); break;
                    case 958: str.Append("&#958;"); break;
                    case 959: str.Append("&#959;"); break;
                    case 960: str.Append("&#960;"); break;
                    case 961: str.Append("&#961;"); break;
                    case 962: str.Append("&#962;"); break;
                    case 963: str.Append("&#963;"); break;
                    case 964: str.Append("&#964;"); break;
                    case 965: str.Append("&#965;"); break;
                    case 966: str.Append("&#966;"); break;
                    case 967: str.Append("&#967;"); break;
                    case 968: str.Append("&#968;"); break;
                    case 969: str.Append("&#969;"); break;
                    case 977: str.Append("&#977;"); break;
                    case 978: str.Append("&#978;"); break;
                    case 982: str.Append("&#982;"); break;
                    case 8465: str.Append("&#8465;"); break;
                    case 8472: str.Append("&#8472;"); break;
                    case 8476: str.Append("&#8476;"); break;
                    case 8482: str.Append("&#8482;"); break;
                    case 8501: str.Append("&#8501;"); break;
                    case 8592: str.Append("&#8592;"); break;
                    case 8593: str.Append("&#8593;"); break;
                    case 8594: str.Append("&#8594;"); break;
                    case 8595: str.Append("&#8595;"); break;
                    case 8596: str.Append("&#8596;"); break;
                    case 8629: str.Append("&#8629;"); break;
                    case 8656: str.Append("&#8656;"); break;
                    case 8657: str.Append("&#8657;"); break;
                    case 8658: str.Append("&#8658;"); break;
                    case 8659: str.Append("&#8659;"); break;
                    case 8660: str.Append("&#8660;"); break;
                    case 8704: str.Append("&#8704;"); break;
                    case 8706: str.Append("&#8706;"); break;
                    case 8707: str.Append("&#8707;"); break;
                    case 8709: str.Append("&#8709;"); break;
                    case 8711: str.Append("&#8711;"); break;
                    case 8712: str.Append("&#8712;"); break;
                    case 8713: str.Append("&#8713;"); break;
                    case 8715: str.Append("&#8715;"); break;
                    case 8719: str.Append("&#8719;"); break;
                    case 8722: str.Append("&#8722;"); break;
                    case 8727: str.Append("&#8727;"); break;
                    case 8730: str.Append("&#8730;"); break;
                    case 8733: str.Append("&#8733;"); break;
                    case 8734: str.Append("&#8734;"); break;
                    case 8736: str.Append("&#8736;"); break;
                    case 8745: str.Append("&#8745;"); break;
                    case 8746: str.Append("&#8746;"); break;
                    case 8747: str.Append("&#8747;"); break;
                    case 8756: str.Append("&#8756;"); break;
                    case 8764: str.Append("&#8764;"); break;
                    case 8773: str.Append("&#8773;"); break;
                    case 8800: str.Append("&#8800;"); break;
                    case 8801: str.Append("&#8801;"); break;
                    case 8804: str.Append("&#8804;"); break;
                    case 8805: str.Append("&#8805;"); break;
                    case 8834: str.Append("&#8834;"); break;
                    case 8835: str.Append("&#8835;"); break;
                    case 8836: str.Append("&#8836;"); break;
                    case 8838: str.Append("&#8838;"); break;
                    case 8839: str.Append("&#8839;"); break;
                    case 8853: str.Append("&#8853;"); break;
                    case 8855: str.Append("&#8855;"); break;
                    case 8869: str.Append("&#8869;"); break;
                    case 8870: str.Append("&#8870;"); break;
                    case 8901: str.Append("&#8901;"); break;
                    case 8968: str.Append("&#8968;"); break;
                    case 8969: str.Append("&#8969;"); break;
                    case 8970: str.Append("&#8970;"); break;
                    case 8971: str.Append("&#8971;"); break;
                    case 9001: str.Append("&#9001;"); break;
                    case 9002: str.Append("&#9002;"); break;
                    // Figures
                    case 9674: str.Append("&#9674;"); break;
                    case 9824: str.Append("&#9824;"); break;
                    case 9827: str.Append("&#9827;"); break;
                    case 9829: str.Append("&#9829;"); break;
                    case 9830: str.Append("&#9830;"); break;
                    // These three codes fall through to the raw-character branch and are copied
                    // unchanged even though the codes around them are escaped.
                    case 9825:
                    case 9826:
                    case 9828: str.Append(c); break;
                    case 338: str.Append("&#338;"); break;
                    case 339: str.Append("&#339;"); break;
                    case 352: str.Append("&#352;"); break;
                    case 353: str.Append("&#353;"); break;
                    case 376: str.Append("&#376;"); break;
                    case 710: str.Append("&#710;"); break;
                    case 732: str.Append("&#732;"); break;
                    case 8194: str.Append("&#8194;"); break;
                    case 8195: str.Append("&#8195;"); break;
                    case 8201: str.Append("&#8201;"); break;
                    case 8204: str.Append("&#8204;"); break;
                    case 8205: str.Append("&#8205;"); break;
                    case 8206: str.Append("&#8206;"); break;
                    case 8207: str.Append("&#8207;"); break;
                    // Any code not listed, e.g. most CJK characters, is copied unchanged.
                    default:
                        str.Append(c);
                        break;
                }

            }


            // The output is never shorter than the input; each escaped character grows to several
            // characters.
            return str.ToString();
        }
        #endregion

        #region GetRandomNext
        /// <summary>
        /// Returns a number with exactly Length digits, built from the decimal digits of a new
        /// GUID. Lengths above 9 are rejected because ten digits can exceed Int32.MaxValue.
        /// </summary>
        public static int GetRandomNext(int Length)
        {

            if (Length > 9)
                throw new IndexOutOfRangeException("length must less than 10");

            // A GUID's hex text mixes digits and letters; only its digits are collected below.
            Guid g = Guid.NewGuid();
            string tempStr = "";
            string _guid = g.ToString();
            // Char.IsNumber keeps 0 to 9, so tempStr holds the GUID's digits in order and no
            // hyphens.
            for (int i = 0; i < _guid.Length; i++)
            {
                if (Char.IsNumber(_guid[i]))
                {
                    tempStr += _guid[i];
                }

            }
            // The first Length digits are parsed as an integer; leading zeros vanish in the parse.
            int newNum = int.Parse(tempStr.Replace("-", "").Substring(0, Length));
            // A leading zero leaves too few digits, so the method tries again with a new GUID.
            // Example: Length 3 with digits "047..." parses to 47, which has two digits, so it
            // recurses.
            if (!newNum.ToString().Length.Equals(Length))
                newNum = GetRandomNext(Length);

            return newNum;
        }
        #endregion

        #region GetTimeStampfilename
        /// <summary>
        /// Builds a file name as local time yyyyMMddHHmmss, then a three-digit number from
        /// GetRandomNext, then a dot and the lower-cased extension of the original name. Example:
        /// "Photo.JPG" ends in ".jpg".
        /// </summary>
        public static string GetTimeStampfilename(string sOriginalFileName)
        {
            // Takes the text after the last dot. With no dot, LastIndexOf returns -1, the +1 makes
            // it 0, and the whole lower-cased name is used as the extension.
            string newname = sOriginalFileName.Substring(sOriginalFileName.LastIndexOf(".") + 1).ToLower();
            // DateTime.Now is read separately for each part, so the parts come from slightly
            // different moments.
            return
                DateTime.Now.Year.ToString() +
                DateTime.Now.Month.ToString("00") +
                DateTime.Now.Day.ToString("00") +
                DateTime.Now.Hour.ToString("00") +
                DateTime.Now.Minute.ToString("00") +
                DateTime.Now.Second.ToString("00") +
                GetRandomNext(3) + "." + newname;
        }
        #endregion

        #region Check string is a number or not
        /// <summary>
        /// True only for one or more ASCII digits 0 to 9; signs, decimal points, whitespace and the
        /// empty string all give false, and null makes Regex.IsMatch throw.
        /// </summary>
        public static bool IsNumeric(string inputString)
        {
            return System.Text.RegularExpressions.Regex.IsMatch(inputString, @"^[0-9]+$");
        }
        #endregion
    }
}
