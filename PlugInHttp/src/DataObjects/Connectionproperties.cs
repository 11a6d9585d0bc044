/*
 * Defines the serializable data for one HTTP connection: its URL, browser choice, login type,
 * certificate and submit flags, and an ordered list of HtmlRowData rows held in Arguments. Both
 * classes compare by value, and two connections match only when their row lists hold equal rows in
 * the same order. When several connections are edited together, HttpConnectionProperties can take
 * selected settings from another instance, choosing the fields by tag name.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using CloudAdminAPI.Interfaces;
using CloudAdminCommon.DataObjects;

namespace PlugInHttp.DataObjects
{
    [Serializable]
    public class HtmlRowData
    {
        public HtmlRowType FieldType;
        public string FieldId = string.Empty;
        public string FieldContent = string.Empty;

        /// <summary>Equal when type, id and content are the same.</summary>
        public override bool Equals(object obj)
        {
            HtmlRowData d = obj as HtmlRowData;
            return d != null && FieldType == d.FieldType && FieldId == d.FieldId && FieldContent == d.FieldContent;
        }

        /// <summary>
        /// Hashes only FieldId and FieldType; rows that are equal share both, so they still get the
        /// same hash, and a null FieldId hashes like an empty one.
        /// </summary>
        public override int GetHashCode()
        {
            return (FieldId ?? string.Empty).GetHashCode() ^ (int)FieldType;
        }
    }

    [Serializable]
    public class HttpConnectionProperties : ICloneable, IMultiEditCustomizeProperties
    {
        public string Url = string.Empty;
        public BrowserTypes BrowserType;
        public HttpAuthTypes AuthType;                                                  // how to login
        public bool UseStandardBrowser = true;
        public bool IgnoreSecurityCertGecko;
        public bool AutoSubmit;
        public List<HtmlRowData> Arguments = new List<HtmlRowData>();

        public override bool Equals(object obj)
        {
            if (!(obj is HttpConnectionProperties))
            {
                return false;
            }
            HttpConnectionProperties compare = (HttpConnectionProperties) obj;
            // Arguments match when both references are the same, including both null, or when
            // SequenceEqual finds equal rows (by HtmlRowData.Equals) in the same order, so rows
            // [A, B] against [B, A] are unequal.
            return Url.Equals(compare.Url) && BrowserType.Equals(compare.BrowserType) && AuthType.Equals(compare.AuthType) && UseStandardBrowser.Equals(compare.UseStandardBrowser) && AutoSubmit.Equals(compare.AutoSubmit) && (Arguments == compare.Arguments || (Arguments != null && compare.Arguments != null && Arguments.SequenceEqual(compare.Arguments))) && IgnoreSecurityCertGecko.Equals(compare.IgnoreSecurityCertGecko);
        }

        public override int GetHashCode()
        {
            return base.GetHashCode();
        }

        public object Clone()
        {
            // Shallow copy: the clone refers to the same Arguments list, so rows added or changed
            // through one are seen by the other.
            return MemberwiseClone();
        }

        /// <summary>
        /// Copies only the fields whose tag is in multiEditTags; for example, tags {"HttpAuth"}
        /// change AuthType alone. Url, AutoSubmit and Arguments are never copied, and input of
        /// another type changes nothing.
        /// </summary>
        public void CustomizeWithMultiEditTags(object customizedProperties, List<string> multiEditTags)
        {
            if (customizedProperties is HttpConnectionProperties)
            {
                HttpConnectionProperties customized = (HttpConnectionProperties) customizedProperties;

                if (multiEditTags.Contains("HttpUseStandardBrowser"))
                {
                    UseStandardBrowser = customized.UseStandardBrowser;
                }

                if (multiEditTags.Contains("HttpCustomBrowser"))
                {
                    BrowserType = customized.BrowserType;
                }

                if (multiEditTags.Contains("HttpAuth"))
                {
                    AuthType = customized.AuthType;
                }

                if (multiEditTags.Contains("HttpIgnoreCert"))
                {
                    IgnoreSecurityCertGecko = customized.IgnoreSecurityCertGecko;
                }
            }
        }
    }
}
