/*
 * Builds a one-line Russian description of a building lot from a dynamic row. Personal-item rows
 * get the shared name text. Other rows start from the row's name and add the cadastral number and
 * area, plus purpose, address and right type unless a short description is asked for, all read
 * from the row's JSON attributes. The sale and pledge-creditor suffixes from the two helper
 * methods are appended at the end.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Web.Script.Serialization;

namespace valvinia.retp
{
    public partial class КМ_для_торгов
    {
        private static string получить_текст_данных_о_здании(dynamic itemListRow, bool isShortDesc = false)
        {
            // Personal rows skip the JSON attributes entirely and get no sale or pledge suffixes
            // here.
            if (itemListRow.is_personal)
            {
                return получить_текст_наименования(itemListRow);
            }

            var sb = new StringBuilder();
            if (!string.IsNullOrEmpty(itemListRow.name))
            {
                sb.Append(itemListRow.name);
            }
            else
            {
                // A row without a name yields an empty string, which also leaves out the sale and
                // pledge suffixes.
                return string.Empty;
            }

            if (itemListRow.json != null)
            {
                Dictionary<string, object> objDict;
                // The JSON may arrive as raw text to parse or as an already parsed dictionary; any
                // other runtime type fails the dynamic conversion below.
                if (itemListRow.json is string)
                {
                    objDict = sertializer.Deserialize<Dictionary<string, object>>(itemListRow.json);
                }
                else
                {
                    objDict = itemListRow.json;
                }

                if (objDict != null)
                {
                    // These placeholders are not strings, so an absent key, or a key holding null,
                    // fails the type checks below and adds nothing.
                    object sqObject = new Object();
                    object kadNumber = new Object();

                    if (objDict.ContainsKey("SquareObject"))
                    {
                        objDict.TryGetValue("SquareObject", out sqObject);
                    }

                    if (objDict.ContainsKey("KadastrNumber"))
                    {
                        objDict.TryGetValue("KadastrNumber", out kadNumber);
                    }

                    if ((kadNumber is string) && !string.IsNullOrEmpty(kadNumber.ToString()))
                        sb.AppendFormat(", кадастровый номер: {0}", kadNumber.ToString());

                    // Area is accepted as text or an integer: SquareObject 120 appends ", площадь:
                    // 120 кв.м.", while a value of another numeric type, such as a decimal, is
                    // skipped.
                    if (sqObject is string || sqObject is int)
                    {

                        if (!string.IsNullOrEmpty(sqObject.ToString()))
                            sb.AppendFormat(", площадь: {0} кв.м.", sqObject.ToString());
                    }

                    // Short descriptions stop after the cadastral number and area.
                    if (!isShortDesc)
                    {
                        object appointment = new Object();
                        object address = new Object();
                        object vidRight = new Object();

                        if (objDict.ContainsKey("Appointment"))
                        {
                            objDict.TryGetValue("Appointment", out appointment);
                        }

                        if (objDict.ContainsKey("Address"))
                        {
                            objDict.TryGetValue("Address", out address);
                        }

                        if (objDict.ContainsKey("VidRight"))
                        {
                            objDict.TryGetValue("VidRight", out vidRight);
                        }
                        if (appointment is string && !string.IsNullOrEmpty(appointment.ToString()))
                        {
                            sb.AppendFormat(", назначение: {0}", appointment.ToString());
                        }
                        if (address is string && !string.IsNullOrEmpty(address.ToString()))
                        {
                            sb.AppendFormat(", адрес: {0}", address);
                        }
                        if (vidRight is string && !string.IsNullOrEmpty(vidRight.ToString()))
                        {
                            sb.AppendFormat(", собственность: {0}", vidRight.ToString());
                        }
                    }
                }
            }

            // The suffixes follow the name even when no attribute was added.
            return sb.ToString() + продан_ли_объект(itemListRow) + оставлен_ли_за_залоговым_кредитором(itemListRow);
        }
    }
}
