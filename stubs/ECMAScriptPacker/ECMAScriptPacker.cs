// Stand-in for the outside ECMAScript packer: it packs a script by removing its comments and
// collapsing white space, leaving strings, regular expressions and line breaks (which may end a
// statement) in place, so the packed script runs as the original. The encodings are not applied.
using System.Text;

public class ECMAScriptPacker
{
    public enum PackerEncoding { None = 0, Numeric = 10, Mid = 36, Normal = 62, HighAscii = 95 }

    private readonly PackerEncoding encoding;
    private readonly bool fastDecode;
    private readonly bool specialChars;

    public ECMAScriptPacker(PackerEncoding encoding, bool fastDecode, bool specialChars)
    {
        this.encoding = encoding;
        this.fastDecode = fastDecode;
        this.specialChars = specialChars;
    }

    public string Pack(string script)
    {
        StringBuilder output = new StringBuilder(script.Length);
        int i = 0;
        while (i < script.Length)
        {
            char c = script[i];
            char next = i + 1 < script.Length ? script[i + 1] : '\0';
            if (c == '"' || c == '\'' || c == '`' || (c == '/' && next != '/' && next != '*' && RegexCanStart(output)))
            {
                int start = i++;
                bool inClass = false;
                while (i < script.Length && (script[i] != c || inClass))
                {
                    if (script[i] == '\\') i++;
                    else if (c == '/' && script[i] == '[') inClass = true;
                    else if (c == '/' && script[i] == ']') inClass = false;
                    else if (c == '/' && script[i] == '\n') break;
                    i++;
                }
                i++;
                output.Append(script, start, System.Math.Min(i, script.Length) - start);
            }
            else if (c == '/' && next == '/')
            {
                while (i < script.Length && script[i] != '\n') i++;
            }
            else if (c == '/' && next == '*')
            {
                int end = script.IndexOf("*/", i + 2);
                i = end < 0 ? script.Length : end + 2;
                AppendSpace(output, ' ');
            }
            else if (char.IsWhiteSpace(c))
            {
                bool newline = false;
                while (i < script.Length && char.IsWhiteSpace(script[i])) newline |= script[i++] == '\n';
                AppendSpace(output, newline ? '\n' : ' ');
            }
            else
            {
                output.Append(c);
                i++;
            }
        }
        return output.ToString().Trim();
    }

    /// <summary>A slash starts a regular expression where an operand is expected.</summary>
    private static bool RegexCanStart(StringBuilder output)
    {
        for (int j = output.Length - 1; j >= 0; j--)
        {
            char p = output[j];
            if (char.IsWhiteSpace(p)) continue;
            return "(,=:[!&|?{};+-*%<>~^".IndexOf(p) >= 0;
        }
        return true;
    }

    /// <summary>Keeps one separator where white space or a comment stood, and only where it is needed.</summary>
    private static void AppendSpace(StringBuilder output, char separator)
    {
        if (output.Length == 0) return;
        char last = output[output.Length - 1];
        if (last == '\n') return;
        if (last == ' ') { if (separator == '\n') output[output.Length - 1] = '\n'; return; }
        output.Append(separator);
    }
}
