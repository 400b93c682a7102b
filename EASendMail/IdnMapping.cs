/*
 * Converts email addresses between Unicode and ASCII form using "xn--" labels and the Punycode
 * algorithm of RFC 3492. EncodeEmailAddress and DecodeEmailAddress split at the first '@' and pass
 * the local part and the domain separately to ToAscii or ToUnicode. Those two walk the text label
 * by label and encode or decode each non-ASCII label with the digit and Adapt helpers. The two
 * address methods catch every exception and return the input unchanged, so the ArgumentException
 * thrown for empty labels, over-long labels or names, or bad Punycode never leaves them.
 */
using System.Text;
using System;
using System.Globalization;

namespace EASendMail
{
    internal sealed class IdnMapping
    {
        private static char[] labelSeparators = new char[] { '.', '。', '．', '｡' };
        private const int maxLabelLength = 63;
        private const int maxDomainLength = 255;
        private const string acePrefix = "xn--";
        private const int punycodeBase = 36;
        private const int tMin = 1;
        private const int tMax = 26;
        private const int skew = 38;
        private const int damp = 700;
        private const int initialBias = 72;
        private const int initialN = 128;
        private const char delimiter = '-';
        /// <summary>
        /// maxInt is 2^27 - 1. Decoding rejects any digit, weight or code-point step that would
        /// pass it, which keeps the int arithmetic from overflowing.
        /// </summary>
        private const int maxInt = 134217727;
        /// <summary>
        /// Splits at the first '@' only, so any later '@' stays in the domain part. When a part's
        /// ASCII form equals the original ignoring case, the original is kept, because ToAscii
        /// lowercases ASCII letters and would turn "Mail" into "mail".
        /// </summary>
        public static string EncodeEmailAddress(string address)
        {
            try
            {
                // An empty part, such as the text before '@' in "@host", makes ToAscii throw, and
                // the catch below returns the whole address unchanged; so does a null address.
                if (address.Length == 0)
                {
                    return address;
                }
                int at = address.IndexOf('@');
                if (at == -1)
                {
                    return ToAscii(address);
                }
                string user = address.Substring(0, at);
                string domain = address.Substring(at + 1);
                string asciiUser = ToAscii(user);
                string asciiDomain = ToAscii(domain);
                if (string.Compare(asciiUser, user, true) == 0)
                {
                    asciiUser = user;
                }
                if (string.Compare(asciiDomain, domain, true) == 0)
                {
                    asciiDomain = domain;
                }
                string result = asciiUser;
                result += "@";
                result += asciiDomain;
                return result;
            }
            catch (System.Exception)
            {

            }
            return address;
        }
        /// <summary>
        /// Needs no case check, because ToUnicode copies labels without the prefix verbatim.
        /// </summary>
        public static string DecodeEmailAddress(string address)
        {
            try
            {
                if (address.Length == 0)
                {
                    return address;
                }
                int at = address.IndexOf('@');
                if (at == -1)
                {
                    return ToUnicode(address);
                }
                string user = address.Substring(0, at);
                string domain = address.Substring(at + 1);
                user = ToUnicode(user);
                domain = ToUnicode(domain);
                string result = user;
                result += "@";
                result += domain;
                return result;
            }
            catch (System.Exception)
            {
            }
            return address;
        }
        /// <summary>
        /// True only when index holds a high surrogate (55296-56319) followed by a low one
        /// (56320-57343). A lone low surrogate, or a high one in the last position, gives false.
        /// </summary>
        public static bool IsSurrogatePair(string value, int index)
        {
            char high = value[index];
            if (high >= 55296 && high <= 57343)
            {
                if (high < 56320)
                {
                    if (index >= value.Length - 1)
                    {
                        return false;
                    }
                    char low = value[index + 1];
                    if (low >= 56320 && low <= 57343)
                    {
                        return true;
                    }
                }
                return false;
            }
            return false;
        }
        /// <summary>
        /// Values above 65535 become a UTF-16 pair. For 128512: 128512 &gt;&gt; 10 = 125 gives high
        /// 55296 + 125 - 64 = 55357, and 128512 &amp; 1023 = 512 gives low 56832. Values above
        /// 983039 throw.
        /// </summary>
        public static string CodePointToString(int codePoint)
        {
            string result = "";
            if (codePoint <= 65535)
            {
                char ch = (char)codePoint;
                result = result + ch;
                return result;
            }
            if (codePoint <= 983039)
            {
                char high = (char)(55296 + (codePoint >> 10) - 64);
                char low = (char)(56320 + (codePoint & 1023));
                result = result + high;
                result = result + low;
            }
            else
            {
                throw new System.ArgumentException("Invalid utf32encoding");
            }
            return result;
        }
        /// <summary>
        /// Reverses CodePointToString: the pair 55357, 56832 gives ((61 + 64) &lt;&lt; 10) + 512 =
        /// 128512. A lone or misordered surrogate throws, and any other char is returned as its own
        /// value.
        /// </summary>
        public static int StringToCodePoint(string text, int index)
        {
            char high = text[index];
            if (high >= 55296 && high <= 57343)
            {
                if (high < 56320)
                {
                    if (index >= text.Length - 1)
                    {
                        throw new System.ArgumentException("Invalid utf16 encoding");
                    }
                    char low = text[index + 1];
                    if (low >= 56320 && low <= 57343)
                    {
                        int codePoint = (low & 1023) + ((high & 1023) + 64 << 10);
                        return codePoint;
                    }
                }
                throw new System.ArgumentException("Invalid utf16 encoding");
            }
            return high;
        }
        private static bool IsUpperAscii(char ch)
        {
            return ch >= 'A' && !(ch > 'Z');
        }
        private static bool IsSupplementary(int codePoint)
        {
            return codePoint >= 65536;
        }
        private static bool IsDot(char ch)
        {
            switch (ch)
            {
                case '.':
                case '。':
                case '．':
                    return true;
            }
            return ch == '｡';
        }
        private static bool IsBasic(uint ch)
        {
            return ch < 128u;
        }
        /// <summary>
        /// Letters of either case map to 0-25 and '0'-'9' to 26-35, so 't' is 19 and '1' is 27. Any
        /// other character throws.
        /// </summary>
        private static int DecodeDigit(char ch)
        {
            if (ch >= '0' && ch <= '9')
            {
                return ch - 48 + 26;
            }
            if (ch >= 'a' && ch <= 'z')
            {
                return ch - 97;
            }
            if (ch >= 'A' && ch <= 'Z')
            {
                return ch - 65;
            }
            throw new System.ArgumentException("Argument_IdnBadPunycode", "ascii");
        }
        private static char EncodeDigit(int digit)
        {
            if (digit > 25)
            {
                return (char)(digit - 26 + 48);
            }
            return (char)(digit + 97);
        }
        private static char ToLowerAscii(char ch)
        {
            if (IsUpperAscii(ch))
            {
                ch = (char)(ch + 32);
            }
            return ch;
        }
        /// <summary>
        /// Divides delta by 700 for a label's first code point and by 2 afterwards, then adds delta
        /// / numPoints. While delta is above 455 (35 * 26 / 2), it divides by 35 and adds 36 to k.
        /// For the lone 'ü' label, delta 124 / 700 = 0, so the new bias is 0.
        /// </summary>
        private static int Adapt(int delta, int numPoints, bool firstTime)
        {
            delta = firstTime ? delta / 700 : delta / 2;
            delta += delta / numPoints;
            uint k = 0u;
            while (delta > 455)
            {
                delta /= 35;
                k += 36u;
            }
            return (int)((long)k + 36 * delta / (delta + 38));
        }
        /// <summary>
        /// Each label is copied with its ASCII letters lowercased after a provisional "xn--", which
        /// is removed again if the label is all ASCII. Otherwise the non-ASCII code points are
        /// appended as Punycode deltas in ascending code-point order.
        /// </summary>
        private static string ToAscii(string unicode)
        {
            if (unicode.Length == 0)
            {
                throw new System.ArgumentException("Argument_IdnBadLabelSize", "unicode");
            }
            System.Text.StringBuilder output = new System.Text.StringBuilder(unicode.Length);
            int nextDot = 0;
            int labelStart = 0;
            int outputLabelStart = 0;
            while (nextDot < unicode.Length)
            {
                nextDot = unicode.IndexOfAny(labelSeparators, labelStart);
                if (nextDot < 0)
                {
                    nextDot = unicode.Length;
                }
                // An empty label ends the loop only after a trailing separator, so "a.b." is
                // accepted while "a..b" and ".a" throw.
                if (nextDot == labelStart)
                {
                    if (nextDot == unicode.Length)
                    {
                        break;
                    }
                    throw new System.ArgumentException("Argument_IdnBadLabelSize", "unicode");
                }
                else
                {
                    output.Append("xn--");
                    int pos;
                    int handled = 0;
                    // The first pass copies only ASCII chars. A surrogate pair is stepped over as
                    // one unit, so its low half is never visited alone.
                    for (pos = labelStart; pos < nextDot; pos++)
                    {
                        if (IsBasic((uint)unicode[pos]))
                        {
                            output.Append(ToLowerAscii(unicode[pos]));
                            handled++;
                        }
                        else
                        {
                            if (char.IsSurrogatePair(unicode, pos))
                            {
                                pos++;
                            }
                        }
                    }
                    int basicCount = handled;
                    if (basicCount == nextDot - labelStart)
                    {
                        output.Remove(outputLabelStart, "xn--".Length);
                    }
                    else
                    {
                        // A label that already starts with "xn--" but still holds non-ASCII
                        // characters throws.
                        if (unicode.Length - labelStart >= "xn--".Length && string.Compare(unicode, labelStart, "xn--", 0, "xn--".Length, true) == 0)
                        {
                            throw new System.ArgumentException("Argument_IdnBadPunycode", "unicode");
                        }
                        int surrogatePairs = 0;
                        // The '-' separating the copied ASCII from the digits is left out when
                        // there was no ASCII, as in "ü" becoming "xn--tda".
                        if (basicCount > 0)
                        {
                            output.Append('-');
                        }
                        int n = 128;
                        int delta = 0;
                        int bias = 72;
                        // Each round finds the smallest code point not below n and adds
                        // (minCodePoint - n) times (code points done + 1) to delta. handled counts
                        // UTF-16 units, so surrogatePairs is subtracted to count each
                        // supplementary character once.
                        while (handled < nextDot - labelStart)
                        {
                            int scan;
                            int minCodePoint;
                            int codePoint = 0;
                            minCodePoint = 134217727;
                            scan = labelStart;
                            while (scan < nextDot)
                            {
                                codePoint = char.ConvertToUtf32(unicode, scan);
                                if (codePoint >= n && codePoint < minCodePoint)
                                {
                                    minCodePoint = codePoint;
                                }
                                if (IdnMapping.IsSupplementary(codePoint))
                                {
                                    scan += 2;
                                }
                                else
                                {
                                    scan++;
                                }
                            }
                            delta += (minCodePoint - n) * (handled - surrogatePairs + 1);
                            n = minCodePoint;
                            scan = labelStart;
                            while (scan < nextDot)
                            {
                                codePoint = char.ConvertToUtf32(unicode, scan);
                                if (codePoint < n)
                                {
                                    delta++;
                                }
                                if (codePoint == n)
                                {
                                    // Writes q as base-36 digits, with thresholds clamped to 1..26
                                    // from k - bias. For 'ü' (252), delta = (252 - 128) * 1 = 124.
                                    // At k 36, t = 1 gives digit 1 + 123 % 35 = 19 ('t') and q =
                                    // 3. At k 72, t = 1 gives 'd' and q = 0. At k 108, t = 26
                                    // stops and 'a' is appended.
                                    int q = delta;
                                    int k = 36;
                                    while (true)
                                    {
                                        int threshold;
                                        if (k <= bias)
                                        {
                                            threshold = 1;
                                        }
                                        else
                                        {
                                            if (k >= bias + 26)
                                            {
                                                threshold = 26;
                                            }
                                            else
                                            {
                                                threshold = k - bias;
                                            }
                                        }
                                        if (q < threshold)
                                        {
                                            break;
                                        }
                                        output.Append(IdnMapping.EncodeDigit((int)((long)threshold + (q - threshold) % (36 - threshold))));
                                        q = (q - threshold) / (36 - threshold);
                                        k += 36;
                                    }
                                    output.Append(IdnMapping.EncodeDigit(q));
                                    // handled == basicCount marks the label's first encoded code
                                    // point, so its large delta is damped by 700.
                                    bias = Adapt(delta, handled - surrogatePairs + 1, handled == basicCount);
                                    delta = 0;
                                    handled++;
                                    // A supplementary code point fills two input units, so handled
                                    // moves by two while surrogatePairs records the extra one.
                                    if (IdnMapping.IsSupplementary(minCodePoint))
                                    {
                                        handled++;
                                        surrogatePairs++;
                                    }
                                }
                                if (IdnMapping.IsSupplementary(codePoint))
                                {
                                    scan += 2;
                                }
                                else
                                {
                                    scan++;
                                }
                            }
                            // After a full scan, delta and n step past the code point just
                            // written, so the next round looks above it.
                            delta++;
                            n++;
                        }
                    }
                    if (output.Length - outputLabelStart > 63)
                    {
                        throw new System.ArgumentException("Argument_IdnBadLabelSize", "unicode");
                    }
                    if (nextDot != unicode.Length)
                    {
                        output.Append('.');
                    }
                    labelStart = nextDot + 1;
                    outputLabelStart = output.Length;
                }
            }
            // A name may reach 254 chars, or 255 when the input ends in one of the dot characters.
            if (output.Length > 255 - (IsDot(unicode[unicode.Length - 1]) ? 0 : 1))
            {
                throw new System.ArgumentException("Argument_IdnBadNameSize", "unicode");
            }
            return output.ToString();
        }
        /// <summary>
        /// Splits only on the ASCII '.'. Labels without a case-insensitive "xn--" prefix are copied
        /// verbatim; the others are rebuilt by reading Punycode numbers and inserting each code
        /// point at its decoded position.
        /// </summary>
        private static string ToUnicode(string ascii)
        {
            if (ascii.Length == 0)
            {
                throw new System.ArgumentException("Argument_IdnBadLabelSize", "ascii");
            }
            if (ascii.Length > 255 - (IsDot(ascii[ascii.Length - 1]) ? 0 : 1))
            {
                throw new System.ArgumentException("Argument_IdnBadNameSize", "ascii");
            }
            System.Text.StringBuilder output = new System.Text.StringBuilder(ascii.Length);
            int nextDot = 0;
            int labelStart = 0;
            int outputLabelStart = 0;
            while (nextDot < ascii.Length)
            {
                nextDot = ascii.IndexOf('.', labelStart);
                if (nextDot < 0 || nextDot > ascii.Length)
                {
                    nextDot = ascii.Length;
                }
                if (nextDot == labelStart)
                {
                    if (nextDot == ascii.Length)
                    {
                        break;
                    }
                    throw new System.ArgumentException("Argument_IdnBadLabelSize", "ascii");
                }
                if (nextDot - labelStart > 63)
                {
                    throw new System.ArgumentException("Argument_IdnBadLabelSize", "ascii");
                }
                if (ascii.Length < "xn--".Length + labelStart || string.Compare(ascii, labelStart, "xn--", 0, "xn--".Length, true) != 0)
                {
                    output.Append(ascii.Substring(labelStart, nextDot - labelStart));
                }
                else
                {
                    labelStart += "xn--".Length;
                    // The last '-' splits basic chars from digits, and a label ending in '-'
                    // throws. The search runs back through the whole string, so a hit at or before
                    // labelStart, such as the prefix's own dashes, means no basic chars.
                    int lastDash = ascii.LastIndexOf('-', nextDot - 1);
                    if (lastDash == nextDot - 1)
                    {
                        throw new System.ArgumentException("Argument_IdnBadPunycode", "ascii");
                    }
                    int basicCount;
                    if (lastDash <= labelStart)
                    {
                        basicCount = 0;
                    }
                    else
                    {
                        basicCount = lastDash - labelStart;
                        for (int pos = labelStart; pos < labelStart + basicCount; pos++)
                        {
                            if (ascii[pos] > '\u007f')
                            {
                                throw new System.ArgumentException("Argument_IdnBadPunycode", "ascii");
                            }
                            // Copies basic chars with A-Z lowercased. Any char above 127 before
                            // the dash throws.
                            output.Append((char)((ascii[pos] >= 'A' && ascii[pos] <= 'Z') ? ((ulong)(ascii[pos]) - 65uL + 97uL) : (ulong)(ascii[pos])));
                        }
                    }
                    int nextDigit = labelStart + (basicCount > 0 ? basicCount + 1 : 0);
                    int n = 128;
                    int bias = 72;
                    int index = 0;
                    int surrogatePairs = 0;
                    while (nextDigit < nextDot)
                    {
                        // Reads one variable-length number: each digit adds digit * weight, and a
                        // digit below the threshold ends it. "tda" gives 19 + 3 * 35 + 0 * 1225 =
                        // 124.
                        int oldIndex = index;
                        int weight = 1;
                        int k = 36;
                        while (true)
                        {
                            if (nextDigit >= nextDot)
                            {
                                throw new System.ArgumentException("Argument_IdnBadPunycode", "ascii");
                            }
                            int digit = IdnMapping.DecodeDigit(ascii[nextDigit++]);
                            if (digit > (134217727 - index) / weight)
                            {
                                throw new System.ArgumentException("Argument_IdnBadPunycode", "ascii");
                            }
                            index += digit * weight;
                            int threshold;
                            if (k <= bias)
                            {
                                threshold = 1;
                            }
                            else
                            {
                                if (k >= bias + 26)
                                {
                                    threshold = 26;
                                }
                                else
                                {
                                    threshold = k - bias;
                                }
                            }
                            if (digit < threshold)
                            {
                                break;
                            }
                            if (weight > 134217727 / (36 - threshold))
                            {
                                throw new System.ArgumentException("Argument_IdnBadPunycode", "ascii");
                            }
                            weight *= (36 - threshold);
                            k += 36;
                        }
                        // The divisor is the label's decoded code-point count plus one. n gains
                        // index / count and index keeps the remainder as the insert position. For
                        // "tda", count 1 gives n = 128 + 124 = 252 and index 0, so 'ü' is inserted
                        // first.
                        bias = Adapt(index - oldIndex, output.Length - outputLabelStart - surrogatePairs + 1, oldIndex == 0);
                        if (index / (output.Length - outputLabelStart - surrogatePairs + 1) > 134217727 - n)
                        {
                            throw new System.ArgumentException("Argument_IdnBadPunycode", "ascii");
                        }
                        n += index / (output.Length - outputLabelStart - surrogatePairs + 1);
                        index %= output.Length - outputLabelStart - surrogatePairs + 1;
                        // Code points above 1114111 or inside the surrogate range throw.
                        if (n < 0 || n > 1114111 || (n >= 55296 && n <= 57343))
                        {
                            throw new System.ArgumentException("Argument_IdnBadPunycode", "ascii");
                        }
                        int insertAt;
                        string inserted = char.ConvertFromUtf32(n);
                        // Once the label holds surrogate pairs, index counts code points, so the
                        // walk skips two chars per pair to find the UTF-16 offset.
                        if (surrogatePairs > 0)
                        {
                            int remaining = index;
                            insertAt = outputLabelStart;
                            while (remaining > 0)
                            {
                                if (insertAt >= output.Length)
                                {
                                    throw new System.ArgumentException("Argument_IdnBadPunycode", "ascii");
                                }
                                if (char.IsSurrogate(output[insertAt]))
                                {
                                    insertAt++;
                                }
                                remaining--;
                                insertAt++;
                            }
                        }
                        else
                        {
                            insertAt = outputLabelStart + index;
                        }
                        output.Insert(insertAt, inserted);
                        if (IdnMapping.IsSupplementary(n))
                        {
                            surrogatePairs++;
                        }
                        index++;
                    }
                }
                if (nextDot - labelStart > 63)
                {
                    throw new System.ArgumentException("Argument_IdnBadLabelSize", "ascii");
                }
                if (nextDot != ascii.Length)
                {
                    output.Append('.');
                }
                labelStart = nextDot + 1;
                outputLabelStart = output.Length;
            }
            if (output.Length > 255 - (IsDot(output[output.Length - 1]) ? 0 : 1))
            {
                throw new System.ArgumentException("Argument_IdnBadNameSize", "ascii");
            }
            return output.ToString();
        }
    }
}
