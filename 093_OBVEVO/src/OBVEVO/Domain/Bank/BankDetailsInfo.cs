/*
 * Holds a bank's account details as plain strings and renders them as one line of text, appending
 * only the parts that are filled in.
 */
using System.Text;

namespace OBVEVO.Domain.Bank
{
  /// <summary>Информация о реквизитах банка</summary>
  public class BankDetailsInfo
  {
    /// <summary>Расчетный счёт</summary>
    public string PaymentAccount { get; set; }

    /// <summary>Название</summary>
    public string Name { get; set; }

    /// <summary>Филиал</summary>
    public string Branch { get; set; }

    /// <summary>БИК</summary>
    public string BIK { get; set; }

    /// <summary>Корреспондентский счёт</summary>
    public string CorrespondentAccount { get; set; }

    /// <summary>Неструктурированные реквизиты</summary>
    public string UnstructuredDetails { get; set; }

    /// <summary>Перевод в строку</summary>
    public override string ToString()
    {
      var stringBuilder = new StringBuilder();
      // Only these four fields decide emptiness, so an object with just BIK set still returns an
      // empty string.
      if (string.IsNullOrEmpty(PaymentAccount) && string.IsNullOrEmpty(Branch) && string.IsNullOrEmpty(Name) && string.IsNullOrEmpty(CorrespondentAccount))
        return string.Empty;
      
      
      if (!string.IsNullOrEmpty(PaymentAccount))
        stringBuilder.AppendFormat("Счет № {0} в ", PaymentAccount);
      
      
      if (!string.IsNullOrEmpty(Name))
        stringBuilder.AppendFormat("{0} ", Name);
      
      
      if (!string.IsNullOrEmpty(Branch))
        stringBuilder.AppendFormat("({0})", Branch);

      if (!string.IsNullOrEmpty(BIK))
        stringBuilder.AppendFormat(", БИК {0}", BIK);
      
      
      if (!string.IsNullOrEmpty(CorrespondentAccount))
        stringBuilder.AppendFormat(", к/с {0}", CorrespondentAccount);
      
      
      // With PaymentAccount "1", Name "X", Branch "Y" and BIK "2", the result is "Счет № 1 в X
      // (Y), БИК 2"; a missing part drops its own text, together with its separators.
      return stringBuilder.ToString();
    }
  }
}
