using System.Text.RegularExpressions;

namespace GALRIRIX.Economic.Subjects.Import
{
  /// <summary>
  /// Holds the regular expressions that split a Russian-language address into zip code, region,
  /// city and in-settlement line. Each method runs its pattern once through FindMatch and returns
  /// the leftmost match, which callers check with Success. No RegexOptions are passed, so
  /// case-insensitivity comes from listing both cases of each letter.
  /// </summary>
  public class AddressParser
  {
    #region Регулярные выражения
    /// <summary>
    /// The pattern matches either a street-type keyword followed by its name, or a name followed by
    /// a trailing keyword. An optional house number, building, structure and flat or office suffix
    /// can follow. The final character class can absorb the rest of the string.
    /// </summary>
    public static Match AddressLine(string txt)
    {
        const string mask =
           @"\,?\s*((([уУ][лЛ][\. ]|[пП][рР]-[тТ][\. ]|[пП][еЕ][рР]-[кК][\. ]?|"
          + @"[пП][рР][\. ]|[пП][рР][оО][сС][пП][еЕ][кК][тТ]|[шШ][\. ]|"
          + @"[мМ][кК][рР][\. ]|[пП][еЕ][рР][\. ]|[бБ]-[рР]|"
          + @"[нН][аА][бБ][\. ]|[Нн][аА][бБ][еЕ][рР][еЕ][жЖ][нН][аА][яЯ]|"
          + @"[вВ][уУ][лЛ][\. ]|"
          + @"[пП][лЛ][\. ]|[пП][лЛ][оО][щЩ][аА][\. ]?|[мМ][аА][йЙ][дД][\. ]?|[бБ][уУ][лЛ][\. ]|[бБ]-[рР]|[пП][рР][оО][сС][пП][\. ]?|"
          + @"[Нн][аА][бБ][еЕ][рР][еЕ][жЖ][нН][аА]|[пП][аА][рР][кК][\.]?)\s?[\w\s\.\-\d\/]+)" + // поисковая фраза (напоследок идут ключевые слова)
          @"|([\w\s\.\-\d\/]+\s" + // до фразы дóлжны стоять пробельные символы
          @"([пП][еЕ][рР][еЕ][уУ][лЛ][оО][кК]|[шШ][\. ]|[шШ][оО][сС][сС][еЕ]|[пП][рР][оО][сС][пП][\. ]|[пП][рР]-[тТ][\. ]?|[пП][рР][оО][еЕ][зЗ][дД]|[пП][рР][\. ]|[мМ][кК][рР][\. ]|[нН][аА][бБ][\. ]|[пП][рР][оО][вВ][\. ]|[пП][рР][оО][вВ][уУ][лЛ][оО][кК]|[пП][рР][оО][сС][пП][еЕ][кК][тТ]|[пП][лЛ][\. ]|[пП][лЛ][оО][щЩ][аА][\. ]?|[мМ][аА][йЙ][дД][\. ]?|"
          + @"[уУ][зЗ][вВ][iI][зЗ]|[сС][пП][уУ][сС][кК]|[Нн][аА][бБ][еЕ][рР][еЕ][жЖ][нН][аА]|[шШ][оО][сС][еЕ]|"
          + @"[пП][рР][оО][їЇ][зЗ][дД]|[дД][оО][рР][оО][гГ][аА]|[пП][аА][рР][кК]|[аА][лЛ][еЕ][яЯ]|[тТ][уУ][пП][иИ][кК])|"
          + @"([аА]\/[яЯ])))" + // дальше может что-нибудь быть или не быть (но лучше бы, чтобы было :))
          @"\,?\s?([дД][\.]|[дД][оО][мМ]|[бБ][уУ][дД][\.]|[бБ][уУ][дД][иИ][нН][оО][кК])?" +
          @"[\s]?[№]?[\s]?[\d\/абвАБВ\-]*" + // #
          @"\,?\s?(\,?\s?((корп|кор)\.\s?)?[\d\/абвАБВ\-]*\,?\s?)?" + // корпус
          @"(\,?\s?(стр\.\s?)?[\d\/абвАБВ\-]*\,?\s?)?" + // строение
          @"((кв\.|оф\.|ком\.|каб\.|офис|к\.|а\/я)\s?)?[\d\w\s\-\""\""]*"; // квартира (или офис итд.)


      return FindMatch(txt, mask);
    }

    /// <summary>
    /// The pattern matches a settlement-type prefix followed by a name, or a name followed by a
    /// trailing settlement abbreviation. The name class has no comma, so a prefixed match stops at
    /// the next comma, but it does include spaces and dots and can run on into a street.
    /// </summary>
    public static Match City(string txt)
    {
        const string mask =
        @"(([гГ][\. ]|[пП][\. ]|[пП][оО][сС][\. ]|[сС][\. ]|[мМ][\. ]|[сС][мМ][тТ][\. ]|[сС][тТ][\.]|[оО][сС][тТ][рР][\.])\s*[\w \.\-\d]+)" +
        @"|([\w \.\-\d]+\s)([сС][мМ][тТ][\. ]|[оО][сС][тТ][рР][\.]),*";

      return FindMatch(txt, mask);
    }

    /// <summary>
    /// The leading optional comma and whitespace belong only to the first abbreviation, because the
    /// alternation is not grouped. Later alternatives cover regions, republics in two spellings,
    /// and districts. The second string is not verbatim, so its doubled backslashes reach Regex as
    /// single ones.
    /// </summary>
    public static Match Province(string txt)
    {
      const string mask =
        @"\,?\s*"+"РБ|РТ|ЧР|РМЭ|УР|ХМАО|РС ?\\(Я\\)|ЧАО|ЕАО|РД|КБР|МО|РА|АР [кК][рР][иИ][мМ]|([\\w \\-]+ ([оО][бБ][лЛ]\\.|област[ьи]|кра[яй]))"+
          @"|([\w \)\(\-]*[рР]еспублика[\w \)\(\-]*)" +
          @"|([\w \)\(\-]*[рР]еспублiка[\w \)\(\-]*)" +
        @"|(\w+ (р-н|района?))";

      return FindMatch(txt, mask);
    }


    /// <summary>
    /// This matches any run of five or six digits with no word boundaries. Example: in "4567890"
    /// the greedy quantifier takes the first six digits, "456789".
    /// </summary>
    public static Match ZipCode(string txt)
    {
      return FindMatch(txt, @"(\d{5,6})");
    }

    /// <summary>
    /// Regex.Match caches recently used patterns, so the constant masks are not recompiled on every
    /// call.
    /// </summary>
    private static Match FindMatch(string txt, string mask)
    {
      return Regex.Match(txt, mask);
    }
    #endregion
  }
}
