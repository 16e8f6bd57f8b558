/*
 * Computes GOST 2012-256 hashes with gost.GOSTHashString_2012_256 for browser AJAX requests and
 * wraps each result or error in a BrowserAjaxResult. CalcHash hashes the content of every
 * attachment in a JSON array. TextHash hashes a single text and also reports its size in UTF-8
 * bytes.
 */
using jalrotra;
using valvinia.evrono.Interfaces.GOSTFunc;
using valvinia.evrono.Models;
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.Text;

namespace valvinia.evrono.Classes.Services
{
    public class Hash
    {
        public static BrowserAjaxResult CalcHash(object json_post_data, IGOSTService gost)
        {
            List<JSONAttachments> attachmentsValue = null;
            string json_data = json_post_data?.ToString();
            // Whitespace-only input is rejected here, before any JSON parsing. TextHash rejects
            // only null.
            if (string.IsNullOrWhiteSpace(json_data))
            {
                return Ajax.HandleError("Ошибка расчета хеша", null);
            }
            try
            {
                attachmentsValue = JsonConvert.DeserializeObject<List<JSONAttachments>>(json_data);
            }
            catch (Exception ex)
            {
                return Ajax.HandleError("Ошибка расчета хеша", ex);
            }

            List<JSONHash> hashes = new List<JSONHash>();
            int i = 0;
            try
            {
                // Hashes come back in attachment order, one per element. A body holding the JSON
                // literal null deserializes to a null list, so the loop throws and the catch below
                // reports it.
                foreach (var attachment in attachmentsValue)
                {
                    var hash = new JSONHash();
                    hash.контрольная_сумма_ГОСТ = gost.GOSTHashString_2012_256(attachment.content);
                    hashes.Add(hash);
                    i++;
                }
            }
            catch (Exception ex)
            {
                return Ajax.HandleError("Ошибка расчета хеша: " + ex.Message, null);
            }
            return Ajax.AnswerSerializeOk(hashes, false);
        }

        public static BrowserAjaxResult TextHash(object json_post_data, IGOSTService gost)
        {
            string text = json_post_data?.ToString();
            if (text == null)
            {
                return Ajax.HandleError("Ошибка расчета хеша", null);
            }
            // Every occurrence of id="0" is removed before hashing. The size below is taken from
            // the same stripped text, so the hash and размер describe identical bytes. An empty
            // string passes and is hashed as is.
            text = text.Replace("id=\"0\"", "");
            var hash = new JSONTextHash();
            try
            {
                hash.контрольная_сумма_ГОСТ = gost.GOSTHashString_2012_256(text);
            }
            catch (Exception ex)
            {
                return Ajax.HandleError("Ошибка расчета хеша: " + ex.Message, null);
            }
            var bytes = Encoding.UTF8.GetBytes(text);
            hash.размер = bytes.Length;
            return Ajax.AnswerSerializeOk(hash, false);
        }
    }
}
