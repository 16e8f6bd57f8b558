/*
 * Turns command-line style arguments into a key/value dictionary. Arguments with one prefix carry
 * their own key=value pair. Arguments with another prefix are switches, translated through a
 * caller-supplied map into the key for the next argument. Any other argument is the value for that
 * pending key.
 */
using App.StringTables;
using System;
using System.Collections.Generic;

namespace App.Http
{
  public class QueryStringParser
  {
    public Dictionary<string, string> Parse(string[] args)
    {
      // Uses an empty switch map, so any switch-prefixed argument throws ArgumentException.
      return ParseWith(args, new Dictionary<string, string>());
    }

    public Dictionary<string, string> ParseWith(
      string[] args,
      Dictionary<string, string> param)
    {
      Dictionary<string, string> dictionary = new Dictionary<string, string>();
      string key = StringTable.CachedString21();
      foreach (string arg in args)
      {
        // This prefix is tested first, so an argument matching both prefixes is treated as a pair.
        if (arg.StartsWith(StringTable.CachedString28()))
        {
          KeyValuePair<string, string> mapElementFromArg = CreateShellMapElementFromArg(arg);
          // Add throws ArgumentException on a duplicate key, whether the key comes from a pair or
          // a switch.
          dictionary.Add(mapElementFromArg.Key, mapElementFromArg.Value);
        }
        else if (arg.StartsWith(StringTable.CachedString29()))
        {
          if (param.ContainsKey(arg))
            key = param[arg];
          else
            throw new ArgumentException(StringTable.CachedString30());
        }
        else if (!string.IsNullOrEmpty(key))
        {
          dictionary.Add(key, arg);
          // The pending key is used once, so a second value needs another switch.
          key = StringTable.CachedString21();
        }
        else
          throw new FormatException(string.Format(StringTable.CachedString31(), arg));
      }
      return dictionary;
    }

    private KeyValuePair<string, string> CreateShellMapElementFromArg(string arg)
    {
      // "a=b" gives (a, b) and "a" gives (a, null), with the prefix kept in the key. "a=b=c"
      // splits into three parts and throws FormatException.
      string[] strArray = arg.Split('=');
      if (strArray.Length == 2)
        return new KeyValuePair<string, string>(strArray[0], strArray[1]);
      if (strArray.Length == 1)
        return new KeyValuePair<string, string>(strArray[0], null);
      throw new FormatException(string.Format(StringTable.CachedString31(), arg));
    }
  }
}
