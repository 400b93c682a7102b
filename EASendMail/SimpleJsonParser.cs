/*
 * Pulls raw text pieces out of JSON without building a tree. ParseArray splits an array into
 * element texts, and GetJsonValue follows a colon-separated key path through nested objects. Both
 * scan with IndexOfAny and use SkipString and SkipBlock to jump over quoted strings and nested
 * braces or brackets, so commas and colons inside them never split anything. Results stay as
 * source text: strings keep their quotes and escapes, and objects or arrays come back whole.
 */
using System;
using System.Collections;

namespace EASendMail
{
    public sealed class SimpleJsonParser
    {
        /// <summary>
        /// For [ "a,b", {"x":1}, 3 ] this returns "a,b" with its quotes, {"x":1} and 3. Only one
        /// leading '[' and one trailing ']' are stripped, and whitespace-only input gives an empty
        /// array.
        /// </summary>
        public static string[] ParseArray(string s)
        {
            string[] empty = new string[0];
            s = s.Trim("\r\n\t ".ToCharArray());
            if (s.Length == 0)
            {
                return empty;
            }
            if (s[0] == '[')
            {
                s = s.Substring(1);
            }
            if (s.Length == 0)
            {
                return empty;
            }
            if (s[s.Length - 1] == ']')
            {
                s = s.Substring(0, s.Length - 1);
            }
            string separators = "\"[{,";
            char[] separatorChars = separators.ToCharArray();
            ArrayList items = new ArrayList();
            int start = 0;
            int i = 0;
            // An opening quote, brace or bracket only moves i past its matching end. A top-level
            // comma closes the element begun at start, and the substring includes that comma,
            // which is trimmed off below.
            while ((i = s.IndexOfAny(separatorChars, i)) != -1)
            {
                char ch = s[i];
                i++;
                if (ch == '"')
                {
                    i = SimpleJsonParser.SkipString(ref s, i);
                    if (i != -1)
                    {
                        continue;
                    }
                    // An unterminated string or block stops the scan, and everything from start
                    // onward becomes the final element.
                    break;
                }
                if (ch == '{')
                {
                    i = SimpleJsonParser.SkipBlock(ref s, '{', '}', i);
                    if (i != -1)
                    {
                        continue;
                    }
                    break;
                }
                else
                {
                    if (ch == '[')
                    {
                        i = SimpleJsonParser.SkipBlock(ref s, '[', ']', i);
                        if (i != -1)
                        {
                            continue;
                        }
                        break;
                    }
                    else
                    {
                        string item = s.Substring(start, i - start);
                        item = item.Trim("\r\n\t ".ToCharArray());
                        // Empty pieces, such as from ",,", are dropped rather than returned.
                        if (item.Length > 0)
                        {
                            if (item[item.Length - 1] == ',')
                            {
                                item = item.Substring(0, item.Length - 1).Trim("\r\n\t ".ToCharArray());
                            }
                            items.Add(item);
                        }
                        start = i;
                    }
                }
            }
            // The text after the last top-level comma is the final element, with a trailing comma
            // trimmed the same way.
            string last = s.Substring(start);
            last = last.Trim("\r\n\t ".ToCharArray());
            if (last.Length > 0)
            {
                if (last[last.Length - 1] == ',')
                {
                    last = last.Substring(0, last.Length - 1).Trim("\r\n\t ".ToCharArray());
                }
                items.Add(last);
            }
            string[] result = new string[items.Count];
            for (int index = 0; index < items.Count; index++)
            {
                result[index] = (items[index] as string);
            }
            return result;
        }
        /// <summary>
        /// key is a path such as "user:name", and each segment is looked up by FindValue in the
        /// text found for the previous one. For {"user":{"name":"x"}}, the first step yields
        /// {"name":"x"} and the second returns "x" with its quotes. An empty segment, a missing
        /// segment or a key ending in ':' returns "".
        /// </summary>
        public static string GetJsonValue(string s, string key)
        {
            int fromIndex = 0;
            int segmentStart = 0;
            string current = s;
            while ((fromIndex = key.IndexOf(":", segmentStart)) != -1)
            {
                string name = key.Substring(segmentStart, fromIndex - segmentStart);
                name = name.Trim(" \t\r\n:".ToCharArray());
                if (name.Length == 0)
                {
                    return "";
                }
                bool found = false;
                string value = SimpleJsonParser.FindValue(current, name, ref found).Trim(" \t\r\n".ToCharArray());
                if (!found)
                {
                    return value;
                }
                current = value;
                fromIndex++;
                if (fromIndex >= key.Length)
                {
                    segmentStart = -1;
                    break;
                }
                segmentStart = fromIndex;
            }
            if (segmentStart != -1)
            {
                string lastName = key.Substring(segmentStart);
                lastName = lastName.Trim(" \t\r\n:".ToCharArray());
                if (lastName.Length == 0)
                {
                    return "";
                }
                bool lastFound = false;
                string result = SimpleJsonParser.FindValue(current, lastName, ref lastFound).Trim(" \t\r\n".ToCharArray());
                return result;
            }
            return "";
        }
        /// <summary>
        /// Strips one outer '{' and '}' and walks the top-level members as ParseArray walks
        /// elements. It returns the value text of the first member whose key matches name ignoring
        /// case, so duplicate keys resolve to the first. found tells a match apart from an empty
        /// value.
        /// </summary>
        private static string FindValue(string json, string name, ref bool found)
        {
            found = false;
            json = json.Trim("\r\n\t ".ToCharArray());
            if (json.Length == 0)
            {
                return "";
            }
            if (json[0] == '{')
            {
                json = json.Substring(1);
            }
            if (json.Length == 0)
            {
                return "";
            }
            if (json[json.Length - 1] == '}')
            {
                json = json.Substring(0, json.Length - 1);
            }
            string separators = "\"[{,";
            char[] separatorChars = separators.ToCharArray();
            int start = 0;
            int i = 0;
            while ((i = json.IndexOfAny(separatorChars, i)) != -1)
            {
                char ch = json[i];
                i++;
                if (ch == '"')
                {
                    i = SimpleJsonParser.SkipString(ref json, i);
                    if (i != -1)
                    {
                        continue;
                    }
                    break;
                }
                if (ch == '{')
                {
                    i = SimpleJsonParser.SkipBlock(ref json, '{', '}', i);
                    if (i != -1)
                    {
                        continue;
                    }
                    break;
                }
                else
                {
                    if (ch == '[')
                    {
                        i = SimpleJsonParser.SkipBlock(ref json, '[', ']', i);
                        if (i != -1)
                        {
                            continue;
                        }
                        break;
                    }
                    else
                    {
                        string item = json.Substring(start, i - start);
                        item = item.Trim("\r\n\t ".ToCharArray());
                        if (item.Length > 0 && item[item.Length - 1] == ',')
                        {
                            item = item.Substring(0, item.Length - 1);
                        }
                        start = i;
                        string itemKey = "";
                        string itemValue = "";
                        if (SimpleJsonParser.SplitKeyValue(item, ref itemKey, ref itemValue) && string.Compare(itemKey, name, true) == 0)
                        {
                            found = true;
                            return itemValue;
                        }
                    }
                }
            }
            string last = json.Substring(start);
            last = last.Trim("\r\n\t ".ToCharArray());
            if (last.Length > 0 && last[last.Length - 1] == ',')
            {
                last = last.Substring(0, last.Length - 1);
            }
            string lastKey = "";
            string lastValue = "";
            if (SimpleJsonParser.SplitKeyValue(last, ref lastKey, ref lastValue) && string.Compare(lastKey, name, true) == 0)
            {
                found = true;
                return lastValue;
            }
            return "";
        }
        /// <summary>
        /// Splits at the first ':' outside quotes, so a quoted key containing ':' stays whole. The
        /// key is trimmed of quotes, tabs and spaces, and the value is everything after the colon,
        /// untrimmed. Returns false when there is no such colon.
        /// </summary>
        private static bool SplitKeyValue(string pair, ref string key, ref string value)
        {
            if (pair.Length == 0)
            {
                return false;
            }
            int i = 0;
            while ((i = pair.IndexOfAny("\":".ToCharArray(), i)) != -1)
            {
                char ch = pair[i];
                if (ch == '"')
                {
                    i++;
                    i = SimpleJsonParser.SkipString(ref pair, i);
                    if (i != -1)
                    {
                        continue;
                    }
                    break;
                }
                else
                {
                    key = pair.Substring(0, i);
                    key = key.Trim("\"\t ".ToCharArray());
                    value = pair.Substring(i + 1);
                    return true;
                }
            }
            return false;
        }
        /// <summary>
        /// Returns the index just past the close matching an open the caller already consumed, or
        /// -1. A nested open recurses, and quoted strings are skipped so brackets inside quotes are
        /// ignored.
        /// </summary>
        private static int SkipBlock(ref string text, char open, char close, int start)
        {
            char[] stopChars = new char[]
			{
				open,
				close,
				'"'
			};
            int i = start;
            while ((i = text.IndexOfAny(stopChars, i)) != -1)
            {
                char ch = text[i];
                i++;
                if (ch == close)
                {
                    return i;
                }
                if (ch == '"')
                {
                    i = SimpleJsonParser.SkipString(ref text, i);
                    if (i != -1)
                    {
                        continue;
                    }
                    break;
                }
                else
                {
                    i = SimpleJsonParser.SkipBlock(ref text, open, close, i);
                    if (i == -1)
                    {
                        break;
                    }
                }
            }
            return -1;
        }
        /// <summary>
        /// start is just after an opening quote. Returns the index just past the closing quote, or
        /// -1 when none remains. A backslash followed by '"' or '\' skips that char, so an escaped
        /// quote does not end the string.
        /// </summary>
        private static int SkipString(ref string text, int start)
        {
            int pos = start;
            while ((pos = text.IndexOfAny("\\\"".ToCharArray(), pos)) != -1)
            {
                char ch = text[pos];
                pos++;
                if (ch == '"')
                {
                    return pos;
                }
                if (pos < text.Length && (text[pos] == '"' || text[pos] == '\\'))
                {
                    pos++;
                }
            }
            return pos;
        }
    }
}
