/*
 * Builds the XML export of a bankruptcy procedure's estate for one procedure id. ExportXml calls
 * BuildEstateDocument, which gathers categories through BuildObjectCategories. That method walks
 * the item groups and then appends the debtor-debt and third-party-property categories from
 * BuildDebtCategory and BuildPropertyCategory. The finished model goes to SerializeToStream, which
 * writes indented UTF-8 XML and validates it against the KM schema type before the bytes are
 * returned. The only shared state is the static logger and the read-only deposit type table; each
 * call reads fresh data through the BO classes.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Web.Script.Serialization;
using System.Xml;
using System.Xml.Schema;
using System.Xml.Serialization;
using System.IO;
using GARTARO.Domain.DebtorDebt;
using log4net;
using Newtonsoft.Json;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using OBVEVO.DataExchange.DatamartExport;
using OBVEVO.DataExchange.DatamartExport.Xml;
using OBVEVO.DataExchange.Exceptions;
using OBVEVO.DataExchange.Xml;

namespace App.EstateExport
{
    internal class EstateXmlExporter
    {

        private static readonly ILog LOG = LogManager.GetLogger( typeof(CurrentClaimsInfoBuilder) );
        /// <summary>
        /// Indexed by an item's tag value through GetDepositObjectTypeName. Index 0 is an empty
        /// string, so a tag of 0 yields "" just like an out-of-range tag.
        /// </summary>
        private readonly string[] _depositObjectTypes = new[] { "", "Имущество являющееся предметом залога", "Социально значимые объекты", "Жилые дома", "Иные", "Движимое имущество" };

        /// <summary>
        /// Returns the whole serialized document as a byte array. MemoryStream.ToArray copies the
        /// full buffer whatever the stream position is.
        /// </summary>
        public byte[] ExportXml( Guid manProcId )
        {
            try
            {
                var current_claims_info = BuildEstateDocument( manProcId );
                var memoryStream = SerializeToStream( current_claims_info );
                return memoryStream.ToArray();
            }
            catch ( Exception ex )
            {
                // Schema and validation exceptions pass through unchanged. Everything else, such
                // as a missing procedure row or malformed JSON, is wrapped in a generic exception
                // that keeps the original as InnerException.
                if ( ex is XmlSchemaException ) throw;
                if ( ex is XmlValidationResultException ) throw;
                throw new Exception( string.Format( "Ошибка при формировании XML для конкурсной массы!" ), ex );
            }
        }

        public Оперативно_рабочая_информация_о_конкурсной_массе BuildEstateDocument( Guid manProcId )
        {
            var managerProcedureDS = ManagerProcedureBO.GetByManProcId( manProcId );
            // Indexing [0] throws when the procedure id matches no row. ExportXml then reports
            // that as a generic export error.
            var manproc = managerProcedureDS.ManagerProcedure[0];
            var p_name = manproc.p_name;
            var deptorId = manproc.deptor_id;

            var model = new Оперативно_рабочая_информация_о_конкурсной_массе()
            {
                Схема = "5",
                Информация_на_дату = XMLModelDateHelper.GetDateString( DateTime.Now ),
                Конкурсная_масса = BuildObjectCategories( manProcId ).ToArray()
            };
            return model;
        }

        public List<Категория> BuildObjectCategories( Guid manProcId )
        {
            // Keeps the final category order: item groups in the order ItemGroupBO returns them,
            // then debtor debts, then third-party property.
            var glistType = new List<Категория>();

            var itemGroupDS = ItemGroupBO.GetList( manProcId );
            var itemGroupRows = itemGroupDS.ItemGroup;

            foreach ( var groupRow in itemGroupRows )
            {
                // Groups flagged showall contribute nothing to the export, and their items are
                // never loaded.
                if ( groupRow.showall )
                    continue;

                var itemList = new List<Объект>();
                var itemListDS = ItemListBO.GetByGroup( manProcId, groupRow.group_id );
                var itemListRows = itemListDS.ItemList;
                foreach ( var listRow in itemListRows )
                {
                    // Excluded items are dropped here. A group whose items are all excluded
                    // produces no category, because of the Count check further down.
                    if ( listRow.item_exclude )
                        continue;
                    var item = new Объект
                    {
                        ID_Объекта = listRow.item_id,
                        Подгруппа = !listRow.IstagNull() ? GetDepositObjectTypeName( listRow.tag ) : null,

                        Номер = listRow.item_number,
                        Инвентарный_номер = !listRow.Isinventory_numberNull() ? listRow.inventory_number : null,
                        Наименование = !listRow.IsnameNull() ? listRow.name : null,
                        Год_выпуска = !listRow.Ismade_yearNull() ? listRow.made_year.ToString() : null,
                        Количество = new Количество
                        {
                            Единиц = !listRow.IsquantityNull()
                                ? Math.Round( listRow.quantity, 2 )
                                : Convert.ToDouble( (string) null ),
                            Мера = !listRow.IsvalutaNull() ? listRow.valuta : null
                        },
                        Стоимость = new Стоимость
                        {
                            Первоначальная = !listRow.Isprice_balanceNull()
                                ? Math.Round( listRow.price_balance, 2 )
                                : Convert.ToDouble( (string) null ),
                            Остаточная = !listRow.Isprice_permanentNull()
                                ? Math.Round( listRow.price_permanent, 2 )
                                : Convert.ToDouble( (string) null ),
                            Оценочная = !listRow.Isprice_estimationNull()
                                ? Math.Round( listRow.price_estimation, 2 )
                                : Convert.ToDouble( (string) null )
                        },
                        Списание = new Списание
                        {
                            Списано = listRow.is_write_off,
                            Дата_списания = !listRow.Iswrite_off_dateNull()
                                ? listRow.write_off_date.ToString( "dd.MM.yyyy" )
                                : null,
                            Основание = !listRow.Iswrite_off_reasonNull()
                                ? listRow.write_off_reason
                                : null
                        },
                        В_наличии = listRow.is_available,
                        На_балансе = listRow.at_balance,
                        Залог = new Залог { Объект_залога = listRow.item_deposit },
                        Продажа = new Продажа
                        {
                            Продан = listRow.item_sold,
                            Цена = !listRow.Isprice_soldNull()
                                ? Math.Round( listRow.price_sold, 2 )
                                : Convert.ToDouble( (string) null ),
                            Номер_договора = !listRow.Issold_contract_numberNull() ? listRow.sold_contract_number : null,
                            Дата_договора = !listRow.Isdate_soldNull() ? listRow.date_sold.ToString( "dd.MM.yyyy" ) : null
                        }
                    };

                    // For the cash and VAT groups, the single item_sum replaces all three prices
                    // set above. For example, an item_sum of 1500.456 gives 1500.46 for the
                    // original, residual and estimated values alike.
                    if ( groupRow.name == "Денежные средства" ||
                         groupRow.name == "НДС (Налог на добавленную стоимость)" )
                    {
                        var _sum = !listRow.Isitem_sumNull()
                            ? Math.Round( listRow.item_sum, 2 )
                            : Convert.ToDouble( (string) null );
                        item.Стоимость.Первоначальная = _sum;
                        item.Стоимость.Остаточная = _sum;
                        item.Стоимость.Оценочная = _sum;
                    }

                    // Creditor details are filled only for pledged items that have a claim id and
                    // whose claim lookup returns a row. Otherwise Залог carries just the pledge
                    // flag.
                    if ( listRow.item_deposit )
                    {
                        var depositClaim = new CreditorRegistryDS();
                        if ( !listRow.Isclaim_idNull() )
                        {
                            // GetById fills the passed CreditorRegistryDS rather than returning a
                            // new one, which is why the count is checked on depositClaim
                            // afterwards.
                            CreditorClaimBO.GetById( listRow.claim_id, depositClaim );
                            if ( depositClaim.CreditorClaim.Count > 0 )
                            {
                                var creditorClaim = depositClaim.CreditorClaim[0];
                                item.Залог.Кредитор = !creditorClaim.Is_nameNull() ? creditorClaim._name : null;
                                item.Залог.ID_Кредитора = creditorClaim._contact_id;
                            }
                        }
                    }

                    // Cash items get bank details resolved in two hops: the bank field is an
                    // account id, and the account's contact id gives the INN and BIK.
                    if ( groupRow.name == "Денежные средства" )
                    {
                        ContactDS.ContactRow bankContact = null;
                        DeptorAccountDS.DeptorAccountRow account = null;
                        if ( !listRow.IsbankNull() )
                        {
                            // FirstOrDefault together with the null checks that follow means a
                            // dangling account or contact id yields empty strings, not an
                            // exception.
                            account = DeptorAccountBO.GetById( listRow.bank ).DeptorAccount.FirstOrDefault();
                            var bankContacts = account != null ? ContactBO.GetById( account.account_contact_id ) : null;
                            bankContact = bankContacts != null && bankContacts.Contact.Count > 0 ? bankContacts.Contact[0] : null;
                        }

                        item.Дополнительная_информация_денежные_средства = new Информация_о_денежных_средствах
                        {
                            Тип = GetCashAccountTypeName( listRow.type6 ),
                            Банк = account != null ? account.bank_fullname : "",
                            Банк_ИНН = bankContact != null ? bankContact.inn : "",
                            Банк_БИК = bankContact != null ? bankContact.bank_bik : "",
                            Счет = account != null ? account.account : ""
                        };
                    }

                    // For every group except vehicles, the json column is deserialized into the
                    // real-estate extra-info type. Invalid JSON throws and aborts the whole export
                    // through ExportXml's wrapper.
                    if ( !listRow.IsjsonNull() && groupRow.name != "Транспортные средства" )
                    {
                        var serializer = new JavaScriptSerializer();
                        var extendprop = serializer.Deserialize<Дополнительная_информация_недвижимость>(listRow.json);
                        item.Дополнительная_информация_недвижимость = extendprop;
                    }

                    // For vehicles, the comment is both parsed into structured fields and kept
                    // verbatim as Доп_информация. ParseVehicleInfo may return null when no line
                    // parses.
                    if ( !listRow.IscommentNull() && groupRow.name == "Транспортные средства" )
                    {
                        item.Дополнительная_информация_транспорт = ParseVehicleInfo( listRow.comment );
                        item.Доп_информация = listRow.comment;
                    }

                    // This branch and the one above are exclusive on the group name, so every
                    // non-null comment is exported exactly once.
                    if ( !listRow.IscommentNull() && groupRow.name != "Транспортные средства" )
                        item.Доп_информация = listRow.comment;

                    itemList.Add( item );
                }

                // Empty groups are left out, so the XML never contains a category without objects.
                if ( itemList.Count > 0 )
                {
                    var group = new Категория
                    {
                        Группа = groupRow.name,
                        Объекты = itemList.ToArray()
                    };

                    glistType.Add( group );
                }
            }

            // Each of these builders returns null when it has no rows, and a null category is not
            // added.
            var debtors = BuildDebtCategory( manProcId );
            if ( debtors != null ) glistType.Add( debtors );

            var deptorprop = BuildPropertyCategory( manProcId );
            if ( deptorprop != null ) glistType.Add( deptorprop );

            return glistType;
        }

        /// <summary>
        /// Maps the cash account type code to its display name; unknown codes give an empty string.
        /// </summary>
        public String GetCashAccountTypeName( int itemTypeId )
        {
            switch ( itemTypeId )
            {
                case 0: return "Денежные средства в кассе";
                case 1: return "Денежные средства на расчетных счетах";
                case 2: return "Прочие денежные средства";
                default: return "";
            }
        }

        /// <summary>
        /// Bounds-checked lookup, so negative or too-large tags never index outside the array.
        /// </summary>
        private String GetDepositObjectTypeName( short depositId )
        {
            string typeName = "";
            if ( depositId >= 0 && depositId < _depositObjectTypes.Length )
            {
                typeName = _depositObjectTypes[depositId];
            }
            return typeName;
        }

        /// <summary>
        /// Expects one "key: value" pair per line, with lines separated only by CRLF. For example,
        /// "Цвет : белый" becomes the pair ("Цвет", "белый") after trimming spaces.
        /// </summary>
        public Информация_о_транспортном_средстве ParseVehicleInfo( string tag )
        {
            var separators = new [] {"\r\n"};
            var words = tag.Split( separators, StringSplitOptions.None );
            var dict = new Dictionary<string, string>();

            foreach ( var item in words )
            {
                // A line with no colon or with more than one colon gives a part count other than 2
                // and is ignored. A repeated key makes Dictionary.Add throw ArgumentException.
                var mWords = item.Split( new[] {':'}, StringSplitOptions.None );
                var chars1 = new[] {' '};
                for ( var j = 0; j < mWords.Length; j++ )
                {
                    // Only spaces are trimmed, so tabs or stray CR/LF characters stay part of the
                    // key and prevent it from matching the names below.
                    mWords[j] = mWords[j].Trim( chars1 );
                }

                if ( mWords.Length == 2 )
                    dict.Add( mWords[0], mWords[1] );
            }

            // Keys missing from the comment become empty strings. Null is returned only when no
            // line produced a pair.
            if ( dict.Count > 0 )
            {
                Информация_о_транспортном_средстве info = new Информация_о_транспортном_средстве
                {
                    Дата_учета = dict.ContainsKey( "Дата учета" ) ? dict["Дата учета"] : "",
                    Цвет = dict.ContainsKey( "Цвет" ) ? dict["Цвет"] : "",
                    Гамма = dict.ContainsKey( "Гамма" ) ? dict["Гамма"] : "",
                    Номер_двигателя = dict.ContainsKey( "Номер двигателя" ) ? dict["Номер двигателя"] : "",
                    Номер_кузова = dict.ContainsKey( "Номер кузова" ) ? dict["Номер кузова"] : "",
                    Номер_шасси = dict.ContainsKey( "Номер шасси" ) ? dict["Номер шасси"] : "",
                    Номер_ПТС = dict.ContainsKey( "Номер ПТС" ) ? dict["Номер ПТС"] : "",
                    Номер_свидетельства = dict.ContainsKey( "Номер свидетельства" ) ? dict["Номер свидетельства"] : "",
                    Мощность = dict.ContainsKey( "Мощность (л.с./кВт)" ) ? dict["Мощность (л.с./кВт)"] : "",
                    VIN = dict.ContainsKey( "VIN" ) ? dict["VIN"] : ""
                };
                return info;
            }
            else
            {
                return null;
            }
        }

        /// Метод возвращает список дебиторской задолжности должника для данной процедуры
        /// <param name="mProcID">ID процедуры банкротства</param>
        public Категория BuildDebtCategory( Guid mProcID )
        {
            var glistType = new List<Задолженность>();
            // The empty string is passed as the filter. Excluded debts are skipped in the loop
            // below.
            var itemListDS = DeptorDebtsBO.GetFiltered( mProcID, "" );
            var itemListRows = itemListDS.DeptorsDebt;
            foreach ( var listRow in itemListRows )
            {
                if ( listRow.item_exclude )
                    continue;
                var item = new Задолженность
                {
                    Идентификатор_Задолженности = listRow.ID,
                    Номер = listRow.DebtNumber,
                    Дебитор = new Дебитор
                    {
                        Наименование = !listRow.IsDebitorNameNull() ? listRow.DebitorName : null,
                        Адрес = !listRow.IsDebitorAddressNull() ? listRow.DebitorAddress : null,
                        ИНН = !listRow.IsinnNull() ? listRow.inn : null,
                        ОГРН = !listRow.Isdebitor_ogrnNull() ? listRow.debitor_ogrn : null
                    },
                    Сумма_задолженности = !listRow.IsSummNull() ? listRow.Summ : 0.00,
                    Сумма_задолженности_текущая = CalculateDebtRemainder( listRow ),
                    Дата_возникновения = !listRow.IsDebtDateNull() ? listRow.DebtDate.ToString( "dd.MM.yyyy" ) : null,
                    Основание = new Основание
                    {
                        Вид_документа = !listRow.Isdebt_document_reasonNull() ? listRow.debt_document_reason : null,
                        Номер_документа = !listRow.Isdebt_number_reasonNull() ? listRow.debt_number_reason : null,
                        Дата_документа = !listRow.Isdebt_date_reasonNull()
                            ? listRow.debt_date_reason.ToString( "dd.MM.yyyy" )
                            : null
                    },
                    Оценочная_стоимость = !listRow.IsDebtValueNull() ? listRow.DebtValue : 0.00,
                    Предъявлено = listRow.has_request,
                    Доп_информация = !listRow.IscommentNull() ? listRow.comment : null,
                    Погашено_дебитором = !listRow.Issum_repaid_debtorNull()
                        ? listRow.sum_repaid_debtor
                        : 0.00,
                    Взыскано_по_исполнительному_листу = !listRow.IsExactSummNull() ? listRow.ExactSumm : 0.00,
                    Списано = !listRow.Issum_debitedNull() ? listRow.sum_debited : 0.00
                };

                // debt_sale holds JSON deserialized with Newtonsoft. When the column is null,
                // every sale field below falls back to false, 0.00 or null.
                DebtSaleData debtSale = !listRow.Isdebt_saleNull()
                    ? JsonConvert.DeserializeObject<DebtSaleData>( listRow.debt_sale )
                    : null;
                item.Продажа = new Продажа_задолженности()
                {
                    Задолженность_продана = !listRow.Isdebt_saleNull() ? debtSale.IsSold : false,
                    Цена = !listRow.Isdebt_saleNull() ? Convert.ToDouble( debtSale.SoldSum ) : 0.00,
                    Номер_договора = !listRow.Isdebt_saleNull() ? debtSale.SoldDocNum : null,
                    Дата_договора = !listRow.Isdebt_saleNull() ? debtSale.SoldDate : null,
                };
                // A sold debt always reports a current remainder of 0, overriding
                // CalculateDebtRemainder.
                if ( item.Продажа.Задолженность_продана )
                {
                    item.Сумма_задолженности_текущая = 0.0;
                }

                glistType.Add( item );
            }

            // A procedure with no non-excluded debts yields no debt category at all.
            if ( glistType.Count == 0 ) return null;

            var group = new Категория
            {
                Группа = "Дебиторская задолженность",
                Дебиторская_задолженность = glistType.ToArray()
            };

            return group;
        }

        /// <summary>
        /// Current remainder equals the claimed sum minus the amounts repaid, exacted and written
        /// off, with each null read as 0. For example, 1000 - 200 - 100 - 50 = 650. The subtracted
        /// exacted amount comes from sum_exacted, while the exported Взыскано value uses ExactSumm.
        /// </summary>
        public double CalculateDebtRemainder( DeptorsDebtDS.DeptorsDebtRow listRow )
        {
            double retval = 0;

            var val = !listRow.IsSummNull() ? listRow.Summ : 0.0;
            // A null or zero claimed sum returns 0 straight away, so repayments are not subtracted
            // from nothing. When the other amounts exceed the sum, the result can be negative.
            if ( val == 0.00 )
                return retval;

            var repaid = !listRow.Issum_repaid_debtorNull() ? listRow.sum_repaid_debtor : 0.00;
            var exacted = !listRow.Issum_exactedNull() ? listRow.sum_exacted : 0.00;
            var debited = !listRow.Issum_debitedNull() ? listRow.sum_debited : 0.00;

            retval = val - repaid - exacted - debited;

            return retval;
        }

        public Категория BuildPropertyCategory( Guid mProcID )
        {
            var glistType = new List<Имущество>();
            // Every returned property row is exported; there is no exclude flag here. Null numbers
            // default to 0 and null texts to null.
            var itemListDS = DeptorsPropertyBO.GetFiltered( mProcID, "" );
            var itemListRows = itemListDS.DeptorsProperty;
            foreach ( var listRow in itemListRows )
            {
                var item = new Имущество
                {
                    Номер = !listRow.IsPropNumberNull() ? listRow.PropNumber : 0,
                    Наименование = !listRow.IsPropNameNull() ? listRow.PropName : null,
                    Стоимость = new Стоимость
                    {
                        Первоначальная = !listRow.IsPropPriceBalanceNull() ? listRow.PropPriceBalance : 0.00,
                        Остаточная = !listRow.IsPropPricePermanentNull() ? listRow.PropPricePermanent : 0.00,
                        Оценочная = !listRow.IsPropPriceEstimationNull() ? listRow.PropPriceEstimation : 0.00
                    },
                    Третье_лицо = !listRow.IsPropOwnerNull() ? listRow.PropOwner : null,
                    Доп_информация = !listRow.IsPropNoteNull() ? listRow.PropNote : null
                };

                glistType.Add( item );
            }

            // As with debts, no rows means no category.
            if ( glistType.Count == 0 ) return null;

            var group = new Категория
            {
                Группа = "Имущество должника, находящееся у третьих лиц",
                Имущество_у_третьих_лиц = glistType.ToArray()
            };

            return group;
        }

        /// <summary>
        /// Serializes with indentation, LF line endings, an XML declaration and UTF-8 without a
        /// byte order mark. It returns the stream rewound to the start.
        /// </summary>
        public static MemoryStream SerializeToStream( Оперативно_рабочая_информация_о_конкурсной_массе entity )
        {
            var settings = new XmlWriterSettings()
            {
                Indent = true,
                NewLineChars = "\n",
                OmitXmlDeclaration = false,
                Encoding = new System.Text.UTF8Encoding( false )
            };

            var kmSerializer = new XmlSerializer( entity.GetType() );
            var stream = new MemoryStream();

            // Disposing the writer flushes the buffered XML into the stream. XmlWriter.Create
            // leaves the MemoryStream open by default, so the stream can still be read afterwards.
            using ( var writer = XmlWriter.Create( stream, settings ) )
            {
                kmSerializer.Serialize( writer, entity );
            }

            // The validator reads from the current position, so the stream must be rewound after
            // writing. It is rewound again afterwards because validation consumes it.
            stream.Position = 0;
            ValidateXML( stream, entity );

            stream.Position = 0;

            return stream;
        }

        private static void ValidateXML( Stream stream, Оперативно_рабочая_информация_о_конкурсной_массе entity )
        {

            var validator = new OperatingInfoXmlValidator();
            try
            {
                // Validates against the KM document type. Failures surface as exceptions from the
                // validator, and ExportXml lets XmlValidationResultException pass through
                // unchanged.
                validator.Validate( stream, DatamartXmlTypes.KM );
            }
            catch ( XmlSchemaException ex )
            {
                // Schema problems are logged here and rethrown wrapped in a generic exception.
                LOG.Error( "Некорректная XSD схема", ex );
                throw new Exception( "Некорректная XSD схема", ex );
            }
        }
    }
}
