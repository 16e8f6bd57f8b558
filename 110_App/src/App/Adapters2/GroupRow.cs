/*
 * A RecordBase that sorts under SortField.Size and also carries a ZoomLevel, two strings and a
 * linked ICatalogEntry through IRecordLinks. The one-argument Path and Exists declared here write
 * this class's own fields. Calls made on a RecordBase-typed reference reach the base setters
 * instead, and the builders use both forms to set different values.
 */
using System;
using App.Csv;
using App.Access;

namespace App.Adapters2
{
	
	[System.Runtime.InteropServices.ComVisible(true)]
	public class GroupRow:RecordBase, IRecordLinks
	{
		
		/// <summary>
		/// Set by GroupKey and returned by GetRecord.
		/// </summary>
		private ZoomLevel a_doc_type;
		
		/// <summary>
		/// Set by Path and returned by GroupName.
		/// </summary>
		private System.String a_author_initfio;

		/// <summary>
		/// Set by Exists and returned by GroupTotal.
		/// </summary>
		private System.String a_post;

        /// <summary>
        /// May be null: TitleSection explicitly links no entry.
        /// </summary>
        private ICatalogEntry a_user_sign;

        public GroupRow()
		{
		}
		
		[System.Runtime.CompilerServices.SpecialName]
		public override SortField Owner()
		{
			return SortField.Size;
		}

        [System.Runtime.CompilerServices.SpecialName]
        public ZoomLevel GetRecord()
		{
			return this.a_doc_type;
		}

		[System.Runtime.CompilerServices.SpecialName]
		public void  GroupKey(ZoomLevel value)
		{
			this.a_doc_type = value;
		}
		
		[System.Runtime.CompilerServices.SpecialName]
		public System.String GroupName()
		{
			return this.a_author_initfio;
		}

		[System.Runtime.CompilerServices.SpecialName]
		public void  Path(System.String value)
		{
			this.a_author_initfio = value;
		}

        [System.Runtime.CompilerServices.SpecialName]
        public ICatalogEntry GetLinkedEntry()
        {
            return this.a_user_sign;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public void GroupItem(ICatalogEntry a_user_sign)
        {
            this.a_user_sign = a_user_sign;
        }
        
        [System.Runtime.CompilerServices.SpecialName]
        public System.String GroupTotal()
		{
			return this.a_post;
		}

		[System.Runtime.CompilerServices.SpecialName]
		public void  Exists(System.String value)
		{
			this.a_post = value;
		}
	}
}
