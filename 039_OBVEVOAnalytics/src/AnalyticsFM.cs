using System;
using System.IO;
using System.Text;

using log4net;

using OBVEVO.Analytics.API;
using OBVEVO.Common;

namespace OBVEVO.Analytics
{
    public class AnalyticsFM
    {
        /// <summary>
        /// One log4net logger for the whole class. Cache writes are logged at Info level, and any
        /// exception swallowed by AddToCache is logged at Error level with its full text, which is
        /// the only trace a failed write leaves.
        /// </summary>
        private static ILog _logger = LogManager.GetLogger(typeof(AnalyticsFM));
        /// <summary>
        /// Корень кэша
        /// </summary>
        public static string CacheFolder
        {
            // Every read of this property has a side effect: it creates the root folder on disk if
            // it is missing. Callers therefore get a path that exists at the moment of return,
            // provided Settings.Instance.AFMRoot is a usable path.
            get
            {
                // The fixed subfolder name is appended to the configured root. For example, a root
                // of D:\data gives D:\data\Аналитикс. A null root makes Path.Combine throw.
                var cachePath = Path.Combine(Settings.Instance.AFMRoot, "Аналитикс");
                // Directory.CreateDirectory also builds any missing parent folders and does
                // nothing if the folder already exists, so the Exists test only skips a redundant
                // call. A folder created by another process between the test and the call causes
                // no error.
                if (!Directory.Exists(cachePath))
                    Directory.CreateDirectory(cachePath);

                // The path is returned as combined, not normalised, and carries no trailing
                // separator unless the configured root has one.
                return cachePath;
            }
        }

        /// <summary>
        /// Добавить запрос в кэш
        /// </summary>
        /// <param name="content">Содержимое</param>
        /// <param name="fileName">Имя файла c запросом</param>
        /// <param name="email">email пользователя</param>
        /// <param name="access">Доступ</param>
        /// <param name="code">Код</param>
        /// <param name="type">Тип</param>
        public static bool AddToCache(string content, string fileName, string email, int access, string code, string type)
        {
            // The whole body, including folder creation in GetCacheFolder, is inside the try. Any
            // failure (bad email, unwritable disk, a rejected path) turns into a logged error and
            // a false result, never an exception to the caller.
            try
            {
                // GetFullPath resolves the folder to an absolute, normalised form so it can be
                // compared with the file path below. TrimEnd removes any trailing separators so
                // that exactly one separator is appended in the check.
                var cacheFolder = Path.GetFullPath(GetCacheFolder(access, email)).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar);
                // Combining and then resolving applies any "..", "." or rooted part in fileName. A
                // rooted fileName replaces the folder entirely in Path.Combine, and ".." segments
                // climb out of it. The containment test below therefore sees the real target.
                var cacheFileName = Path.GetFullPath(Path.Combine(cacheFolder, fileName));
                // The file must lie strictly inside the user's category folder. Example: with
                // folder C:\r\Аналитикс\a@b\Физические лица and fileName "..\x.html", the full
                // path is C:\r\Аналитикс\a@b\x.html, which lacks the prefix, so the method throws,
                // logs and returns false. Appending the separator keeps a sibling such as
                // "Физические лица2" from passing a bare prefix match. Case is ignored to match
                // Windows path comparison.
                if (!cacheFileName.StartsWith(cacheFolder + Path.DirectorySeparatorChar, StringComparison.OrdinalIgnoreCase))
                    throw new UnauthorizedAccessException(string.Format("Путь {0} выходит за пределы папки кэша {1}", cacheFileName, cacheFolder));
                // FileMode.Create overwrites an existing file with the same name. Saving a result
                // twice with the same type, name and completion text therefore replaces the
                // earlier file rather than adding a second one.
                using (var fileStream = new FileStream(cacheFileName, FileMode.Create))
                using (var streamWriter = new StreamWriter(fileStream))
                {
                    // The log message is written after the file is opened, so it appears only when
                    // the path passed the check and the file could be created.
                    _logger.InfoFormat("AddToCache. Запись данных в файл {0}", cacheFileName);
                    // StreamWriter over a stream writes UTF-8 by default, which agrees with the
                    // charset declared in the page's meta tag. The using blocks flush and close
                    // the file even if Write throws.
                    streamWriter.Write(PrepareHtml(content, type, code));
                }
            }
            catch (Exception ex)
            {
                // Only the exception text is logged. The file name and email are not added here,
                // though the path check's message carries both paths.
                _logger.Error(ex.ToString());
                // False covers every failure path: folder creation, the out-of-folder check,
                // opening the file and writing it.
                return false;
            }

            // Reached only when the whole page was written and the file closed without error.
            return true;
        }

        /// <summary>
        /// Сохранит результат запроса
        /// </summary>
        /// <param name="name">Имя файла html_наименование запроса результата (название исполнения)_дата исполнения.html</param>
        /// <param name="access">доступ</param>
        /// <param name="readebleType">имя типа запроса</param>
        /// <param name="email">Email</param>
        /// <param name="content">Содержимое</param>
        /// <param name="code">Код</param>
        /// <param name="type">Тип</param>
        /// <param name="dateCompleted">Звершено</param>
        public static string SaveRequestResult(string name, int access, string readebleType, string content, string email, string code, string type, string dateCompleted)
        {
            // The returned name is a bare file name without a folder. It is built from the three
            // text arguments, so the same inputs always map to the same file.
            var fileName = PrepareFileName(name, readebleType, dateCompleted);
            // The log line records the intended file name before any write is tried, so it appears
            // even if the write later fails.
            _logger.InfoFormat("SaveRequestResult. Создаем файл кэша {0}", fileName);

            // The bool from AddToCache is not used. The file name is returned whether or not the
            // file was written, and a failure shows only in the error log.
            AddToCache(content, fileName, email, access, code, type);

            // The caller gets the name relative to the folder from GetCacheFolder(access, email).
            // To open the file, the caller must combine the name with that folder.
            return fileName;

        }

        /// <summary>
        /// Produces "&lt;type&gt;_(&lt;name&gt;)_&lt;completed&gt;.html". Each part has the listed
        /// characters replaced by '_' before it is trimmed. Because spaces are already replaced,
        /// Trim removes only other whitespace such as tabs or line breaks at the ends. Example:
        /// type "Отчёт", name "A/B", completed "x y:z" gives "Отчёт_(A_B)_x_y_z.html".
        /// </summary>
        public static string PrepareFileName(string name, string readebleType, string dateCompleted)
        {
            // A null argument makes ReplaceInvalidCharsInFileName throw when it enumerates the
            // string. An empty argument leaves its slot empty, for example "Отчёт_()_.html" when
            // name and completion text are empty.
            return $"{ReplaceInvalidCharsInFileName(readebleType, '_').Trim()}_({ReplaceInvalidCharsInFileName(name, '_').Trim()})_{ReplaceInvalidCharsInFileName(dateCompleted,'_').Trim()}.html";
        }
        /// <summary>
        /// Заменит запрещённые для файлового имени символы
        /// </summary>
        public static string ReplaceInvalidCharsInFileName(string filename, char replacingChar)
        {
            // Only these ten characters are mapped, and space is among them. Every other
            // character, including dots, letters in any script and control characters, is copied
            // unchanged.
            var BadChars = new[] { '*', '?', '"', '<', '>', '|', ' ', ':', '/', '\\' };
            // The builder receives exactly one character per input character, so the output is
            // always as long as the input.
            var sb = new StringBuilder();
            // Iterates over UTF-16 code units. A character outside the basic plane arrives as two
            // halves, neither of which is in the list, so both are copied as they are.
            foreach (var character in filename)
            {
                // CompareTo returning zero is an exact code-unit match, so the test is
                // case-sensitive and uses no culture rules.
                if (Array.Exists(BadChars, c => c.CompareTo(character) == 0))
                    sb.Append(replacingChar);
                else sb.Append(character);
            }
            // An empty input gives an empty string. A null input never gets here, because the
            // foreach above throws first.
            return sb.ToString();
        }

        /// <summary>
        /// Подготовить содержимое результата запроса для записи в файл
        /// </summary>
        /// <param name="content">Содержимое</param>
        /// <param name="type">Тип запроса</param>
        /// <param name="code">Код запроса</param>
        private static string PrepareHtml(string content, string type, string code)
        {
            // This verbatim interpolated string uses doubled braces to emit the literal CSS braces
            // and doubled quotes to emit quote marks in the markup. The only live holes are the
            // e-mail link, built from code and type, and the content. Content is inserted as raw
            // HTML without encoding. Page elements are styled by the .not-print rule, which sets
            // display:none on screen as well as in print. The style block is the same as in the
            // public overload, so a change to the page look must be made in both.
            return
                $@"<html>
<head>
<meta http-equiv='Content-Type' content='text/html; charset=utf-8'>
<meta http-equiv='X-UA-Compatible' content='IE=8' />
<style>
html, body, div, span, applet, object, iframe, h2, h2, h3, h4, h5, h6, p, blockquote, pre, a, abbr, acronym, address, big, cite, code, del, dfn, em, font, img, ins, kbd, q, s, samp, small, strike, strong, sub, sup, tt, var, dl, dt, dd, ol, ul, li, fieldset, form, label, legend, table, caption, tbody, tfoot, thead, tr, th, td {{
margin: 0;
padding: 0;
border: 0;
outline: 0;
vertical-align: baseline;
line-height: 1.2em;
font-family: Segoe UI; 
}}
.link-go-back {{
position: absolute;
top: 0;
left: 90px;
display: block;
height: 18px;
width: 44px;
padding: 4px 0 0 17px;
line-height: 11px;
background: url('data:image/png;base64,iVBORw0KGgoAAAANSUhEUgAAAD0AAAAwCAYAAACi/HI3AAAAGXRFWHRTb2Z0d2FyZQBBZG9iZSBJbWFnZVJlYWR5ccllPAAAAyJpVFh0WE1MOmNvbS5hZG9iZS54bXAAAAAAADw/eHBhY2tldCBiZWdpbj0i77u/IiBpZD0iVzVNME1wQ2VoaUh6cmVTek5UY3prYzlkIj8+IDx4OnhtcG1ldGEgeG1sbnM6eD0iYWRvYmU6bnM6bWV0YS8iIHg6eG1wdGs9IkFkb2JlIFhNUCBDb3JlIDUuMy1jMDExIDY2LjE0NTY2MSwgMjAxMi8wMi8wNi0xNDo1NjoyNyAgICAgICAgIj4gPHJkZjpSREYgeG1sbnM6cmRmPSJodHRwOi8vd3d3LnczLm9yZy8xOTk5LzAyLzIyLXJkZi1zeW50YXgtbnMjIj4gPHJkZjpEZXNjcmlwdGlvbiByZGY6YWJvdXQ9IiIgeG1sbnM6eG1wPSJodHRwOi8vbnMuYWRvYmUuY29tL3hhcC8xLjAvIiB4bWxuczp4bXBNTT0iaHR0cDovL25zLmFkb2JlLmNvbS94YXAvMS4wL21tLyIgeG1sbnM6c3RSZWY9Imh0dHA6Ly9ucy5hZG9iZS5jb20veGFwLzEuMC9zVHlwZS9SZXNvdXJjZVJlZiMiIHhtcDpDcmVhdG9yVG9vbD0iQWRvYmUgUGhvdG9zaG9wIENTNiAoV2luZG93cykiIHhtcE1NOkluc3RhbmNlSUQ9InhtcC5paWQ6RkU3NDg3RTVGQjZCMTFFMzhFNzFDQjcwMEVGRTQwRDEiIHhtcE1NOkRvY3VtZW50SUQ9InhtcC5kaWQ6RkU3NDg3RTZGQjZCMTFFMzhFNzFDQjcwMEVGRTQwRDEiPiA8eG1wTU06RGVyaXZlZEZyb20gc3RSZWY6aW5zdGFuY2VJRD0ieG1wLmlpZDpGRTc0ODdFM0ZCNkIxMUUzOEU3MUNCNzAwRUZFNDBEMSIgc3RSZWY6ZG9jdW1lbnRJRD0ieG1wLmRpZDpGRTc0ODdFNEZCNkIxMUUzOEU3MUNCNzAwRUZFNDBEMSIvPiA8L3JkZjpEZXNjcmlwdGlvbj4gPC9yZGY6UkRGPiA8L3g6eG1wbWV0YT4gPD94cGFja2V0IGVuZD0iciI/PhlzvYQAAAHZSURBVHja7Jo9TsNAEIVnrXTxJhbhCkCTA4QCKPg5B6JJFVFDJIQoQkubgtyACwQoUAqgThrEFRJkbKe1eRPWUgpLJHSe3ZGeNiu5+fJmZ8cjqyzLaDKZbBHRLXQE1UlefENP0EWz2fxU4/F4G5t36AYamAdKE4D48xmYykaeQVdQi6Ef8GME3ZXRwlWgl+DPsex7JqUHZEfcQycMXYMiG4iRFQkW3yMLw0HbEpVVKmO73c76/b4qqIYynWZgq5xeBi6C73Q6yp1pCU7zOc4dtupMF8GWPbj3ZidLC7ZO722yM3PNiYN20A5aBHRk3qnFByq3jyVhaB6YnVpiMs/JhtyRdaFXc1fz2CgW6LA2wNfQrjIj4B1setAxpAU6zEY+QpdoZj7yQpaaNROa1tkyJ7eh7PJbYyMIarpKnievoKdpSlE8p9lXGGLb4jPd22wEQb2mSWqwkUFdk1IUTGdhbzH31n7VitKtfb6xzNxbYkoXO754mXRzbwdtPfTewaFd0NKAOSqrAhfBj16e3ZkW4TQ7mTtcVlf/5bQk2LXSWxq4u6cdtIN20CKgIx6n2BBpuhiV/c6942RuBXSc8LdzNGTo7nQWht9RnP8TIh1mPuZkXivn3j8CDABNoKs4Ai596AAAAABJRU5ErkJggg==') 0 -2px no-repeat;
font-size: 12px;
text-decoration: none;
color: #666666;
}}
.link-go-back:hover {{
background-position: 0 -26px;
color: #333333;
}}
#pau-openreq-action {{
cursor: pointer;
}}
.buttons .btn-styled {{
float: left;
}}
.btn-styled-red {{
padding: 12px 25px;
margin-left: 10px;
}}
.btn-styled-red, .btn-styled-red:hover {{
color: #fff;
text-decoration: none;
}}
.btn-styled {{
position: relative;
display: inline-block;
vertical-align: middle;
font-size: 16px;
cursor: pointer;
text-align: center;
}}
.btn-styled .btn-styled-m {{
position: absolute;
top: 0;
left: 5px;
right: 5px;
bottom: 0;
z-index: 0;
}}
.buttons {{
width: 700px;
}}
.buttons .btn-styled {{
float: left;
}}
.btn-styled.btn-styled-red .btn-styled-l {{
background-position: 0 0;
}}
.btn-styled.btn-styled-red .btn-styled-m {{
background-position: 0 -44px !important;
background-repeat: repeat-x !important;
}}
.btn-styled .btn-styled-m {{
position: absolute;
top: 0;
left: 5px;
right: 5px;
bottom: 0;
z-index: 0;
}}
.btn-styled.btn-styled-red .btn-styled-l, .btn-styled.btn-styled-red .btn-styled-m, .btn-styled.btn-styled-red .btn-styled-r {{
background: url('data:image/png;base64,iVBORw0KGgoAAAANSUhEUgAAAAUAAAGMCAYAAAASp2hBAAAAGXRFWHRTb2Z0d2FyZQBBZG9iZSBJbWFnZVJlYWR5ccllPAAAAyJpVFh0WE1MOmNvbS5hZG9iZS54bXAAAAAAADw/eHBhY2tldCBiZWdpbj0i77u/IiBpZD0iVzVNME1wQ2VoaUh6cmVTek5UY3prYzlkIj8+IDx4OnhtcG1ldGEgeG1sbnM6eD0iYWRvYmU6bnM6bWV0YS8iIHg6eG1wdGs9IkFkb2JlIFhNUCBDb3JlIDUuMy1jMDExIDY2LjE0NTY2MSwgMjAxMi8wMi8wNi0xNDo1NjoyNyAgICAgICAgIj4gPHJkZjpSREYgeG1sbnM6cmRmPSJodHRwOi8vd3d3LnczLm9yZy8xOTk5LzAyLzIyLXJkZi1zeW50YXgtbnMjIj4gPHJkZjpEZXNjcmlwdGlvbiByZGY6YWJvdXQ9IiIgeG1sbnM6eG1wPSJodHRwOi8vbnMuYWRvYmUuY29tL3hhcC8xLjAvIiB4bWxuczp4bXBNTT0iaHR0cDovL25zLmFkb2JlLmNvbS94YXAvMS4wL21tLyIgeG1sbnM6c3RSZWY9Imh0dHA6Ly9ucy5hZG9iZS5jb20veGFwLzEuMC9zVHlwZS9SZXNvdXJjZVJlZiMiIHhtcDpDcmVhdG9yVG9vbD0iQWRvYmUgUGhvdG9zaG9wIENTNiAoV2luZG93cykiIHhtcE1NOkluc3RhbmNlSUQ9InhtcC5paWQ6RTNBMjlFRjZGQjY0MTFFMzg5RDFDM0ZCRDBGRDRBNDgiIHhtcE1NOkRvY3VtZW50SUQ9InhtcC5kaWQ6RTNBMjlFRjdGQjY0MTFFMzg5RDFDM0ZCRDBGRDRBNDgiPiA8eG1wTU06RGVyaXZlZEZyb20gc3RSZWY6aW5zdGFuY2VJRD0ieG1wLmlpZDpFM0EyOUVGNEZCNjQxMUUzODlEMUMzRkJEMEZENEE0OCIgc3RSZWY6ZG9jdW1lbnRJRD0ieG1wLmRpZDpFM0EyOUVGNUZCNjQxMUUzODlEMUMzRkJEMEZENEE0OCIvPiA8L3JkZjpEZXNjcmlwdGlvbj4gPC9yZGY6UkRGPiA8L3g6eG1wbWV0YT4gPD94cGFja2V0IGVuZD0iciI/PoyV7RwAAAO9SURBVHja7FjPaxNBGJ2Z3U3SNCVVRKEXEYWCVitSz6VnoXqQXnrwIgheeuihf0IpFCoIQo+CF8GCCJ5LKZSUVqy/Di1KqS2lirU1pj+STfZzvp1du9l8kd0ujf2RwBDy9n3f7Ezy5r0sZ+rFP9y525rSjSFdiC4dgalbt9uaY/FJzlgaGQhqZxLxQcYgDU4ZgvE41zqZizigIThLMQ+KoAAPywUlCQiQEWDNyoEqp5nBe4a4T3L2aBOFWCaL1NMHCka8gvesWTnJtMGSZW3ZfZ2BoLVZNKfB2SxwmOarb2vDkp1zmRpenNrc2JQfZy80JFsSQjvLUVxyxJgS1ik5GrkrQxQZagolxFd6eoG8pYoV+b9JtUwg104wgWQCHLbyKsuM1jPEfQbe5OAThVgmi9STAKv8loL2rFl5FRXTW8cizI7yu0mBpyvA5Z7ebNGyxnNFc+DqyxfzKHXpeazJEKJb+mYG/ROJAhg4Jy2klX8yrezblP7ZhW9lvzrZK4mHAPVLFnVt1rV5ZLRpMdiu0OaGaWbw2l9mCSCH/ok+qssPO+tmYeb52urI6PLSGwnmUYY35NjCajl+yVHAymY0UMfWuStY+33pwcPWlBEbMjRNZdr39+63NccbVKYFJ9Oea0wOcqlNVpZpBZFpucy04M+0DGqVFY8ds0q5RTAtOBlbFzjo7vsfyj8yrZmf3ku0CjTHVpaHTQtyLtnOtJM/vstMC7MXG1MtCS1Upv3d1w8BHSH4SRvYeg7Ej44ds0q5RTAtOBlbF9hMDyAFhQhmBDNEps329WfNUmk8ZxYGzo8+UZlWtpSZVuuWvplB/7QzrXtEoG+if1ZmWuFkWq82uZtpiWWKujbr2jwy2rTAybTenhtmXmVal1iUmRb90860RbB21vP5mWdfF0cef17Yb6aduHK9NalpQzrnKtO+vnytLW0Yvue0ekxmWl6eaWOa6PTHA0PjPOUHBSq1IkhwCqwhUxCgiDhR0J6HspxiChFlQ2o2USBm9Ye3JLOEOsILzrAz7UahMO0HzbHFL8P4f5N70ilMrK3az2kvpdMtCV0Pk2nn2jsqM63/Hp2bp0BOLJMup8D/zRQEKCJOFLTnoSynmEJE2ZCaTRSYSWszeE96IlLvBDNEpn3b3pGVPjy+XSoNdH6aU5lWcN4UE6Jb+mYG/dM5jJXk0TfRP1Wm9Uwu/VNlWu8y5SngZNrK+xR1bda1eWS0uZdpPeDPvMq0wrVD9E30T5VpGeys7+7OPF2YH3n08V3ITPtHgAEAp4DxE7zXljsAAAAASUVORK5CYII=') no-repeat;
}}
.btn-styled.btn-styled-red .btn-styled-r {{
background-position: 0 -88px;
}}
.btn-styled .btn-styled-r {{
position: absolute;
top: 0;
right: 0;
bottom: 0;
width: 5px;
z-index: 0;
}}
.btn-styled-text {{
position: relative;
z-index: 2;
}}
.btn-styled.btn-styled-red:hover .btn-styled-m {{
background-position: 0 -176px !important;
}}
.btn-styled .btn-styled-l {{
position: absolute;
top: 0;
left: 0;
bottom: 0;
width: 5px;
z-index: 0;
}}
body {{ 
padding: 40px;
color: #000000;
font-size: 15px;
background: #FFFFFF;
}}
* {{
line-height: 1.2em;
margin: 0;
padding: 0;
border: 0;
outline: 0;
vertical-align: baseline;
}}
.buttons .print-link {{
float: right;
margin-top: 13px;
}}
.print-link {{
color: #333333;
font-size: 17px;
text-decoration: none;
padding: 0 0 0 27px;
background: url('data:image/png;base64,iVBORw0KGgoAAAANSUhEUgAAABgAAAAYCAYAAADgdz34AAAAGXRFWHRTb2Z0d2FyZQBBZG9iZSBJbWFnZVJlYWR5ccllPAAAA2lpVFh0WE1MOmNvbS5hZG9iZS54bXAAAAAAADw/eHBhY2tldCBiZWdpbj0i77u/IiBpZD0iVzVNME1wQ2VoaUh6cmVTek5UY3prYzlkIj8+IDx4OnhtcG1ldGEgeG1sbnM6eD0iYWRvYmU6bnM6bWV0YS8iIHg6eG1wdGs9IkFkb2JlIFhNUCBDb3JlIDUuNS1jMDE0IDc5LjE1MTQ4MSwgMjAxMy8wMy8xMy0xMjowOToxNSAgICAgICAgIj4gPHJkZjpSREYgeG1sbnM6cmRmPSJodHRwOi8vd3d3LnczLm9yZy8xOTk5LzAyLzIyLXJkZi1zeW50YXgtbnMjIj4gPHJkZjpEZXNjcmlwdGlvbiByZGY6YWJvdXQ9IiIgeG1sbnM6eG1wTU09Imh0dHA6Ly9ucy5hZG9iZS5jb20veGFwLzEuMC9tbS8iIHhtbG5zOnN0UmVmPSJodHRwOi8vbnMuYWRvYmUuY29tL3hhcC8xLjAvc1R5cGUvUmVzb3VyY2VSZWYjIiB4bWxuczp4bXA9Imh0dHA6Ly9ucy5hZG9iZS5jb20veGFwLzEuMC8iIHhtcE1NOk9yaWdpbmFsRG9jdW1lbnRJRD0ieG1wLmRpZDo4NDljNzRmZC0zMTQ3LWY3NDMtOWI2ZC0zOTYxMjk0NjdlOGQiIHhtcE1NOkRvY3VtZW50SUQ9InhtcC5kaWQ6QUE2RkU1MDgxQjkxMTFFMzk3NURFQkE5OTQ1QjMzMkIiIHhtcE1NOkluc3RhbmNlSUQ9InhtcC5paWQ6QUE2RkU1MDcxQjkxMTFFMzk3NURFQkE5OTQ1QjMzMkIiIHhtcDpDcmVhdG9yVG9vbD0iQWRvYmUgUGhvdG9zaG9wIENDIChXaW5kb3dzKSI+IDx4bXBNTTpEZXJpdmVkRnJvbSBzdFJlZjppbnN0YW5jZUlEPSJ4bXAuaWlkOkYwNkEyM0Y4MDVBQTExRTNBNTE1RUI2N0Y4QzMxQTkxIiBzdFJlZjpkb2N1bWVudElEPSJ4bXAuZGlkOkYwNkEyM0Y5MDVBQTExRTNBNTE1RUI2N0Y4QzMxQTkxIi8+IDwvcmRmOkRlc2NyaXB0aW9uPiA8L3JkZjpSREY+IDwveDp4bXBtZXRhPiA8P3hwYWNrZXQgZW5kPSJyIj8+v/c4tQAAAOZJREFUeNpi/P//PwMtARMDjcGoBQQBCzZBExMTGPMDEPMTMOMjEAucOXMGqyQjeipCMpwkC2AcdItYCGgWoEUceALxMyD+TyJ+BtVL0IK5QCxJhmMloXoJWiBJQYhIEpWKYMDDw2Pbjh07ThNQYwpU40VSMoWBlpYW7xcvXmy9cOECVgMMDAxADvCGxgHpFoAAkuE9aFIluCwmyQJkA7EJgtI9Wt4haMFzHBHdQ4SFL4ixIAWa3CSI8QESeArEacRYsI0MHzASHUToZQkopUAjE8MH+vr627DpwVvYjVY4w88CgAADAKl4U+byJaCHAAAAAElFTkSuQmCC') left center no-repeat;
display: block;
cursor: pointer;
}}
.print-link:hover {{
color: #666666;
background: url('data:image/png;base64,iVBORw0KGgoAAAANSUhEUgAAABgAAAAYCAYAAADgdz34AAAAGXRFWHRTb2Z0d2FyZQBBZG9iZSBJbWFnZVJlYWR5ccllPAAAA2lpVFh0WE1MOmNvbS5hZG9iZS54bXAAAAAAADw/eHBhY2tldCBiZWdpbj0i77u/IiBpZD0iVzVNME1wQ2VoaUh6cmVTek5UY3prYzlkIj8+IDx4OnhtcG1ldGEgeG1sbnM6eD0iYWRvYmU6bnM6bWV0YS8iIHg6eG1wdGs9IkFkb2JlIFhNUCBDb3JlIDUuNS1jMDE0IDc5LjE1MTQ4MSwgMjAxMy8wMy8xMy0xMjowOToxNSAgICAgICAgIj4gPHJkZjpSREYgeG1sbnM6cmRmPSJodHRwOi8vd3d3LnczLm9yZy8xOTk5LzAyLzIyLXJkZi1zeW50YXgtbnMjIj4gPHJkZjpEZXNjcmlwdGlvbiByZGY6YWJvdXQ9IiIgeG1sbnM6eG1wTU09Imh0dHA6Ly9ucy5hZG9iZS5jb20veGFwLzEuMC9tbS8iIHhtbG5zOnN0UmVmPSJodHRwOi8vbnMuYWRvYmUuY29tL3hhcC8xLjAvc1R5cGUvUmVzb3VyY2VSZWYjIiB4bWxuczp4bXA9Imh0dHA6Ly9ucy5hZG9iZS5jb20veGFwLzEuMC8iIHhtcE1NOk9yaWdpbmFsRG9jdW1lbnRJRD0ieG1wLmRpZDo4NDljNzRmZC0zMTQ3LWY3NDMtOWI2ZC0zOTYxMjk0NjdlOGQiIHhtcE1NOkRvY3VtZW50SUQ9InhtcC5kaWQ6QUE2RkU1MDgxQjkxMTFFMzk3NURFQkE5OTQ1QjMzMkIiIHhtcE1NOkluc3RhbmNlSUQ9InhtcC5paWQ6QUE2RkU1MDcxQjkxMTFFMzk3NURFQkE5OTQ1QjMzMkIiIHhtcDpDcmVhdG9yVG9vbD0iQWRvYmUgUGhvdG9zaG9wIENDIChXaW5kb3dzKSI+IDx4bXBNTTpEZXJpdmVkRnJvbSBzdFJlZjppbnN0YW5jZUlEPSJ4bXAuaWlkOkYwNkEyM0Y4MDVBQTExRTNBNTE1RUI2N0Y4QzMxQTkxIiBzdFJlZjpkb2N1bWVudElEPSJ4bXAuZGlkOkYwNkEyM0Y5MDVBQTExRTNBNTE1RUI2N0Y4QzMxQTkxIi8+IDwvcmRmOkRlc2NyaXB0aW9uPiA8L3JkZjpSREY+IDwveDp4bXBtZXRhPiA8P3hwYWNrZXQgZW5kPSJyIj8+v/c4tQAAAOZJREFUeNpi/P//PwMtARMDjcGoBQQBCzZBExMTGPMDEPMTMOMjEAucOXMGqyQjeipCMpwkC2AcdItYCGgWoEUceALxMyD+TyJ+BtVL0IK5QCxJhmMloXoJWiBJQYhIEpWKYMDDw2Pbjh07ThNQYwpU40VSMoWBlpYW7xcvXmy9cOECVgMMDAxADvCGxgHpFoAAkuE9aFIluCwmyQJkA7EJgtI9Wt4haMFzHBHdQ4SFL4ixIAWa3CSI8QESeArEacRYsI0MHzASHUToZQkopUAjE8MH+vr627DpwVvYjVY4w88CgAADAKl4U+byJaCHAAAAAElFTkSuQmCC') left center no-repeat;
}}
.not-print {{
height: 55px;
display: none;
}}
@media print {{
.not-print {{
display: none;
}}
}}
</style>
</head>
<body>
<div id='not-print' class='not-print'>
<a href='/user/personal/' id='pau-request-close' class='link-go-back'>Назад</a>
<div class='buttons'>
<a id='pau-save-document' class='btn-styled btn-styled-red' href=""#"">
<span class=""btn-styled-l""></span>
<span class=""btn-styled-m""></span>
<span class=""btn-styled-r""></span>
<span class=""btn-styled-text"">Сохранить как</span>
</a><a class='btn-styled btn-styled-red' href='{APIStorageLinks.GetLinkToSendByEmail(code, type)}'>
<span class='btn-styled-l'></span>
<span class='btn-styled-m'></span>
<span class='btn-styled-r'></span>
<span class='btn-styled-text'>Отправить по электронной почте</span>
</a>
<a onclick='window.print();' class='print-link'>Печать документа</a>
<div class='clear'>
</div>
</div>
</div>
<div id='pau-openreq-wrapper'>
 {content}
</div>
</body>
</html>
";
        }

        /// <summary>
        /// Подготовить содержимое результата запроса для записи в файл [2017.03]
        /// </summary>
        /// <param name="html">Полученный ответ с сервера (html)</param>
        public static string PrepareHtml(string html)
        {
            // Builds the same head and styles as the private overload, but the body has only the
            // wrapper div with the given HTML. It has no back link, save button, e-mail link or
            // print link, and needs no request code or type. Any change to the shared style block
            // has to be repeated in both methods.
            return
                $@"<html>
<head>
<meta http-equiv='Content-Type' content='text/html; charset=utf-8'>
<meta http-equiv='X-UA-Compatible' content='IE=8' />
<style>
html, body, div, span, applet, object, iframe, h2, h2, h3, h4, h5, h6, p, blockquote, pre, a, abbr, acronym, address, big, cite, code, del, dfn, em, font, img, ins, kbd, q, s, samp, small, strike, strong, sub, sup, tt, var, dl, dt, dd, ol, ul, li, fieldset, form, label, legend, table, caption, tbody, tfoot, thead, tr, th, td {{
margin: 0;
padding: 0;
border: 0;
outline: 0;
vertical-align: baseline;
line-height: 1.2em;
font-family: Segoe UI; 
}}
.link-go-back {{
position: absolute;
top: 0;
left: 90px;
display: block;
height: 18px;
width: 44px;
padding: 4px 0 0 17px;
line-height: 11px;
background: url('data:image/png;base64,iVBORw0KGgoAAAANSUhEUgAAAD0AAAAwCAYAAACi/HI3AAAAGXRFWHRTb2Z0d2FyZQBBZG9iZSBJbWFnZVJlYWR5ccllPAAAAyJpVFh0WE1MOmNvbS5hZG9iZS54bXAAAAAAADw/eHBhY2tldCBiZWdpbj0i77u/IiBpZD0iVzVNME1wQ2VoaUh6cmVTek5UY3prYzlkIj8+IDx4OnhtcG1ldGEgeG1sbnM6eD0iYWRvYmU6bnM6bWV0YS8iIHg6eG1wdGs9IkFkb2JlIFhNUCBDb3JlIDUuMy1jMDExIDY2LjE0NTY2MSwgMjAxMi8wMi8wNi0xNDo1NjoyNyAgICAgICAgIj4gPHJkZjpSREYgeG1sbnM6cmRmPSJodHRwOi8vd3d3LnczLm9yZy8xOTk5LzAyLzIyLXJkZi1zeW50YXgtbnMjIj4gPHJkZjpEZXNjcmlwdGlvbiByZGY6YWJvdXQ9IiIgeG1sbnM6eG1wPSJodHRwOi8vbnMuYWRvYmUuY29tL3hhcC8xLjAvIiB4bWxuczp4bXBNTT0iaHR0cDovL25zLmFkb2JlLmNvbS94YXAvMS4wL21tLyIgeG1sbnM6c3RSZWY9Imh0dHA6Ly9ucy5hZG9iZS5jb20veGFwLzEuMC9zVHlwZS9SZXNvdXJjZVJlZiMiIHhtcDpDcmVhdG9yVG9vbD0iQWRvYmUgUGhvdG9zaG9wIENTNiAoV2luZG93cykiIHhtcE1NOkluc3RhbmNlSUQ9InhtcC5paWQ6RkU3NDg3RTVGQjZCMTFFMzhFNzFDQjcwMEVGRTQwRDEiIHhtcE1NOkRvY3VtZW50SUQ9InhtcC5kaWQ6RkU3NDg3RTZGQjZCMTFFMzhFNzFDQjcwMEVGRTQwRDEiPiA8eG1wTU06RGVyaXZlZEZyb20gc3RSZWY6aW5zdGFuY2VJRD0ieG1wLmlpZDpGRTc0ODdFM0ZCNkIxMUUzOEU3MUNCNzAwRUZFNDBEMSIgc3RSZWY6ZG9jdW1lbnRJRD0ieG1wLmRpZDpGRTc0ODdFNEZCNkIxMUUzOEU3MUNCNzAwRUZFNDBEMSIvPiA8L3JkZjpEZXNjcmlwdGlvbj4gPC9yZGY6UkRGPiA8L3g6eG1wbWV0YT4gPD94cGFja2V0IGVuZD0iciI/PhlzvYQAAAHZSURBVHja7Jo9TsNAEIVnrXTxJhbhCkCTA4QCKPg5B6JJFVFDJIQoQkubgtyACwQoUAqgThrEFRJkbKe1eRPWUgpLJHSe3ZGeNiu5+fJmZ8cjqyzLaDKZbBHRLXQE1UlefENP0EWz2fxU4/F4G5t36AYamAdKE4D48xmYykaeQVdQi6Ef8GME3ZXRwlWgl+DPsex7JqUHZEfcQycMXYMiG4iRFQkW3yMLw0HbEpVVKmO73c76/b4qqIYynWZgq5xeBi6C73Q6yp1pCU7zOc4dtupMF8GWPbj3ZidLC7ZO722yM3PNiYN20A5aBHRk3qnFByq3jyVhaB6YnVpiMs/JhtyRdaFXc1fz2CgW6LA2wNfQrjIj4B1setAxpAU6zEY+QpdoZj7yQpaaNROa1tkyJ7eh7PJbYyMIarpKnievoKdpSlE8p9lXGGLb4jPd22wEQb2mSWqwkUFdk1IUTGdhbzH31n7VitKtfb6xzNxbYkoXO754mXRzbwdtPfTewaFd0NKAOSqrAhfBj16e3ZkW4TQ7mTtcVlf/5bQk2LXSWxq4u6cdtIN20CKgIx6n2BBpuhiV/c6942RuBXSc8LdzNGTo7nQWht9RnP8TIh1mPuZkXivn3j8CDABNoKs4Ai596AAAAABJRU5ErkJggg==') 0 -2px no-repeat;
font-size: 12px;
text-decoration: none;
color: #666666;
}}
.link-go-back:hover {{
background-position: 0 -26px;
color: #333333;
}}
#pau-openreq-action {{
cursor: pointer;
}}
.buttons .btn-styled {{
float: left;
}}
.btn-styled-red {{
padding: 12px 25px;
margin-left: 10px;
}}
.btn-styled-red, .btn-styled-red:hover {{
color: #fff;
text-decoration: none;
}}
.btn-styled {{
position: relative;
display: inline-block;
vertical-align: middle;
font-size: 16px;
cursor: pointer;
text-align: center;
}}
.btn-styled .btn-styled-m {{
position: absolute;
top: 0;
left: 5px;
right: 5px;
bottom: 0;
z-index: 0;
}}
.buttons {{
width: 700px;
}}
.buttons .btn-styled {{
float: left;
}}
.btn-styled.btn-styled-red .btn-styled-l {{
background-position: 0 0;
}}
.btn-styled.btn-styled-red .btn-styled-m {{
background-position: 0 -44px !important;
background-repeat: repeat-x !important;
}}
.btn-styled .btn-styled-m {{
position: absolute;
top: 0;
left: 5px;
right: 5px;
bottom: 0;
z-index: 0;
}}
.btn-styled.btn-styled-red .btn-styled-l, .btn-styled.btn-styled-red .btn-styled-m, .btn-styled.btn-styled-red .btn-styled-r {{
background: url('data:image/png;base64,iVBORw0KGgoAAAANSUhEUgAAAAUAAAGMCAYAAAASp2hBAAAAGXRFWHRTb2Z0d2FyZQBBZG9iZSBJbWFnZVJlYWR5ccllPAAAAyJpVFh0WE1MOmNvbS5hZG9iZS54bXAAAAAAADw/eHBhY2tldCBiZWdpbj0i77u/IiBpZD0iVzVNME1wQ2VoaUh6cmVTek5UY3prYzlkIj8+IDx4OnhtcG1ldGEgeG1sbnM6eD0iYWRvYmU6bnM6bWV0YS8iIHg6eG1wdGs9IkFkb2JlIFhNUCBDb3JlIDUuMy1jMDExIDY2LjE0NTY2MSwgMjAxMi8wMi8wNi0xNDo1NjoyNyAgICAgICAgIj4gPHJkZjpSREYgeG1sbnM6cmRmPSJodHRwOi8vd3d3LnczLm9yZy8xOTk5LzAyLzIyLXJkZi1zeW50YXgtbnMjIj4gPHJkZjpEZXNjcmlwdGlvbiByZGY6YWJvdXQ9IiIgeG1sbnM6eG1wPSJodHRwOi8vbnMuYWRvYmUuY29tL3hhcC8xLjAvIiB4bWxuczp4bXBNTT0iaHR0cDovL25zLmFkb2JlLmNvbS94YXAvMS4wL21tLyIgeG1sbnM6c3RSZWY9Imh0dHA6Ly9ucy5hZG9iZS5jb20veGFwLzEuMC9zVHlwZS9SZXNvdXJjZVJlZiMiIHhtcDpDcmVhdG9yVG9vbD0iQWRvYmUgUGhvdG9zaG9wIENTNiAoV2luZG93cykiIHhtcE1NOkluc3RhbmNlSUQ9InhtcC5paWQ6RTNBMjlFRjZGQjY0MTFFMzg5RDFDM0ZCRDBGRDRBNDgiIHhtcE1NOkRvY3VtZW50SUQ9InhtcC5kaWQ6RTNBMjlFRjdGQjY0MTFFMzg5RDFDM0ZCRDBGRDRBNDgiPiA8eG1wTU06RGVyaXZlZEZyb20gc3RSZWY6aW5zdGFuY2VJRD0ieG1wLmlpZDpFM0EyOUVGNEZCNjQxMUUzODlEMUMzRkJEMEZENEE0OCIgc3RSZWY6ZG9jdW1lbnRJRD0ieG1wLmRpZDpFM0EyOUVGNUZCNjQxMUUzODlEMUMzRkJEMEZENEE0OCIvPiA8L3JkZjpEZXNjcmlwdGlvbj4gPC9yZGY6UkRGPiA8L3g6eG1wbWV0YT4gPD94cGFja2V0IGVuZD0iciI/PoyV7RwAAAO9SURBVHja7FjPaxNBGJ2Z3U3SNCVVRKEXEYWCVitSz6VnoXqQXnrwIgheeuihf0IpFCoIQo+CF8GCCJ5LKZSUVqy/Di1KqS2lirU1pj+STfZzvp1du9l8kd0ujf2RwBDy9n3f7Ezy5r0sZ+rFP9y525rSjSFdiC4dgalbt9uaY/FJzlgaGQhqZxLxQcYgDU4ZgvE41zqZizigIThLMQ+KoAAPywUlCQiQEWDNyoEqp5nBe4a4T3L2aBOFWCaL1NMHCka8gvesWTnJtMGSZW3ZfZ2BoLVZNKfB2SxwmOarb2vDkp1zmRpenNrc2JQfZy80JFsSQjvLUVxyxJgS1ik5GrkrQxQZagolxFd6eoG8pYoV+b9JtUwg104wgWQCHLbyKsuM1jPEfQbe5OAThVgmi9STAKv8loL2rFl5FRXTW8cizI7yu0mBpyvA5Z7ebNGyxnNFc+DqyxfzKHXpeazJEKJb+mYG/ROJAhg4Jy2klX8yrezblP7ZhW9lvzrZK4mHAPVLFnVt1rV5ZLRpMdiu0OaGaWbw2l9mCSCH/ok+qssPO+tmYeb52urI6PLSGwnmUYY35NjCajl+yVHAymY0UMfWuStY+33pwcPWlBEbMjRNZdr39+63NccbVKYFJ9Oea0wOcqlNVpZpBZFpucy04M+0DGqVFY8ds0q5RTAtOBlbFzjo7vsfyj8yrZmf3ku0CjTHVpaHTQtyLtnOtJM/vstMC7MXG1MtCS1Upv3d1w8BHSH4SRvYeg7Ej44ds0q5RTAtOBlbF9hMDyAFhQhmBDNEps329WfNUmk8ZxYGzo8+UZlWtpSZVuuWvplB/7QzrXtEoG+if1ZmWuFkWq82uZtpiWWKujbr2jwy2rTAybTenhtmXmVal1iUmRb90860RbB21vP5mWdfF0cef17Yb6aduHK9NalpQzrnKtO+vnytLW0Yvue0ekxmWl6eaWOa6PTHA0PjPOUHBSq1IkhwCqwhUxCgiDhR0J6HspxiChFlQ2o2USBm9Ye3JLOEOsILzrAz7UahMO0HzbHFL8P4f5N70ilMrK3az2kvpdMtCV0Pk2nn2jsqM63/Hp2bp0BOLJMup8D/zRQEKCJOFLTnoSynmEJE2ZCaTRSYSWszeE96IlLvBDNEpn3b3pGVPjy+XSoNdH6aU5lWcN4UE6Jb+mYG/dM5jJXk0TfRP1Wm9Uwu/VNlWu8y5SngZNrK+xR1bda1eWS0uZdpPeDPvMq0wrVD9E30T5VpGeys7+7OPF2YH3n08V3ITPtHgAEAp4DxE7zXljsAAAAASUVORK5CYII=') no-repeat;
}}
.btn-styled.btn-styled-red .btn-styled-r {{
background-position: 0 -88px;
}}
.btn-styled .btn-styled-r {{
position: absolute;
top: 0;
right: 0;
bottom: 0;
width: 5px;
z-index: 0;
}}
.btn-styled-text {{
position: relative;
z-index: 2;
}}
.btn-styled.btn-styled-red:hover .btn-styled-m {{
background-position: 0 -176px !important;
}}
.btn-styled .btn-styled-l {{
position: absolute;
top: 0;
left: 0;
bottom: 0;
width: 5px;
z-index: 0;
}}
body {{ 
padding: 40px;
color: #000000;
font-size: 15px;
background: #FFFFFF;
}}
* {{
line-height: 1.2em;
margin: 0;
padding: 0;
border: 0;
outline: 0;
vertical-align: baseline;
}}
.buttons .print-link {{
float: right;
margin-top: 13px;
}}
.print-link {{
color: #333333;
font-size: 17px;
text-decoration: none;
padding: 0 0 0 27px;
background: url('data:image/png;base64,iVBORw0KGgoAAAANSUhEUgAAABgAAAAYCAYAAADgdz34AAAAGXRFWHRTb2Z0d2FyZQBBZG9iZSBJbWFnZVJlYWR5ccllPAAAA2lpVFh0WE1MOmNvbS5hZG9iZS54bXAAAAAAADw/eHBhY2tldCBiZWdpbj0i77u/IiBpZD0iVzVNME1wQ2VoaUh6cmVTek5UY3prYzlkIj8+IDx4OnhtcG1ldGEgeG1sbnM6eD0iYWRvYmU6bnM6bWV0YS8iIHg6eG1wdGs9IkFkb2JlIFhNUCBDb3JlIDUuNS1jMDE0IDc5LjE1MTQ4MSwgMjAxMy8wMy8xMy0xMjowOToxNSAgICAgICAgIj4gPHJkZjpSREYgeG1sbnM6cmRmPSJodHRwOi8vd3d3LnczLm9yZy8xOTk5LzAyLzIyLXJkZi1zeW50YXgtbnMjIj4gPHJkZjpEZXNjcmlwdGlvbiByZGY6YWJvdXQ9IiIgeG1sbnM6eG1wTU09Imh0dHA6Ly9ucy5hZG9iZS5jb20veGFwLzEuMC9tbS8iIHhtbG5zOnN0UmVmPSJodHRwOi8vbnMuYWRvYmUuY29tL3hhcC8xLjAvc1R5cGUvUmVzb3VyY2VSZWYjIiB4bWxuczp4bXA9Imh0dHA6Ly9ucy5hZG9iZS5jb20veGFwLzEuMC8iIHhtcE1NOk9yaWdpbmFsRG9jdW1lbnRJRD0ieG1wLmRpZDo4NDljNzRmZC0zMTQ3LWY3NDMtOWI2ZC0zOTYxMjk0NjdlOGQiIHhtcE1NOkRvY3VtZW50SUQ9InhtcC5kaWQ6QUE2RkU1MDgxQjkxMTFFMzk3NURFQkE5OTQ1QjMzMkIiIHhtcE1NOkluc3RhbmNlSUQ9InhtcC5paWQ6QUE2RkU1MDcxQjkxMTFFMzk3NURFQkE5OTQ1QjMzMkIiIHhtcDpDcmVhdG9yVG9vbD0iQWRvYmUgUGhvdG9zaG9wIENDIChXaW5kb3dzKSI+IDx4bXBNTTpEZXJpdmVkRnJvbSBzdFJlZjppbnN0YW5jZUlEPSJ4bXAuaWlkOkYwNkEyM0Y4MDVBQTExRTNBNTE1RUI2N0Y4QzMxQTkxIiBzdFJlZjpkb2N1bWVudElEPSJ4bXAuZGlkOkYwNkEyM0Y5MDVBQTExRTNBNTE1RUI2N0Y4QzMxQTkxIi8+IDwvcmRmOkRlc2NyaXB0aW9uPiA8L3JkZjpSREY+IDwveDp4bXBtZXRhPiA8P3hwYWNrZXQgZW5kPSJyIj8+v/c4tQAAAOZJREFUeNpi/P//PwMtARMDjcGoBQQBCzZBExMTGPMDEPMTMOMjEAucOXMGqyQjeipCMpwkC2AcdItYCGgWoEUceALxMyD+TyJ+BtVL0IK5QCxJhmMloXoJWiBJQYhIEpWKYMDDw2Pbjh07ThNQYwpU40VSMoWBlpYW7xcvXmy9cOECVgMMDAxADvCGxgHpFoAAkuE9aFIluCwmyQJkA7EJgtI9Wt4haMFzHBHdQ4SFL4ixIAWa3CSI8QESeArEacRYsI0MHzASHUToZQkopUAjE8MH+vr627DpwVvYjVY4w88CgAADAKl4U+byJaCHAAAAAElFTkSuQmCC') left center no-repeat;
display: block;
cursor: pointer;
}}
.print-link:hover {{
color: #666666;
background: url('data:image/png;base64,iVBORw0KGgoAAAANSUhEUgAAABgAAAAYCAYAAADgdz34AAAAGXRFWHRTb2Z0d2FyZQBBZG9iZSBJbWFnZVJlYWR5ccllPAAAA2lpVFh0WE1MOmNvbS5hZG9iZS54bXAAAAAAADw/eHBhY2tldCBiZWdpbj0i77u/IiBpZD0iVzVNME1wQ2VoaUh6cmVTek5UY3prYzlkIj8+IDx4OnhtcG1ldGEgeG1sbnM6eD0iYWRvYmU6bnM6bWV0YS8iIHg6eG1wdGs9IkFkb2JlIFhNUCBDb3JlIDUuNS1jMDE0IDc5LjE1MTQ4MSwgMjAxMy8wMy8xMy0xMjowOToxNSAgICAgICAgIj4gPHJkZjpSREYgeG1sbnM6cmRmPSJodHRwOi8vd3d3LnczLm9yZy8xOTk5LzAyLzIyLXJkZi1zeW50YXgtbnMjIj4gPHJkZjpEZXNjcmlwdGlvbiByZGY6YWJvdXQ9IiIgeG1sbnM6eG1wTU09Imh0dHA6Ly9ucy5hZG9iZS5jb20veGFwLzEuMC9tbS8iIHhtbG5zOnN0UmVmPSJodHRwOi8vbnMuYWRvYmUuY29tL3hhcC8xLjAvc1R5cGUvUmVzb3VyY2VSZWYjIiB4bWxuczp4bXA9Imh0dHA6Ly9ucy5hZG9iZS5jb20veGFwLzEuMC8iIHhtcE1NOk9yaWdpbmFsRG9jdW1lbnRJRD0ieG1wLmRpZDo4NDljNzRmZC0zMTQ3LWY3NDMtOWI2ZC0zOTYxMjk0NjdlOGQiIHhtcE1NOkRvY3VtZW50SUQ9InhtcC5kaWQ6QUE2RkU1MDgxQjkxMTFFMzk3NURFQkE5OTQ1QjMzMkIiIHhtcE1NOkluc3RhbmNlSUQ9InhtcC5paWQ6QUE2RkU1MDcxQjkxMTFFMzk3NURFQkE5OTQ1QjMzMkIiIHhtcDpDcmVhdG9yVG9vbD0iQWRvYmUgUGhvdG9zaG9wIENDIChXaW5kb3dzKSI+IDx4bXBNTTpEZXJpdmVkRnJvbSBzdFJlZjppbnN0YW5jZUlEPSJ4bXAuaWlkOkYwNkEyM0Y4MDVBQTExRTNBNTE1RUI2N0Y4QzMxQTkxIiBzdFJlZjpkb2N1bWVudElEPSJ4bXAuZGlkOkYwNkEyM0Y5MDVBQTExRTNBNTE1RUI2N0Y4QzMxQTkxIi8+IDwvcmRmOkRlc2NyaXB0aW9uPiA8L3JkZjpSREY+IDwveDp4bXBtZXRhPiA8P3hwYWNrZXQgZW5kPSJyIj8+v/c4tQAAAOZJREFUeNpi/P//PwMtARMDjcGoBQQBCzZBExMTGPMDEPMTMOMjEAucOXMGqyQjeipCMpwkC2AcdItYCGgWoEUceALxMyD+TyJ+BtVL0IK5QCxJhmMloXoJWiBJQYhIEpWKYMDDw2Pbjh07ThNQYwpU40VSMoWBlpYW7xcvXmy9cOECVgMMDAxADvCGxgHpFoAAkuE9aFIluCwmyQJkA7EJgtI9Wt4haMFzHBHdQ4SFL4ixIAWa3CSI8QESeArEacRYsI0MHzASHUToZQkopUAjE8MH+vr627DpwVvYjVY4w88CgAADAKl4U+byJaCHAAAAAElFTkSuQmCC') left center no-repeat;
}}
.not-print {{
height: 55px;
display: none;
}}
@media print {{
.not-print {{
display: none;
}}
}}
</style>
</head>
<body>
<div id='pau-openreq-wrapper'>
 {html}
</div>
</body>
</html>
";
        }

        /// <summary>
        /// Открыть папку в проводнике
        /// </summary>
        /// <param name="email">Email</param>
        /// <param name="access">доступ</param>
        public static void OpenDocsFolder(string email, int access)
        {
            // GetCacheFolder creates the email and category folders first, so Explorer always
            // receives a folder that exists. The path is wrapped in quotes because the category
            // names contain spaces. Explorer is started as a separate process and this method does
            // not wait for it.
            System.Diagnostics.Process.Start("EXPLORER.EXE", string.Format("/e, \"{0}\"", GetCacheFolder(access, email)));
        }

        /// <summary>
        /// Получить корень кэша для заданных email и доступа
        /// </summary>
        /// <param name="access">Доступ</param>
        /// <param name="email">Email</param>
        public static string GetCacheFolder(int access, string email)
        {
            // Path.Combine throws on a null email. The email is used as a folder name without the
            // character replacement applied to file names, so it must already be a valid folder
            // name.
            var emailDir = Path.Combine(CacheFolder, email);
            // Creation happens at this level and again below. Most callers therefore leave the
            // email folder on disk even when the final path is the email folder itself.
            if (!Directory.Exists(emailDir))
                Directory.CreateDirectory(emailDir);

            // Stays empty for any access value other than 1, 2 or 3, so no category name is added
            // to the path.
            var accessPath = string.Empty;

            // Maps the access number to one of three fixed category folder names. No default
            // branch exists, so for example 0 or 4 falls through with the empty name above.
            switch (access)
            {
                // Access 1 selects the category folder for legal entities.
                case 1:
                    // The folder name appears in Explorer and in every cached file's path, so
                    // renaming it cuts off files saved under the old name.
                    accessPath = "Юридические лица";
                    break;
                // Access 2 selects the category folder for individual entrepreneurs.
                case 2:
                    // This name contains a space, which is why OpenDocsFolder quotes the path it
                    // passes to Explorer.
                    accessPath = "Индивидуальные предприниматели";
                    break;
                // Access 3 selects the category folder for private persons.
                case 3:
                    // Example: email "a@b", access 3 and root D:\data give
                    // D:\data\Аналитикс\a@b\Физические лица.
                    accessPath = "Физические лица";
                    break;
            }

            // With an empty category name, this combine adds nothing to the email folder. Files
            // saved with an unmapped access value then sit directly in the email folder, next to
            // the category subfolders.
            var cachePath = Path.Combine(emailDir,accessPath);
            // The same check-then-create pattern as above. CreateDirectory adds any missing
            // parents and is harmless if another caller has just created the folder.
            if (!Directory.Exists(cachePath))
                Directory.CreateDirectory(cachePath);

            // The returned folder exists on disk at this point. AddToCache resolves it with
            // GetFullPath and uses it as the boundary that every cached file path must stay
            // inside.
            return cachePath;
        }

    }
}
