/*
 * Holds one news message as parsed by NewsClient: the title, body and active-to text as strings,
 * plus two flags that mark it important or open for voting. The constructor sets all five values,
 * and the setters can change them later.
 */
namespace App.Quarters
{
	public class NewsItem
	{
		private string _title;
		private string _body;
		private bool _important;
		private bool _voting;
		private string _activeTo;

		public string Title
		{
			get { return _title; }
			set { _title = value; }
		}

		public string Body
		{
			get { return _body; }
			set { _body = value; }
		}

		public bool Important
		{
			get { return _important; }
			set { _important = value; }
		}

		public bool Voting
		{
			get { return _voting; }
			set { _voting = value; }
		}

		public string ActiveTo
		{
			get { return _activeTo; }
			set { _activeTo = value; }
		}

		public NewsItem(string title, string body, bool important, bool voting, string activeTo)
		{
			Title = title;
			Body = body;
			Important = important;
			Voting = voting;
			ActiveTo = activeTo;
		}
	}
}
