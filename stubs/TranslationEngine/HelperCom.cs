// Stand-in for the translation engine's COM helper LOOKUPHELPERLib.HelperCom: the lookup
// dictionaries of the engine data folder.
using System.Collections.Generic;
using System.Linq;
using TranslationEngine;

namespace LOOKUPHELPERLib
{
    public class HelperCom
    {
        private static List<string> Names()
        {
            return EngineData.Rows("dictionaries.txt").Select(r => r[0]).Distinct().ToList();
        }

        public int GetDictionaryInfo()
        {
            return Names().Count;
        }

        public string GetDictionaryName(int index)
        {
            return Names()[index];
        }

        public void DoDictionaryLookup(int index, string text, string pair, string style)
        {
            string name = Names()[index];
            string[] entry = EngineData.Rows("dictionaries.txt").FirstOrDefault(r => r[0] == name && r[1] == text.Trim());
            EngineData.Report("DoDictionaryLookup", name, pair, style, text, entry == null ? "no entry" : entry[2]);
        }
    }
}
