/// <summary>
/// Escapes text for XML: &amp;, ", &lt; and &gt; become entities, characters from space up to 255
/// pass through, others become decimal references, and null gives "".
/// </summary>
internal class XmlEscaper
{
    public const string ViewboxElementName = "EvaluationFirewallViewbox";
    public const string ImageElementName = "EvaluationFirewallImage";

    public static string EscapeXml(string xmlString)
    {
        if (xmlString == null)
            return "";

        var stringBuilder = new System.Text.StringBuilder();

        // A surrogate pair becomes one reference to its full code point and its low half is
        // skipped, while a control character becomes its own code, e.g. a tab becomes &#9;.
        for (var i = 0; i < xmlString.Length; ++i)
        {
            var theChar = xmlString[i];

            if (theChar == '&') stringBuilder.Append("&amp;");
            else if (theChar == '"') stringBuilder.Append("&quot;");
            else if (theChar == '<') stringBuilder.Append("&lt;");
            else if (theChar == '>') stringBuilder.Append("&gt;");
            else if (theChar >= ' ' && theChar < 256) stringBuilder.Append(theChar);
            else if (char.IsSurrogatePair(xmlString, i)) { stringBuilder.Append("&#" + char.ConvertToUtf32(xmlString, i).ToString(System.Globalization.NumberFormatInfo.InvariantInfo) + ";"); ++i; }
            else stringBuilder.Append("&#" + ((int)theChar).ToString(System.Globalization.NumberFormatInfo.InvariantInfo) + ";");
        }

        return stringBuilder.ToString();
    }
}
