/*
 * Caches each message store the first time it is requested and answers later lookups from memory.
 * Store loads every row of the Message table into one dictionary keyed "culture,domain,number",
 * and GetLocalizedText tries three of those keys in turn. The static properties give format
 * strings whose colon spacing follows the UI language.
 */
using System;
using System.Collections.Generic;
using System.Data.Odbc;
using System.Globalization;
using System.IO;

namespace Torvozo.Internationalization
{
    /// <summary>
    /// The texts of the applications by store, domain and index, in the current UI culture. A
    /// store is a message catalogue of &lt;G7ROOT&gt;/G7/Message: an SQLite file (table Message:
    /// Culture, Domain, Number, Text) read through the ODBC driver SQLite3. A text is looked up in
    /// the culture (fr-CH), its language (fr), then the neutral culture (''); a text the store
    /// lacks is empty.
    /// </summary>
    public sealed class LocalizedText
    {
        private static readonly LocalizedText _instance = new LocalizedText();
        /// <summary>
        /// One dictionary per store name, filled once and never reloaded. A missing file is cached
        /// as empty, so a file created later is not read until the process restarts.
        /// </summary>
        private readonly Dictionary<string, Dictionary<string, string>> _stores = new Dictionary<string, Dictionary<string, string>>();

        private LocalizedText()
        {
        }

        public static LocalizedText MyInstance
        {
            get { return _instance; }
        }

        public string GetLocalizedText(string store, int domain, int index)
        {
            Dictionary<string, string> texts = Store(store);
            CultureInfo culture = CultureInfo.CurrentUICulture;
            string text;
            // Example: UI culture fr-CH, domain 3, index 12 tries "fr-CH,3,12", then "fr,3,12",
            // then ",3,12".
            foreach (string name in new[] { culture.Name, culture.TwoLetterISOLanguageName, string.Empty })
            {
                if (texts.TryGetValue(name + "," + domain + "," + index, out text))
                    return text;
            }
            return string.Empty;
        }

        private Dictionary<string, string> Store(string store)
        {
            // The whole load runs under the lock, so concurrent first requests wait and each file
            // is read once.
            lock (_stores)
            {
                Dictionary<string, string> texts;
                if (_stores.TryGetValue(store, out texts))
                    return texts;
                texts = new Dictionary<string, string>();
                string file = Path.Combine(Path.Combine(Path.Combine(Environment.GetEnvironmentVariable("G7ROOT") ?? string.Empty, "G7"), "Message"), store);
                if (File.Exists(file))
                {
                    using (OdbcConnection connection = new OdbcConnection("Driver=SQLite3;Database=" + file))
                    {
                        connection.Open();
                        using (OdbcCommand command = new OdbcCommand("SELECT Culture, Domain, Number, Text FROM Message", connection))
                        using (OdbcDataReader reader = command.ExecuteReader())
                        {
                            while (reader.Read())
                                texts[Convert.ToString(reader[0]) + "," + Convert.ToInt32(reader[1]) + "," + Convert.ToInt32(reader[2])] = Convert.ToString(reader[3]);
                        }
                    }
                }
                _stores[store] = texts;
                return texts;
            }
        }

        private static bool French
        {
            // Only the language is compared, so fr-FR and fr-CH both count as French.
            get { return CultureInfo.CurrentUICulture.TwoLetterISOLanguageName == "fr"; }
        }

        /// <summary>":" (" :" in French).</summary>
        public static string Colon
        {
            get { return French ? " :" : ":"; }
        }

        public static string StringConcatenationArrow
        {
            get { return "{0} \u2192 {1}"; }
        }

        public static string StringConcatenationBrackets
        {
            get { return "{0} ({1})"; }
        }

        public static string StringConcatenationColon
        {
            // Example: formatting "Total" and "5" gives "Total : 5" in French and "Total: 5"
            // otherwise.
            get { return "{0}" + Colon + " {1}"; }
        }

        public static string StringConcatenationHyphen
        {
            get { return "{0} - {1}"; }
        }
    }
}
