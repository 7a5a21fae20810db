// Stands in for MyFITS.FITSHeader: the cards of a FITS primary header, read, changed and formatted by key or index.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;

namespace MyFITS
{
    public class FITSHeader
    {
        public enum HeaderUnitType { Primary, Extension }

        internal class Card
        {
            public string Key, Value, Comment;
            public bool Quoted;
            public Card Clone() { return (Card)MemberwiseClone(); }
            public bool Commentary { get { return Key == "COMMENT" || Key == "HISTORY" || Key == ""; } }
            public override string ToString()
            {
                string c = Key.PadRight(8);
                if (Commentary) c += (Comment ?? "");
                else
                {
                    c += "= " + (Quoted ? ("'" + (Value ?? "").Replace("'", "''").PadRight(8) + "'").PadRight(20) : (Value ?? "").PadLeft(20));
                    if (!string.IsNullOrEmpty(Comment)) c += " / " + Comment;
                }
                return c.Length > 80 ? c.Substring(0, 80) : c.PadRight(80);
            }
        }

        internal readonly List<Card> Cards = new List<Card>();

        public FITSHeader() { }

        /// <summary>A copy of another header.</summary>
        public FITSHeader(FITSHeader source) { foreach (var c in source.Cards) Cards.Add(c.Clone()); }

        /// <summary>The primary header of a FITS file.</summary>
        public FITSHeader(string fileName)
        {
            var f = new nom.tam.fits.Fits(fileName);
            try { Load(f.GetHDU(0).Header); } finally { f.Close(); }
        }

        internal void Load(nom.tam.fits.Header h)
        {
            for (int i = 0; i < h.NumberOfCards; i++)
            {
                string text = h.GetCard(i);
                var hc = new nom.tam.fits.HeaderCard(text);
                var c = new Card { Key = hc.Key, Value = hc.Value, Comment = hc.Comment };
                c.Quoted = c.Value != null && text.Substring(10).TrimStart().StartsWith("'");
                if (c.Commentary) { c.Value = null; c.Comment = text.Substring(8).TrimEnd(); }
                Cards.Add(c);
            }
        }

        /// <summary>Number of cards, END included.</summary>
        public int Length { get { return Cards.Count + 1; } }

        Card Find(string key)
        {
            key = (key ?? "").Trim().ToUpperInvariant();
            return Cards.FirstOrDefault(c => c.Key == key);
        }

        /// <summary>Value text (no quotes) of a key, Nothing when the key is absent.</summary>
        public string GetKeyValue(string key) { var c = Find(key); return c == null ? null : c.Commentary ? "" : c.Value; }
        public string GetKeyValue(int index) { return index < Cards.Count ? (Cards[index].Commentary ? "" : Cards[index].Value ?? "") : index == Cards.Count ? "" : null; }
        public string GetKeyComment(string key) { var c = Find(key); return c == null ? null : c.Comment ?? ""; }
        public string GetKeyComment(int index) { return index < Cards.Count ? Cards[index].Comment ?? "" : index == Cards.Count ? "" : null; }
        /// <summary>Key of card index ("END" after the last card, Nothing beyond).</summary>
        public string GetKeyName(int index) { return index < Cards.Count ? Cards[index].Key : index == Cards.Count ? "END" : null; }
        public string[] GetAllKeyNames() { return Cards.Select(c => c.Key).ToArray(); }

        /// <summary>Sets the value of key, keeping its comment; a missing key is added (at index, or the end) when add is True.</summary>
        public void SetKey(string key, object value, bool add, int index = -1) { Set(key, value, null, add, index); }

        /// <summary>Sets value and comment of key; COMMENT and HISTORY always add a card holding the comment text.</summary>
        public void SetKey(string key, object value, string comment, bool add = true, int index = -1) { Set(key, value, comment ?? "", add, index); }

        /// <summary>Adds a card (or sets an existing non-commentary key).</summary>
        public void AddKey(string key, object value, string comment, int index = -1) { Set(key, value, comment ?? "", true, index); }

        public void RemoveKey(string key) { var c = Find(key); if (c != null) Cards.Remove(c); }

        void Set(string key, object value, string comment, bool add, int index)
        {
            key = (key ?? "").Trim().ToUpperInvariant();
            if (key.Length > 8) key = key.Substring(0, 8);
            var card = new Card { Key = key, Comment = comment };
            if (card.Commentary)
            {
                string text = comment ?? "";
                string v = Convert.ToString(value, CultureInfo.InvariantCulture);
                if (!string.IsNullOrWhiteSpace(v)) text = v.Trim() + (text.Length > 0 ? " " + text : "");
                card.Comment = text;
                Insert(card, index);
                return;
            }
            var old = Find(key);
            Format(value, card, old);
            if (old != null) { old.Value = card.Value; old.Quoted = card.Quoted; if (comment != null) old.Comment = comment; }
            else if (add) Insert(card, index);
        }

        void Insert(Card c, int index) { if (index >= 0 && index < Cards.Count) Cards.Insert(index, c); else Cards.Add(c); }

        static void Format(object value, Card c, Card old)
        {
            double d;
            if (value is bool b) { c.Value = b ? "T" : "F"; return; }
            if (value is string s)
            {
                s = s.Trim();
                c.Value = s;
                c.Quoted = old != null && old.Quoted || !(s == "T" || s == "F" || double.TryParse(s, NumberStyles.Float, CultureInfo.InvariantCulture, out d));
                return;
            }
            if (value == null) { c.Value = ""; c.Quoted = true; return; }
            c.Value = value is double || value is float ? Convert.ToDouble(value).ToString("R", CultureInfo.InvariantCulture)
                                                        : Convert.ToString(value, CultureInfo.InvariantCulture);
        }

        internal double GetDouble(string key, double dft)
        {
            double d;
            string v = GetKeyValue(key);
            return v != null && double.TryParse(v.Replace('D', 'E'), NumberStyles.Float, CultureInfo.InvariantCulture, out d) ? d : dft;
        }

        /// <summary>The header as 80-character lines, END last.</summary>
        public string[] GetFormattedHeaderBlock(HeaderUnitType unit, bool update)
        {
            return Cards.Select(c => c.ToString()).Concat(new[] { "END".PadRight(80) }).ToArray();
        }

        /// <summary>The cards as a nom.tam header, structural keys replaced by those given.</summary>
        internal nom.tam.fits.Header ToTamHeader(IList<KeyValuePair<string, object>> structural)
        {
            var h = new nom.tam.fits.Header();
            foreach (var kv in structural) h.AddValue(kv.Key, kv.Value, null);
            var skip = new HashSet<string>(structural.Select(k => k.Key)) { "SIMPLE", "BITPIX", "BZERO", "BSCALE", "EXTEND", "END" };
            foreach (var c in Cards)
                if (!skip.Contains(c.Key) && !c.Key.StartsWith("NAXIS")) h.AddCard(new nom.tam.fits.HeaderCard(c.ToString()));
            return h;
        }
    }
}
