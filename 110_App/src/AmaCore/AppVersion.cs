/*
 * Parses a dotted version string into a System.Version and keeps the original text for ToString.
 * Only the numeric segments count: two to four of them produce a Version, any other count leaves
 * GetVersion returning null, and GetComponentCount reports how many segments parsed.
 */
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;

namespace AmaCore
{
    [ComVisible(true)]
    public class AppVersion
    {
        private string text;

        private Version version;

        private int componentCount;

        public int GetComponentCount()
        {
            return this.componentCount;
        }

        public Version GetVersion()
        {
            return this.version;
        }

        public AppVersion(string versionText)
        {
            text = null;
            version = null;
            text = versionText;
            // Segments that are not integers are dropped and later ones shift left, so "1.2.x.4"
            // gives 1, 2, 4, which is Version 1.2.4 with a count of 3.
            string[] parts = text.Split(new char[]
            {
                '.'
            });
            List<int> list = new List<int>();
            foreach (string part in parts)
            {
                int item;
                if (int.TryParse(part, out item))
                {
                    list.Add(item);
                }
            }
            // One number, or more than four, leaves version null while the count is still
            // recorded.
            switch (list.Count)
            {
                case 2:
                    version = new Version(list[0], list[1]);
                    break;
                case 3:
                    version = new Version(list[0], list[1], list[2]);
                    break;
                case 4:
                    version = new Version(list[0], list[1], list[2], list[3]);
                    break;
            }
            componentCount = list.Count;
        }

        public override string ToString()
        {
            return this.text;
        }
    }
}
