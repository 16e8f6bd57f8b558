using DB=GARTARO.DBHelpers.DB;
using GARTARO.DBHelpers;

using System.Globalization;	//for (number format - floatingpoint number (cultureinfo) format stuff)

using System.Windows.Forms;

using Core=GARTARO.FileStore.Forms.Interfaces;
using ICSharpCode.SharpZipLib.Zip;

namespace App.Forms3
{
}
