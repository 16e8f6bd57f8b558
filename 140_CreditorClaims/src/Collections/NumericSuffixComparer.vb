Imports OBVEVO.Common

Namespace Collections
''' <summary>
''' Компаратор строк по содержащимся в них числам
''' </summary>
''' <remarks></remarks>
Public Class NumericSuffixComparer
   Implements IComparer

   ''' <summary>
   ''' Сравнивает две строки по последовательностям чисел в них
   ''' </summary>
   ''' <param name="first"></param>
   ''' <param name="second"></param>
   ''' <returns></returns>
   ''' <remarks></remarks>
   Private Function Compare(first As Object, second As Object) As Integer Implements IComparer.Compare

      ' Both arguments must be non-Nothing, because ToString is called on them directly.
      Dim listX As List(Of Long) = Util.GetIntRegexArray(first.ToString())
      Dim listY As List(Of Long) = Util.GetIntRegexArray(second.ToString())

      ' A position missing from the shorter list counts as 0. So {5} and {5, 0} compare equal,
      ' while {5} sorts before {5, 1}.
      For i As Integer = 0 To Math.Max(listX.Count, listY.Count) - 1
         Dim x As Long = 0
         If i < listX.Count Then
            x = listX(i)
         End If

         Dim y As Long = 0
         If i < listY.Count Then
            y = listY(i)
         End If

         If x < y Then
            Return -1
         ElseIf x > y Then
            Return 1
         End If
      Next

      Return 0
   End Function

End Class
End Namespace
