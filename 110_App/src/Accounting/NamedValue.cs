namespace Accounting
{
  /// <summary> Один из критериев отбора сведений в диалоге настройки списков отбора сведений
  internal class NamedValue
  {
    /// <summary>
    /// Текстовое имя этого критерия отбора
    /// </summary>
    private string name;
    /// <summary>
    /// Значение этого критерия отбора
    /// </summary>
    private object value;

    public string Name
    {
      get { return this.name; }
      set { this.name = value; }
    }

    public object Value
    {
      get { return this.value; }
      set { this.value = value; }
    }

    /// <summary>
    /// Parameterless constructor leaves Name null, so ToString returns null until Name is set.
    /// </summary>
    public NamedValue()
    {
    }

    /// <param name="name">Текстовое имя этого критерия отбора</param>
    /// <param name="value">Значение этого критерия отбора</param>
    public NamedValue(string name, object value)
    {
      this.Name = name;
      this.Value = value;
    }

    /// <summary>
    /// ToString
    /// </summary>
    public override string ToString()
    {
      // The list controls showing these items display this text, so Name is what the user sees.
      return this.Name;
    }
  }
}
