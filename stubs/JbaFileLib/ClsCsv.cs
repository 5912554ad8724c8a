// Stand-in for JbaFileLib, the maker's CSV library, which no package registry serves.
// FileReadEx reads a Shift-JIS CSV file into one string[] per line, header line included;
// a blank line gives an empty string[]. The flag is the reader's quote setting:
// true means that a field may be enclosed in double quotes, which are then removed.
using System.Collections;
using System.IO;
using System.Text;
using Microsoft.VisualBasic.FileIO;

namespace JbaFileLib.CSV
{
    public class ClsCsv
    {
        public static ArrayList FileReadEx(string fileName, bool hasFieldsEnclosedInQuotes)
        {
            ArrayList lines = new ArrayList();
            foreach (string text in File.ReadAllLines(fileName, Encoding.GetEncoding("shift_jis")))
            {
                if (text.Length == 0)
                {
                    lines.Add(new string[0]);
                    continue;
                }
                using (TextFieldParser parser = new TextFieldParser(new StringReader(text)))
                {
                    parser.SetDelimiters(",");
                    parser.HasFieldsEnclosedInQuotes = hasFieldsEnclosedInQuotes;
                    parser.TrimWhiteSpace = false;
                    lines.Add(parser.ReadFields());
                }
            }
            return lines;
        }
    }
}
