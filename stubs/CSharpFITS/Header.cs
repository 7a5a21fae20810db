// Stands in for CSharpFITS's nom.tam.fits.Header / HeaderCard: the 80-character cards of a FITS header.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.Text;

namespace nom.tam.fits
{
    public class HeaderCard
    {
        /// <summary>Keyword, e.g. "NAXIS1" ("COMMENT", "HISTORY" or "" for commentary cards).</summary>
        public string Key { get; private set; }
        /// <summary>Value text without quotes, or null for a card with no value.</summary>
        public string Value { get; private set; }
        public string Comment { get; private set; }
        readonly string card;

        public HeaderCard(string card)
        {
            this.card = card = card.PadRight(80).Substring(0, 80);
            Key = card.Substring(0, 8).Trim();
            if (card.Substring(8, 2) != "= ") { Comment = card.Substring(8).TrimEnd(); return; }
            string rest = card.Substring(10);
            int i = 0;
            while (i < rest.Length && rest[i] == ' ') i++;
            if (i < rest.Length && rest[i] == '\'')
            {
                var sb = new StringBuilder();
                for (i++; i < rest.Length; i++)
                {
                    if (rest[i] == '\'') { if (i + 1 < rest.Length && rest[i + 1] == '\'') { sb.Append('\''); i++; } else { i++; break; } }
                    else sb.Append(rest[i]);
                }
                Value = sb.ToString().TrimEnd();
                rest = rest.Substring(Math.Min(i, rest.Length));
                int slash = rest.IndexOf('/');
                if (slash >= 0) Comment = rest.Substring(slash + 1).Trim();
            }
            else
            {
                int slash = rest.IndexOf('/');
                Value = (slash >= 0 ? rest.Substring(0, slash) : rest).Trim();
                if (slash >= 0) Comment = rest.Substring(slash + 1).Trim();
            }
        }

        /// <summary>A value card: strings are quoted, numbers and logicals right-justified to column 30.</summary>
        public HeaderCard(string key, object value, string comment) : this(Format(key, value, comment)) { }

        internal static string Format(string key, object value, string comment)
        {
            string v;
            if (value is string s) v = ("'" + s.Replace("'", "''").PadRight(8) + "'").PadRight(20);
            else if (value is bool b) v = (b ? "T" : "F").PadLeft(20);
            else if (value is double || value is float || value is decimal)
                v = Convert.ToDouble(value).ToString("R", CultureInfo.InvariantCulture).PadLeft(20);
            else if (value == null) v = "".PadLeft(20);
            else v = Convert.ToString(value, CultureInfo.InvariantCulture).PadLeft(20);
            string c = key.ToUpperInvariant().PadRight(8).Substring(0, 8) + "= " + v;
            if (!string.IsNullOrEmpty(comment)) c += " / " + comment;
            return c.Length > 80 ? c.Substring(0, 80) : c.PadRight(80);
        }

        public override string ToString() { return card; }
    }

    /// <summary>The cards of one header in file order, without END. Enumerates DictionaryEntry(key, HeaderCard).</summary>
    public class Header : IEnumerable
    {
        internal readonly List<HeaderCard> Cards = new List<HeaderCard>();

        public int NumberOfCards { get { return Cards.Count; } }

        /// <summary>The 80-character text of card n.</summary>
        public string GetCard(int n) { return n >= 0 && n < Cards.Count ? Cards[n].ToString() : null; }

        public bool ContainsKey(string key) { return Find(key) != null; }

        public HeaderCard FindCard(string key) { return Find(key); }

        HeaderCard Find(string key)
        {
            key = key.Trim().ToUpperInvariant();
            foreach (var c in Cards) if (c.Key == key) return c;
            return null;
        }

        public double GetDoubleValue(string key, double dft)
        {
            var c = Find(key);
            double d;
            if (c != null && c.Value != null && double.TryParse(c.Value.Replace('D', 'E').Replace('d', 'e'), NumberStyles.Float, CultureInfo.InvariantCulture, out d)) return d;
            return dft;
        }

        public int GetIntValue(string key, int dft)
        {
            double d = GetDoubleValue(key, double.NaN);
            return double.IsNaN(d) ? dft : (int)d;
        }

        public long GetLongValue(string key, long dft)
        {
            double d = GetDoubleValue(key, double.NaN);
            return double.IsNaN(d) ? dft : (long)d;
        }

        public string GetStringValue(string key) { var c = Find(key); return c == null ? null : c.Value; }

        /// <summary>Replaces the card of that key, or appends a new one.</summary>
        public void AddValue(string key, object value, string comment)
        {
            var card = new HeaderCard(key, value, comment);
            for (int i = 0; i < Cards.Count; i++)
                if (Cards[i].Key == card.Key) { Cards[i] = card; return; }
            Cards.Add(card);
        }

        public void AddCard(HeaderCard card) { Cards.Add(card); }

        public void RemoveCard(string key) { var c = Find(key); if (c != null) Cards.Remove(c); }

        public Cursor GetCursor() { return new Cursor(this); }

        public IEnumerator GetEnumerator()
        {
            foreach (var c in Cards) yield return new DictionaryEntry(c.Key, c);
        }

        /// <summary>The header as 2880-byte blocks, END card included.</summary>
        internal byte[] ToBytes()
        {
            var sb = new StringBuilder();
            foreach (var c in Cards) sb.Append(c.ToString());
            sb.Append("END".PadRight(80));
            int len = (sb.Length + 2879) / 2880 * 2880;
            return Encoding.ASCII.GetBytes(sb.ToString().PadRight(len));
        }

        public class Cursor : IEnumerator
        {
            readonly Header h;
            int pos = -1;
            internal Cursor(Header h) { this.h = h; }
            public bool MoveNext() { return ++pos < h.Cards.Count; }
            public object Current { get { return new DictionaryEntry(h.Cards[pos].Key, h.Cards[pos]); } }
            public void Reset() { pos = -1; }
            /// <summary>Removes the current card; the next MoveNext goes to the card after it.</summary>
            public void Remove() { h.Cards.RemoveAt(pos); pos--; }
        }
    }
}
