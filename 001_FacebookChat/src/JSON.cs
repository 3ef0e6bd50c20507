/*
 * Parses by recursive descent over one string with a shared cursor. Value looks at the next
 * non-space character and reads an object, array, string, literal or number, recursing into
 * members and elements. Every error, including running off the end of the text, is an exception
 * that the constructor catches, so callers only ever see Items set to null. Anything after the
 * first complete value is ignored.
 */
using System.Collections.Generic;
using System.Globalization;
using System.Text;

namespace FacebookChat
{
    /// <summary>
    /// Parses Facebook's JSON answers. Items holds the top object: strings, numbers as long (or
    /// double when they have a fraction), bool, null, nested objects as Dictionary and arrays as
    /// List. The "for (;;);" guard in front is skipped. Text that is not an object leaves Items
    /// null.
    /// </summary>
    public class JSON
    {
        public readonly Dictionary<string, object> Items;
        readonly string text;
        /// <summary>
        /// The cursor into text. Each reader moves it past what it consumed, so the order of calls
        /// is the order of parsing.
        /// </summary>
        int pos;

        public JSON(string Text)
        {
            // Null text becomes empty, which fails on the first read and leaves Items null.
            text = Text ?? string.Empty;
            // Nine is the guard's length; without skipping it, the parse would fail at once.
            if (text.StartsWith("for (;;);")) pos = 9;
            try
            {
                Items = Value() as Dictionary<string, object>;
            }
            catch
            {
                Items = null;
            }
        }

        /// <summary>
        /// Skips whitespace without a bounds check, so the end of the text throws
        /// IndexOutOfRangeException, which the constructor's catch turns into null Items.
        /// </summary>
        char Next()
        {
            while (char.IsWhiteSpace(text[pos])) pos++;
            return text[pos];
        }

        object Value()
        {
            char c = Next();
            if (c == '{')
            {
                var obj = new Dictionary<string, object>();
                pos++;
                // An empty {} is handled before the loop, because the loop expects a key first.
                if (Next() == '}') { pos++; return obj; }
                while (true)
                {
                    Next();
                    string key = String();
                    if (Next() != ':') throw new System.FormatException();
                    pos++;
                    obj[key] = Value();
                    // Consumes the separator after each member: '}' ends the object, ','
                    // continues, and anything else is an error. A trailing comma, as in {"a":1,},
                    // fails because String then sees '}'.
                    c = Next(); pos++;
                    if (c == '}') return obj;
                    if (c != ',') throw new System.FormatException();
                }
            }
            if (c == '[')
            {
                var list = new List<object>();
                pos++;
                if (Next() == ']') { pos++; return list; }
                while (true)
                {
                    list.Add(Value());
                    c = Next(); pos++;
                    if (c == ']') return list;
                    if (c != ',') throw new System.FormatException();
                }
            }
            if (c == '"') return String();
            // Literals match by prefix only, so "trueX" reads true and leaves X, which then fails
            // where a separator is expected.
            foreach (string word in new[] { "true", "false", "null" })
                if (string.CompareOrdinal(text, pos, word, 0, word.Length) == 0)
                {
                    pos += word.Length;
                    return word == "null" ? null : (object)(word == "true");
                }
            // Collects the characters a number may use. An unknown character gives an empty run,
            // and double.Parse then throws.
            int start = pos;
            while (pos < text.Length && "+-0123456789.eE".IndexOf(text[pos]) >= 0) pos++;
            string number = text.Substring(start, pos - start);
            long l;
            // Only a leading sign is allowed, so 42 stays 42L, while 1.5 or 1e3 fail here and
            // become the doubles 1.5 and 1000.0. Integers too large for a long also become double.
            if (long.TryParse(number, NumberStyles.AllowLeadingSign, CultureInfo.InvariantCulture, out l)) return l;
            return double.Parse(number, NumberStyles.Float, CultureInfo.InvariantCulture);
        }

        string String()
        {
            if (text[pos] != '"') throw new System.FormatException();
            var sb = new StringBuilder();
            pos++;
            // An unterminated string runs past the end and throws.
            while (text[pos] != '"')
            {
                char c = text[pos++];
                if (c == '\\')
                {
                    c = text[pos++];
                    // Escapes not listed, such as \" \\ and \/, keep the character itself, which
                    // is what JSON means by them.
                    switch (c)
                    {
                        case 'n': c = '\n'; break;
                        case 'r': c = '\r'; break;
                        case 't': c = '\t'; break;
                        case 'b': c = '\b'; break;
                        case 'f': c = '\f'; break;
                        case 'u': c = (char)int.Parse(text.Substring(pos, 4), NumberStyles.HexNumber); pos += 4; break;
                    }
                }
                sb.Append(c);
            }
            pos++;
            return sb.ToString();
        }
    }
}
