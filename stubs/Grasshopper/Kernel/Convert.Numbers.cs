// Stand-in for the host SDK: plural type names, number copies and order, HTML help.
namespace Grasshopper.Kernel
{
    public static partial class GH_Convert
    {
        /// <summary>The English plural of a type name.</summary>
        public static string ToPlural(string name)
        {
            if (string.IsNullOrEmpty(name)) return name;
            if (name.EndsWith("s") || name.EndsWith("x") || name.EndsWith("ch") || name.EndsWith("sh")) return name + "es";
            if (name.EndsWith("y") && name.Length > 1 && "aeiou".IndexOf(name[name.Length - 2]) < 0) return name.Substring(0, name.Length - 1) + "ies";
            return name + "s";
        }
    }
}

namespace Grasshopper.Kernel.Types
{
    public partial class GH_Number : System.IComparable
    {
        public int CompareTo(object other) => other is GH_Number n ? m_value.CompareTo(n.m_value) : 1;
        public GH_Number DuplicateNumber() => new GH_Number(m_value);
    }
}

namespace Grasshopper.GUI.HTML
{
    /// <summary>Help text of an object written as HTML: title, description, remarks and a contact link.</summary>
    public partial class GH_HtmlFormatter
    {
        readonly System.Collections.Generic.List<string> _remarks = new System.Collections.Generic.List<string>();
        public GH_HtmlFormatter(Kernel.IGH_DocumentObject owner) { Title = owner?.Name; Description = owner?.Description; }
        public string Title { get; set; }
        public string Description { get; set; }
        public string ContactURI { get; set; }
        public void AddRemark(string remark) => _remarks.Add(remark);
        public string HtmlFormat()
        {
            var enc = (System.Func<string, string>)System.Net.WebUtility.HtmlEncode;
            var sb = new System.Text.StringBuilder($"<html><body><h1>{enc(Title)}</h1><p>{enc(Description)}</p>");
            foreach (var r in _remarks) sb.Append($"<p><i>{enc(r)}</i></p>");
            if (!string.IsNullOrEmpty(ContactURI)) sb.Append($"<p><a href=\"{enc(ContactURI)}\">{enc(ContactURI)}</a></p>");
            return sb.Append("</body></html>").ToString();
        }
    }
}
