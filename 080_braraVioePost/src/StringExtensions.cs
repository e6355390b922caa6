/*
 * Turns a query-style string into a key/value dictionary by regex matching.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;

namespace braraVio.ePost;

public static class StringExtensions
{
    /// <summary>
    /// Converts to dictionary of page arguments.
    /// </summary>
    /// <param name="s">arguments string in format 'id=1&test=23&declaration=22'</param>
    /// <returns></returns>
    public static Dictionary<string, string> ToPageArguments(this string s)
    {
        // Keys and values may contain only letters, digits, %, '.' and '-', so a match never
        // contains a second '=' and Split always yields exactly two parts. In "a_b=1&id=2&id=5"
        // the match skips "a_" and finds "b=1", and the later id wins, giving {b:1, id:5}. An
        // empty string gives an empty dictionary.
        const string PATTERN = @"[A-Za-z0-9%\.-]+=[A-Za-z0-9%\.-]+";
        var matches = Regex.Matches(s, PATTERN, RegexOptions.IgnoreCase);
        var keypairs = matches.Cast<Match>().Select(match => match.Value.Split('='));
        var dictionary = new Dictionary<string, string>();
        // add missing parameters if necessary
        foreach (string[] keypair in keypairs)
        {
            var key = keypair[0];
            var value = keypair[1];
            if (dictionary.ContainsKey(key))
            {
                dictionary[key] = value;
            }
            else dictionary.Add(key, value);
        }
        return dictionary;
    }
}
