Imports Microsoft.Win32

''' <summary>
''' A 1C 7.7 infobase for the 1C stand-in: a folder of its own holding 1Cv7.xml, registered under the bases' titles where
''' the imports' base list reads them; removed on Dispose.
''' </summary>
Public NotInheritable Class Infobase1C
    Implements IDisposable

    Private Const Titles As String = "Software\1C\1Cv7\7.7\Titles"
    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "infobase1c-" & Guid.NewGuid().ToString("N"))

    Public Sub New(xml As String)
        Directory.CreateDirectory(Folder)
        File.WriteAllText(Path.Combine(Folder, "1Cv7.xml"), xml)
        Using key As RegistryKey = Registry.CurrentUser.CreateSubKey(Titles)
            key.SetValue(Folder, "Тестовая база")
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Using key As RegistryKey = Registry.CurrentUser.CreateSubKey(Titles)
            key.DeleteValue(Folder, False)
        End Using
        Directory.Delete(Folder, True)
    End Sub
End Class
