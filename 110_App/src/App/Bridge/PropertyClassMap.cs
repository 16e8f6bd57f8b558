using App.Resources;

namespace App.Bridge
{
    /// <summary>
    /// Two-way lookup between registry classification codes and their names, built from the pairs
    /// table below.
    /// </summary>
    public static class PropertyClassMap
    {
        /// <summary>
        /// Returns null for an unknown code. The map is built on first call and cached; a duplicate
        /// code in the pairs table makes Dictionary.Add throw here.
        /// </summary>
        public static string GetNameByCode(string code)
        {
            // The lazy build has no locking, so it assumes calls from a single thread such as the
            // UI thread.
            if (nameByCode == null)
            {
                System.Collections.Generic.Dictionary<string, string> map = new
                    System.Collections.Generic.Dictionary<string, string>();
                foreach (string[] pair in pairs)
                {
                    string key = pair[0];
                    string value = pair[1];
                    map.Add(key, value);
                }

                nameByCode = map;
            }

            {
                string result;
                // A null code makes TryGetValue throw ArgumentNullException, so callers must not
                // pass null.
                if (nameByCode.TryGetValue(code, out result))
                {
                    return result;
                }

                return null;
            }
        }

        /// <summary>
        /// Reverse lookup that returns null for an unknown name. The names in the pairs table must
        /// be unique as well, or Add throws when the map is built.
        /// </summary>
        public static string GetCodeByName(string name)
        {
            if (codeByName == null)
            {
                System.Collections.Generic.Dictionary<string, string> map = new
                    System.Collections.Generic.Dictionary<string, string>();
                foreach (string[] pair in pairs)
                {
                    string key = pair[0];
                    string value = pair[1];
                    // Keys and values are swapped here so that the name becomes the key.
                    map.Add(value, key);
                }

                codeByName = map;
            }

            {
                string result;
                if (codeByName.TryGetValue(name, out result))
                {
                    return result;
                }

                return null;
            }
        }

        /// <summary>
        /// Adds only the first element of each pair, in table order, and never clears the combo box
        /// first, so calling it twice lists every entry twice.
        /// </summary>
        public static void FillComboBox(System.Windows.Forms.ComboBox comboBox)
        {
            foreach (string[] pair in pairs)
            {
                string key = pair[0];
                _ = pair[1];
                comboBox.Items.Add(key);
            }
        }

        /// <summary>
        /// Both caches stay null until their getter first runs and are never rebuilt, so changes to
        /// the pairs table after that are not seen.
        /// </summary>
        private static System.Collections.Generic.Dictionary<string, string> nameByCode = null;
        private static System.Collections.Generic.Dictionary<string, string> codeByName = null;

        /// <summary>
        /// Each row is {first element, second element}. The first element is the lookup key for
        /// GetNameByCode and the item shown by FillComboBox, and each column must be free of
        /// duplicates.
        /// </summary>
        private static string[][] pairs = new string[][]
        {
            new string[] {StringTable.avT(), StringTable.avU()},
            new string[] {StringTable.avu(), StringTable.avv()},
            new string[] {StringTable.avw(), StringTable.avx()},
            new string[] {StringTable.avy(), StringTable.avz()},
            new string[] {StringTable.aWa(), StringTable.aWb()},
            new string[] {StringTable.aWc(), StringTable.aWd()},
            new string[] {StringTable.aWe(), StringTable.aWf()},
            new string[] {StringTable.aWg(), StringTable.aWh()},
            new string[] {StringTable.aWi(), StringTable.aWj()},
            new string[] {StringTable.aWk(), StringTable.aWl()},
            new string[] {StringTable.aWM(), StringTable.aWN()},
            new string[] {StringTable.aWn(), StringTable.aWo()},
            new string[] {StringTable.aWp(), StringTable.aWq()},
            new string[] {StringTable.aWr(), StringTable.aWs()},
            new string[] {StringTable.bee(), StringTable.aWu()},
            new string[] {StringTable.aWv(), StringTable.aWw()},
            new string[] {StringTable.aWX(), StringTable.aWY()},
            new string[] {StringTable.aWy(), StringTable.aWz()},
            new string[] {StringTable.awa(), StringTable.awb()},
            new string[] {StringTable.awC(), StringTable.awD()},
            new string[] {StringTable.awd(), StringTable.awF()},
            new string[] {StringTable.awG(), StringTable.awg()},
            new string[] {StringTable.awh(), StringTable.awI()},
            new string[] {StringTable.awi(), StringTable.awJ()},
            new string[] {StringTable.awj(), StringTable.awk()},
            new string[] {StringTable.awL(), StringTable.awl()},
            new string[] {StringTable.awm(), StringTable.awN()},
            new string[] {StringTable.awO(), StringTable.awo()},
            new string[] {StringTable.awp(), StringTable.awQ()},
            new string[] {StringTable.awq(), StringTable.awR()},
            new string[] {StringTable.awr(), StringTable.awS()},
            new string[] {StringTable.awT(), StringTable.awt()},
            new string[] {StringTable.awu(), StringTable.awV()},
            new string[] {StringTable.awW(), StringTable.aww()},
            new string[] {StringTable.awx(), StringTable.awY()},
            new string[] {StringTable.awZ(), StringTable.awz()},
            new string[] {StringTable.aXa(), StringTable.aXB()},
            new string[] {StringTable.aXC(), StringTable.aXc()},
            new string[] {StringTable.aXd(), StringTable.aXE()},
            new string[] {StringTable.aXF(), StringTable.aXf()},
            new string[] {StringTable.aXg(), StringTable.aXH()},
            new string[] {StringTable.aXI(), StringTable.aXi()},
            new string[] {StringTable.aXj(), StringTable.aXK()},
            new string[] {StringTable.aXL(), StringTable.aXl()},
            new string[] {StringTable.aXm(), StringTable.aXN()},
            new string[] {StringTable.aXO(), StringTable.aXo()},
            new string[] {StringTable.aXp(), StringTable.aXQ()},
            new string[] {StringTable.aXR(), StringTable.aXr()},
            new string[] {StringTable.aXs(), StringTable.aXT()},
            new string[] {StringTable.aXU(), StringTable.aXu()},
            new string[] {StringTable.aXv(), StringTable.aXW()},
            new string[] {StringTable.aXX(), StringTable.aXx()},
            new string[] {StringTable.aXy(), StringTable.aXZ()},
            new string[] {StringTable.axA(), StringTable.axa()},
            new string[] {StringTable.axb(), StringTable.axC()},
            new string[] {StringTable.axD(), StringTable.axd()},
            new string[] {StringTable.axe(), StringTable.axF()},
            new string[] {StringTable.axG(), StringTable.axg()},
            new string[] {StringTable.axh(), StringTable.axI()},
            new string[] {StringTable.axJ(), StringTable.axj()},
            new string[] {StringTable.axk(), StringTable.axL()},
            new string[] {StringTable.axM(), StringTable.axm()},
            new string[] {StringTable.axn(), StringTable.axO()},
            new string[] {StringTable.axP(), StringTable.axp()},
            new string[] {StringTable.axq(), StringTable.axR()},
            new string[] {StringTable.axS(), StringTable.axs()},
            new string[] {StringTable.axt(), StringTable.axU()},
            new string[] {StringTable.axV(), StringTable.axv()},
            new string[] {StringTable.axw(), StringTable.axX()},
            new string[] {StringTable.axY(), StringTable.axy()},
            new string[] {StringTable.axz(), StringTable.aYA()},
            new string[] {StringTable.aYB(), StringTable.aYb()},
            new string[] {StringTable.aYc(), StringTable.aYD()},
            new string[] {StringTable.aYE(), StringTable.aYF()},
            new string[] {StringTable.aYf(), StringTable.aYg()},
            new string[] {StringTable.aYh(), StringTable.aYi()},
            new string[] {StringTable.beF(), StringTable.aYK()},
            new string[] {StringTable.bef(), StringTable.aYL()},
            new string[] {StringTable.aYl(), StringTable.aYM()},
            new string[] {StringTable.aYm(), StringTable.aYn()},
            new string[] {StringTable.beG(), StringTable.aYP()},
            new string[] {StringTable.aYp(), StringTable.aYQ()},
            new string[] {StringTable.aYq(), StringTable.aYr()},
            new string[] {StringTable.aYU(), StringTable.aYV()},
            new string[] {StringTable.beg(), StringTable.aYw()},
            new string[] {StringTable.beH(), StringTable.ayD()}
        };
    }
}
