/*
 * Stores a postal address as four independent strings and derives a one-line form without the
 * postal index. That form drops the settlement when it only repeats a federal city already given
 * as the region. The static helpers that strip a leading city marker and detect federal cities are
 * public and can be used on their own. The derived property calls both helpers on every read, so
 * nothing is cached.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;

namespace GARTARO.ReportPreviewPersonal.Report.Models
{
    public class Адрес
    {

        private string индексField;

        private string субъект_РФField;

        private string населенный_пунктField;

        private string улицаField;

        public string Индекс
        {
            get
            {
                return this.индексField;
            }
            set
            {
                this.индексField = value;
            }
        }

        public string Субъект_РФ
        {
            get
            {
                return this.субъект_РФField;
            }
            set
            {
                this.субъект_РФField = value;
            }
        }

        public string Населенный_пункт
        {
            get
            {
                return this.населенный_пунктField;
            }
            set
            {
                this.населенный_пунктField = value;
            }
        }

        public string Улица
        {
            get
            {
                return this.улицаField;
            }
            set
            {
                this.улицаField = value;
            }
        }
        
        /// <summary>
        /// Joins region, settlement and street with ", ", skipping empty parts, then cuts the final
        /// separator. For region "Москва", settlement "г. Москва" and street "Тверская", both names
        /// reduce to "Москва", so the settlement is skipped and the result is "Москва, Тверская".
        /// </summary>
        public string Полный_без_индекса
        {
            get
            {
                var result = new StringBuilder();
                
                if (!string.IsNullOrEmpty(this.Субъект_РФ))
                {
                    result.Append($"{this.Субъект_РФ}, ");
                }

                if (!string.IsNullOrEmpty(this.Субъект_РФ) && !string.IsNullOrEmpty(this.Населенный_пункт))
                {
                    var federalCityWithoutDescription = GetCityWithoutDescription(this.Субъект_РФ);
                    var cityWithoutDescription = GetCityWithoutDescription(this.Населенный_пункт);
                    // The comparison is ordinal and case-sensitive, so "г. москва" against
                    // "Москва" still prints the settlement.
                    if (!IsFederalCity(this.Субъект_РФ) || cityWithoutDescription != federalCityWithoutDescription)
                    {
                        result.Append($"{this.Населенный_пункт}, ");
                    }
                }
                else if (!string.IsNullOrEmpty(this.Населенный_пункт))
                {
                    result.Append($"{this.Населенный_пункт}, ");
                }
                
                if (!string.IsNullOrEmpty(this.Улица))
                {
                    result.Append($"{this.Улица}, ");
                }
                
                var resultString = result.ToString();
                
                // Every appended part ends in ", ", so any non-empty result has at least two
                // characters and this check only guards the empty case.
                if (resultString.Length > 0 && resultString[resultString.Length - 2] == ',')
                    resultString = resultString.Remove(resultString.Length - 2, 2);
                
                return resultString;
            }
        }
        
        /// <summary>
        /// Assumes value begins with descr, which the caller checks on a lower-cased copy, so value
        /// is at least descr.Length long.
        /// </summary>
        private static string RemoveDescription(string descr, string value)
        {
            return value.Substring(descr.Length, value.Length - descr.Length);
        }
        
        public static bool IsFederalCity(string city)
        {
            // The match is unanchored: the name may appear anywhere in the text, so "город Москва"
            // also counts.
            return System.Text.RegularExpressions.Regex.IsMatch(city, @"москва|санкт-петербург|севастополь|байконур", System.Text.RegularExpressions.RegexOptions.IgnoreCase);
        }
        
        public static string GetCityWithoutDescription(string city)
        {
	        if (string.IsNullOrEmpty(city))
	        {
		        return city;
	        }
	        
	        var cityPlaceDescriptions = new[]
	        {
		        "город ",
		        "гор. ",
		        "гор ",
		        "г. ",
		        "г "
	        };

	        var cityWithoutSpaces = city.Trim();
	        var lowerCaseCity = cityWithoutSpaces.ToLower();
	        
	        // Matching uses the lower-cased copy, but the prefix is cut from the trimmed original
	        // so the remaining name keeps its case. Only one prefix is removed, e.g. " Г.
	        // Севастополь " becomes "Севастополь".
	        var cityPlaceDescription = cityPlaceDescriptions.FirstOrDefault(descr => lowerCaseCity.StartsWith(descr));

	        return cityPlaceDescription != null 
		        ? RemoveDescription(cityPlaceDescription, cityWithoutSpaces) 
		        : cityWithoutSpaces;
        }
    }
}
