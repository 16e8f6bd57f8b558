/*
 * Import settings that carry the massa type given at construction, read through TypeMassa.
 */
using System;
using GALRIRIX.Economic.Import;

namespace GALRIRIX.Economic.Objects.Import.Massa
{
  public class ImportSettingsMassa : ImportSettings
  {
    public Type TypeMassa { get; set; }

    public ImportSettingsMassa(Type type_massa) { TypeMassa = type_massa; }
  }
}
