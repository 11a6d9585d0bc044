// Stand-in for the JavaScript engine of CefSharp: carries out, on the page document, the script shapes that the HTTP plug-in builds (set a field, click a button, read the focused field, find login fields and the submit button); any other script fails.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using HtmlDocumentStandIn;

namespace CefSharp
{
    internal static class PageScripts
    {
        // Elements whose DOM object has a "name" property.
        private static readonly HashSet<string> NamedTags = new HashSet<string>
        {
            "A", "BUTTON", "EMBED", "FIELDSET", "FORM", "FRAME", "IFRAME", "IMG", "INPUT", "MAP", "META", "OBJECT", "OUTPUT", "PARAM", "SELECT", "TEXTAREA"
        };

        public static JavascriptResponse Evaluate(HtmlPage page, string script)
        {
            try
            {
                string text = script ?? string.Empty;
                if (text.TrimStart().StartsWith("var elem = '", StringComparison.Ordinal))
                    return Success(RunOnElement(page, text));
                if (text.Contains("matchElements.push"))
                    return Success(FindLoginFields(page, text));
                if (text.Contains("function findRecursively"))
                    return Success(FindSubmit(page, string.Empty));
                if (text.Contains("document.activeElement"))
                {
                    HtmlNode active = page.ActiveElement;
                    return Success(active.Id.Length > 0 ? active.Id : NameOf(active));
                }
                return new JavascriptResponse { Success = false, Message = "The browser stand-in does not run this script." };
            }
            catch (Exception ex)
            {
                // Every .NET exception becomes a failed response whose message starts with
                // "TypeError: ", whatever went wrong. A real JavaScript engine would report the
                // script's own error type and text.
                return new JavascriptResponse { Success = false, Message = "TypeError: " + ex.Message };
            }
        }

        private static JavascriptResponse Success(object result)
        {
            return new JavascriptResponse { Success = true, Result = result };
        }

        private static string NameOf(HtmlNode node)
        {
            return NamedTags.Contains(node.TagName) ? node.Name : null;
        }

        /// <summary>
        /// "var elem = '...';[var val = '...';]": elem is "Frame:name;...;idOrName"; the element is
        /// looked up by id, then by name, in the named frames' documents, and gets the value or a click.
        /// </summary>
        private static object RunOnElement(HtmlPage page, string script)
        {
            int pos = script.IndexOf('\'');
            string elem = ReadLiteral(script, ref pos);
            string val = null;
            int valStart = script.IndexOf("var val = '", pos, StringComparison.Ordinal);
            if (valStart >= 0)
            {
                pos = valStart + "var val = ".Length;
                val = ReadLiteral(script, ref pos);
            }

            string[] parts = elem.Split(';');
            HtmlPage doc = page;
            for (int i = 0; i < parts.Length - 1; i++)
            {
                string frameName = parts[i].Length > 6 ? parts[i].Substring(6) : string.Empty;
                List<HtmlNode> next = doc.GetElementsByName(frameName);
                if (next.Count > 0)
                    doc = next[0].ContentPage ?? throw new InvalidOperationException("contentDocument of '" + frameName + "' is undefined");
            }
            string idOrName = parts[parts.Length - 1];
            HtmlNode element = doc.GetElementById(idOrName) ?? doc.GetElementsByName(idOrName).FirstOrDefault();
            if (element == null)
                return null;
            if (val != null && script.Contains(".value = val"))
            {
                element.Value = val;
                return val;
            }
            if (script.Contains(".click()"))
                element.Click();
            return null;
        }

        /// <summary>Reads the single-quoted JavaScript string literal that starts at pos.</summary>
        private static string ReadLiteral(string script, ref int pos)
        {
            var sb = new StringBuilder();
            char quote = script[pos++];
            while (pos < script.Length && script[pos] != quote)
            {
                char c = script[pos++];
                if (c != '\\' || pos >= script.Length)
                {
                    sb.Append(c);
                    continue;
                }
                char e = script[pos++];
                switch (e)
                {
                    case 'r': sb.Append('\r'); break;
                    case 'n': sb.Append('\n'); break;
                    case 't': sb.Append('\t'); break;
                    case 'u':
                        sb.Append((char)Convert.ToInt32(script.Substring(pos, 4), 16));
                        pos += 4;
                        break;
                    default: sb.Append(e); break;
                }
            }
            pos++;
            return sb.ToString();
        }

        /// <summary>
        /// The submit search: in each form, depth first, a submit input or button, an element named like "submit", or a BUTTON
        /// named like "login"; then the same in each FRAME's document with its "Frame:name;" prefix.
        /// </summary>
        private static string FindSubmit(HtmlPage doc, string prefix)
        {
            foreach (HtmlNode form in doc.GetElementsByTagName("form"))
            {
                string found = FindSubmitBelow(form, prefix);
                if (found.Length > 0)
                    return found;
            }
            foreach (HtmlNode frame in doc.GetElementsByTagName("frame"))
            {
                HtmlPage content = frame.ContentPage ?? throw new InvalidOperationException("contentDocument is null");
                string found = FindSubmit(content, prefix + "Frame:" + frame.Name + ";");
                if (found.Length > 0)
                    return found;
            }
            return string.Empty;
        }

        private static string FindSubmitBelow(HtmlNode node, string prefix)
        {
            if ((node.TagName == "INPUT" || node.TagName == "BUTTON") && node.Type == "submit")
            {
                if (node.Id.Length > 0)
                    return prefix + node.Id;
                if (node.Name.Length > 0)
                    return prefix + node.Name;
            }
            string name = NameOf(node);
            if (name != null && name.ToLowerInvariant().Contains("submit"))
                return prefix + name;
            if (name != null && name.ToLowerInvariant().Contains("login") && node.TagName == "BUTTON")
                return prefix + name;
            foreach (HtmlNode child in node.Children)
            {
                string found = FindSubmitBelow(child, prefix);
                if (found.Length > 0)
                    return found;
            }
            return string.Empty;
        }

        /// <summary>
        /// The login-field search: every INPUT in the forms (and FRAME documents) whose id, else name,
        /// matches the script's reUser or rePwd expression; the matches joined by commas.
        /// </summary>
        private static string FindLoginFields(HtmlPage page, string script)
        {
            Regex user = ReadRegExp(script, "reUser");
            Regex pwd = ReadRegExp(script, "rePwd");
            var matches = new List<string>();
            CollectLoginFields(page, string.Empty, user, pwd, matches);
            return string.Join(",", matches);
        }

        private static void CollectLoginFields(HtmlPage doc, string prefix, Regex user, Regex pwd, List<string> matches)
        {
            foreach (HtmlNode form in doc.GetElementsByTagName("form"))
            {
                foreach (HtmlNode node in new[] { form }.Concat(form.Descendants()).Where(n => n.TagName == "INPUT"))
                {
                    if (user.IsMatch(node.Id))
                        matches.Add(prefix + node.Id);
                    else if (user.IsMatch(node.Name))
                        matches.Add(prefix + node.Name);
                    else if (pwd.IsMatch(node.Id))
                        matches.Add(prefix + node.Id);
                    else if (pwd.IsMatch(node.Name))
                        matches.Add(prefix + node.Name);
                }
            }
            foreach (HtmlNode frame in doc.GetElementsByTagName("frame"))
            {
                HtmlPage content = frame.ContentPage ?? throw new InvalidOperationException("contentDocument is null");
                CollectLoginFields(content, prefix + "Frame:" + frame.Name + ";", user, pwd, matches);
            }
        }

        /// <summary>Reads "var NAME = new RegExp('pattern', 'flags')" from the script.</summary>
        private static Regex ReadRegExp(string script, string variable)
        {
            string declaration = "var " + variable + " = new RegExp(";
            int pos = script.IndexOf(declaration, StringComparison.Ordinal);
            if (pos < 0)
                throw new InvalidOperationException(variable + " is not defined");
            pos += declaration.Length;
            string pattern = ReadLiteral(script, ref pos);
            int flagsStart = script.IndexOf('\'', pos);
            int close = script.IndexOf(')', pos);
            string flags = flagsStart >= 0 && flagsStart < close ? ReadLiteral(script, ref flagsStart) : string.Empty;
            // Only the i flag has an effect; g, m and the other flags are dropped. The pattern is
            // compiled by .NET, whose expression syntax differs from JavaScript's in places.
            return new Regex(pattern, flags.Contains("i") ? RegexOptions.IgnoreCase : RegexOptions.None);
        }
    }
}
