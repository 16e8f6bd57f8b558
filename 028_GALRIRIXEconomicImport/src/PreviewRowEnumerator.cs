/*
 * Turns a list of preview rows into a sequence of their economic items, yielding only the rows
 * whose status is isApproved.
 */
using System.Collections;

namespace GALRIRIX.Economic.Import
{
	namespace
		Strategies
	{
		namespace
			PreviewRowEnumeratorNS
		{
			internal class
				PreviewRowEnumerable
				: IEnumerable
			{
				private IList
					m_PreviewRows;

				public PreviewRowEnumerable(
					IList
					previewRows
					)
				{
					m_PreviewRows = previewRows;
				}

				public IEnumerator GetEnumerator()
				{
					return new PreviewRowEnumerator(
						m_PreviewRows.GetEnumerator()
						);
				}
			}

			internal class
				PreviewRowEnumerator
				: IEnumerator
			{
				IEnumerator m_Enumerator;
				IEconomicItem cur;
				public PreviewRowEnumerator( IEnumerator e )
				{
					m_Enumerator = e;
				}
				public void Reset()
				{
					m_Enumerator.Reset();
				}
				public object Current
				{
					get
					{
						return cur;
					}
				}
				public bool MoveNext()
				{
					// Skips every row that is not approved. Each element is cast to
					// PreviewRowBase, so the list must hold only such rows. Current stays null
					// until the first successful MoveNext.
					while ( m_Enumerator.MoveNext() )
					{
						PreviewRowBase _current = (PreviewRowBase)m_Enumerator.Current;
						if ( _current.status == Import.PreviewRowBase.Status.isApproved )
						{
							cur = _current.Item;
							return true;
						}
					}
					return false;
				}
			}
		}

	}

}
