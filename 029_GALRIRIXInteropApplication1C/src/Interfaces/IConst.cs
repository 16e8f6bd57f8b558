/*
 * Contract for a dated value, read by GetValue and written by SetValue.
 */
using System;

namespace GALRIRIX.Interop.Application1C.Interfaces
{
	public interface IConst
	{
		void	SetType				(params object[] args);
		object	GetValue			(DateTime Data);
		void	SetValue			(DateTime Data, object Value);
	}
}
