using System;
using System.Threading;
using System.Windows.Forms;
using valvinia.ext;

namespace valvinia
{
	// класс служит для того чтобы накрыть выполнение какого либо действия эфектным окошком типа подождите секунду...
	// (вращающимся спинером) (возможно лучше делать все в отдельном домене приложения)
	// получение данных с сервера берет время и блочит основную нитку, получается не очень красиво,
	// поэтому нужен способ (нетрудный) для того чтобы показать окошко крутящегося спиннера
	public class Spinner: IDisposable
	{
		SpinnerForm m_form = new SpinnerForm();
		
		// нужно для трассировки исключений
		public string url;
		
		// нужно для трассировки исключений
		public string description;
		
		// главное окно приложения, (если не указать то за хендл взято zero) 
		public IWin32Window owner;
			
		// провести действие под обложкой окна спиннера
		// anyway spinner will be closed after exec
		public T cover<T>(Func<T> action)
		{
			T res = default(T);
			DateTime? catched_ex_time = null;
			
			// препеправляем окошко в соот. с переданными установками (местоположение урл описание
			if (!string.IsNullOrEmpty(description)) m_form.labelDescription.Text = description;
			
			m_form.prep();
			try
			{
				owner_safe(()=>
				{
					m_form.SafeShow(owner);					
				});
				
				
				Exception catched_ex = null;
				Thread th = new Thread(() =>
				                       {
				                       		try
				                       		{
				                       			res = action();	
				                       		}
				                       		catch (Exception ex)
				                       		{
				                       			catched_ex_time = DateTime.Now;
				                       			catched_ex = ex;	
				                       		}				                       		
				                       });
				th.IsBackground = true;
				th.Start();	
				while (th.IsAlive) Application.DoEvents();
				if (catched_ex != null) throw catched_ex;									
				return res;
			}
			catch(System.Exception ex)
			{
				ShowException(ex, catched_ex_time);
				return res;
			}
			finally
			{
				owner_safe(()=>
				{				
					m_form.SafeClose();
				});
			}
		}
		
		void ShowException(System.Exception ex, DateTime? catched_ex_time)
		{			
			if (!catched_ex_time.HasValue) catched_ex_time = DateTime.Now;
			using (SpinnerExceptionForm frm = new ext.SpinnerExceptionForm())
			{					
				frm.StartPosition = FormStartPosition.Manual;
				frm.Location = m_form.Location;
				frm.Size = m_form.Size;
				
				frm.textBoxURL.Text = url;
				frm.labelDescription.Text = description;				
				frm.textBoxStart.Text = m_form.time_started;
				frm.textBoxExceptoinTime.Text = catched_ex_time.Value.ToString();
				frm.textBoxExceptionMessage.Text = ex.Message;

				if (ex.InnerException != null)
				{
					frm.textBoxInternalExceptionMessage.Text = ex.InnerException.Message;
				}
				else
				{
					frm.labelInnerExceptionMessage.Visible = false;
					frm.textBoxInternalExceptionMessage.Visible = false;
				}
				
				frm.Shown += (sender, e) => { 										
					owner_safe(()=>
					{
						m_form.SafeClose();
					});
				};

				
				owner_safe(()=>{frm.ShowDialog(owner);});					
			}
		}
		
		// провести действие у владельца главной формы или без соод владельца
		// иногда при обработке исключений владелец может быть удален,
		// и тогда попытка провести ShowDialog с таким владельцем к краху
		// при обработке исключений лучше не использовать owner форму
		void owner_safe(Action a)
		{
			if (owner == null) { a(); return; }
			var frm = (Form)owner;
			frm.Invoke((MethodInvoker)(()=>{a();}));			
		}
		
		// первый способ задать размеры и положение родительского окна (нужен для слежения за окошком)
		public void prep_for(Form frm)
		{
			m_form.StartPosition = FormStartPosition.Manual;
			m_form.Location = frm.Location;
			m_form.Size = frm.Size;
		}
		
		
		public void Dispose()
		{
			if (m_form != null)
			{
				var f = m_form;
				m_form = null;
				f.Dispose();
			}
		}
	}
}
