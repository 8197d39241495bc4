/*
 * Base for tables that turn integer codes into display text and back; each subclass supplies its
 * map through CreateEntries.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace ALDEVIA.LookUpTables
{
    public abstract class CommonLookUpTable
    {
        private Dictionary<int, string> entries = null;

        protected abstract Dictionary<int, string> CreateEntries();
        internal CommonLookUpTable()
        {
            // Called from the base constructor, before subclass constructor bodies run, so
            // overrides must not depend on subclass fields.
            entries = CreateEntries();
        }

        protected virtual int DefaultKeyIfValueNotFound()
        {
            return 0xFF;
        }
        public int DetermineKeyFromValue(string value)
        {
            if (this.entries.ContainsValue(value))
            {
                // Matching is exact and case-sensitive; when several keys share the text, the
                // first one enumerated is returned.
                return this.entries.Where(x => x.Value == value).First().Key;
            }
            else
                throw new ArgumentException(value + " is not a correct value for this property");
        }
        
        protected virtual string DefaultValueIfKeyNotFound()
        {
            return "Invalid";
        }
        public string DetermineValueFromKey(int key)
        {
            if (entries.ContainsKey(key))
            {
                return entries[key];
            }
            return this.DefaultValueIfKeyNotFound();
        }


        public List<string> GetEntryValues()
        {
            // Skips key 0xFF and keeps repeated texts.
            return new List<string>(this.entries.Where(x => x.Key != 0xFF).Select(x => x.Value).ToList());
        }
    }
}
