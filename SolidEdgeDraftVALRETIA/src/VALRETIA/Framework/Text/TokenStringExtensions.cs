namespace VALRETIA.Framework.Text
{
    using System.Collections.Generic;

    /// <summary>
    /// Tokens marked in a text, e.g. "%[_TBT_Title]" with start "%[" and end "]" gives "_TBT_Title".
    /// </summary>
    public static class TokenStringExtensions
    {
        /// <summary>Tokens between start and end markers, in text order, each once.</summary>
        public static List<string> MarkedTokens(this string text, string start, string end)
        {
            List<string> tokens = new List<string>();
            if (string.IsNullOrEmpty(text) || string.IsNullOrEmpty(start) || string.IsNullOrEmpty(end))
                return tokens;

            int pos = text.IndexOf(start);
            while (pos >= 0)
            {
                int tokenStart = pos + start.Length;
                int tokenEnd = text.IndexOf(end, tokenStart);
                if (tokenEnd < 0)
                    break;
                string token = text.Substring(tokenStart, tokenEnd - tokenStart);
                if (token.Length > 0 && !tokens.Contains(token))
                    tokens.Add(token);
                pos = text.IndexOf(start, tokenEnd + end.Length);
            }
            return tokens;
        }

        /// <summary>Replaces every marked occurrence of the token (markers included) by the value.</summary>
        public static string ReplaceAllTokens(this string text, string token, string value, string start, string end)
        {
            if (text == null)
                return null;
            return text.Replace(start + token + end, value ?? "");
        }
    }
}
