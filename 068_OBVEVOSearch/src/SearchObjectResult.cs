/*
 * Represents one search hit (a title, a type string, an id and a score) and supplies an icon and
 * tooltip for it. The icon is resolved lazily on first read: the type string is converted to a
 * SearchResultGroup, looked up in a fixed table of image names and loaded through IconList. Any
 * failure is logged and gives null. Type and Id raise PropertyChanged when set.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Media;

namespace OBVEVO.Search
{
    public class SearchObjectResult : SearchResultBase
    {
        private string _Type;

        private string _Id;

        private ImageSource _Icon = null;

        /// <summary>
        /// Several groups share one image name; a group that is not in the table gets no icon.
        /// </summary>
        private static readonly Dictionary<SearchResultGroup, string> IconsByTypes = new Dictionary<SearchResultGroup, string>
        {
            { SearchResultGroup.Contact,    "s_contacts.png" },                            /*Контакт*/   
            { SearchResultGroup.CurrentEvent, "s_manager.png" },
            { SearchResultGroup.Document, "s_docs.png" },
            { SearchResultGroup.Function, "s_procedure.png" },
            { SearchResultGroup.Journal, 	"s_clerical.png" },
            { SearchResultGroup.Journal1, 	"s_clerical.png" },
            { SearchResultGroup.MatrixRent_21, 	"s_estate.png" },
            { SearchResultGroup.MatrixRent_27,	"s_docs.png" },
            { SearchResultGroup.Credit_22, 	"s_credit.png" },
            { SearchResultGroup.Credit_23, 	"s_current.png" },
            { SearchResultGroup.Credit_31, 	"s_analize.png" },
            { SearchResultGroup.Universal_ActivingHistory_Bill, 	"s_clerical.png" },
            { SearchResultGroup.Universal_ActivingHistory_Reglament, "s_clerical.png" },
            { SearchResultGroup.Universal_Accounting, 	"s_clerical.png" },
            { SearchResultGroup.Universal1_Billing,"s_income.png" },
            { SearchResultGroup.Universal1_ActivingHistory_Bill,"s_income.png" },
            { SearchResultGroup.Universal1_Accounting,	"s_income.png" },						
            { SearchResultGroup.Meeting,	"s_meeting.png" },									// Встреча
            { SearchResultGroup.Report,	"s_analytics.png" }									
        };

        public SearchObjectResult(string title, string type, string id, float score)
            : base(title, score)
        {
            Type = type;
            Id = id;
        }

        public string Type
        {
            get { return _Type; }
            set
            {
                _Type = value;
                OnPropertyChanged("Type");
            }
        }

        public Guid IdGuid
        {
            get
            {
                try
                {
                    // Id may be any string; a value that is not a GUID, or null, makes the
                    // constructor throw, and the catch turns that into Guid.Empty.
                    return new Guid(_Id);
                }
                catch
                {
                    return Guid.Empty;
                }
            }
        }

        public string Id
        {
            get { return _Id; }
            set
            {
                _Id = value;
                OnPropertyChanged("Id");
            }
        }

        /// <summary>
        /// This cache belongs to each instance, not to the class, so the same image is loaded again
        /// for every result object.
        /// </summary>
        private Dictionary<string, ImageSource> _cachedIcon = new Dictionary<string, ImageSource>();

        public ImageSource Icon
        {
            get
            {
                // A loaded icon is kept for good, so a later change of Type does not change it; a
                // null result is retried on the next read.
                if (_Icon == null)
                    _Icon = LoadIcon();

                return _Icon;
            }
        }

        protected ImageSource LoadIcon()
        {
            try
            {
                // A type string that cannot be converted throws here; the catch below logs it and
                // null is returned.
                var typeFile = SearchResultGroupConverter.StringToEnum(Type);

                if (IconsByTypes.ContainsKey(typeFile))
                {
                    string icon = IconsByTypes[typeFile];

                    if (!_cachedIcon.ContainsKey(icon))
                    {
                        var image = AMA.UIBase.IconList.GetBitmapImage(icon);

                        // When IconList returns null nothing is cached, so the indexer below
                        // throws KeyNotFoundException; the catch logs it and the method returns
                        // null.
                        if (image != null)
                            _cachedIcon.Add(icon, image);
                    }

                    return _cachedIcon[icon];
                }
            }
            catch (Exception ex)
            {
                _log.Error(ex);
            }

            return null;
        }

        public override void CreateToolTip()
        {
            // The tooltip is just the title, with no type or score.
            ToolTip = Title;
        }
    }
}
