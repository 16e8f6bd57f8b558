/*
 * Navigator over string keys, with a current result holder and a settable title.
 */
namespace App.Shared
{
	public interface IFormNavigator
	{
		IDialogResultHolder Current { get; set; }
		string Title { get; set; }
		string GetKey();
		void NavigateTo(string key);
		void Select(string key);
		void Highlight(string key);
		void Reset();
	}
}
