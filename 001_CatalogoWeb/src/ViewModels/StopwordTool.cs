/*
 * Strips common Spanish words and repeated words from a search string. RemoveStopwords splits the
 * input on spaces and a few punctuation marks, lowercases each token, checks it against a fixed
 * stopword table and against the set of tokens already kept, and joins the tokens that remain with
 * single spaces.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;

namespace CatalogoWeb.ViewModels
{
    static class StopwordTool
    {
        /// <summary>
        /// Used only as a set: every key is lowercase and every value is true. The "por qué" entry
        /// contains a space, so it can never match a token after splitting on spaces.
        /// </summary>
        private static Dictionary<string, bool> _stops = new Dictionary<string, bool>()
{
{"un", true},
{"una", true},
{"unas", true},
{"unos", true},
{"uno", true},
{"sobre", true},
{"todo", true},
{"también", true},
{"tras", true},
{"otro", true},
{"algún", true},
{"alguno", true},
{"alguna", true},
{"algunos", true},
{"algunas", true},
{"ser", true},
{"es", true},
{"soy", true},
{"eres", true},
{"somos", true},
{"sois", true},
{"estoy", true},
{"esta", true},
{"estamos", true},
{"estais", true},
{"estan",true},
{"como", true},
{"en", true},
{"para", true},
{"atras", true},
{"porque", true},
{"por qué", true},
{"estaba", true},
{"ante", true},
{"antes", true},
{"siendo", true},
{"ambos", true},
{"por", true},
{"fui", true},
{"fue", true},
{"fuimos", true},
{"fueron", true},
{"hacer", true},
{"hago", true},
{"hace", true},
{"hacemos", true},
{"haceis", true},
{"hacen", true},
{"cada", true},
{"fin",true},
{"incluso", true},
{"desde", true},
{"ir", true},
{"voy", true},
{"va", true},
{"ha", true},
{"tener", true},
{"tengo", true},
{"tiene", true},
{"tenemos", true},
{"tienen", true},
{"a",true},
{"al",true},
{"el",true},
{"la",true},
{"lo",true},
{"las",true},
{"los",true},
{"su",true},
{"aqui",true},
{"mio",true},
{"tuyo",true},
{"ellos",true},
{"ellas",true},
{"nos",true},
{"nosotros",true},
{"vosotros",true},
{"vosotras",true},
{"si",true},
{"solo",true},
{"solamente",true},
{"saber",true},
{"sabes",true},
{"sabe",true},
{"sabemos",true},
{"sabeis",true},
{"saben",true},
{"largo",true},
{"bastante",true},
{"haces",true},
{"muchos",true},
{"aquellos",true},
{"aquellas",true},
{"entonces",true},
{"tiempo",true},
{"cierto",true},
{"ciertos",true},
{"cierta",true},
{"ciertas",true},
{"dos",true},
{"bajo",true},
{"arriba",true},
{"encima",true},
{"uso",true},
{"usas",true},
{"usa",true},
{"usamos",true},
{"usais",true},
{"usan",true},
{"muy",true},
{"era",true},
{"eras",true},
{"eramos",true},
{"eran",true},
{"modo",true},
{"bien",true},
{"cual",true},
{"cuando",true},
{"donde",true},
{"mientras",true},
{"quien",true},
{"con",true},
{"entre",true},
{"sin",true},
{"aquel",true},
{"de",true},
{"del",true}
};

        /// <summary>
        /// Only these four characters separate tokens; other punctuation such as question marks or
        /// colons stays attached to the word and keeps it from matching a stopword.
        /// </summary>
        private static char[] _delimiters = new[] { ' ', ',', ';', '.' };

        public static string RemoveStopwords(string input)
        {
            // Null input throws here; an empty or delimiter-only string yields no tokens and an
            // empty result.
            string[] tokens = input.Split(_delimiters, StringSplitOptions.RemoveEmptyEntries);
            var dict = new Dictionary<string, bool>();
            var sb = new StringBuilder();
            foreach (string token in tokens)
            {
                string down = token.ToLower();
                // Duplicates are detected case-insensitively, but the first occurrence keeps its
                // original casing: "Luna, luna de Marte" becomes "Luna Marte".
                if (!_stops.ContainsKey(down) &&
                    !dict.ContainsKey(down))
                {
                    sb.Append(token).Append(' ');
                    dict.Add(down, true);
                }
            }
            // Trim drops the trailing space appended after the last kept token.
            return sb.ToString().Trim();
        }
    }
}
