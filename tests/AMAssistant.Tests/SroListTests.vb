Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Text
Imports System.Threading
Imports OBVEVO.Data

''' <summary>
''' The SRO dialog of the manager's card (140 SroPropsForms.SroPropsForm, opened by FormManagerProps): its page asks for
''' the registry's SRO list (GetSroList), which the dialog loads from the EFRSB service at the BaseEfrsbUrl setting (here a
''' listener on this machine answering as the registry does, api/sro) and keeps for the SRO the user then picks by name
''' (GetSRODataByTitle). Its answers go to the WebView2 page, which Mono cannot show: the list the dialog keeps is read.
''' </summary>
Public Class SroListTests

    <Fact>
    Public Sub The_SRO_dialog_keeps_the_registrys_SROs_with_their_names_numbers_and_codes()
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim url = "http://127.0.0.1:" & CType(probe.LocalEndpoint, IPEndPoint).Port & "/"
        probe.Stop()
        Dim registry As New HttpListener()
        registry.Prefixes.Add(url)
        registry.Start()
        Dim serve As New Thread(
            Sub()
                Dim context = registry.GetContext()
                Dim body = Encoding.UTF8.GetBytes("[{""Наименование"":""Союз арбитражных управляющих"",""Сокращённое_наименование"":""СРО АУ"",""Регистрационный_номер"":""0042""," &
                    """Дата_регистрации"":""01.02.2003"",""ИНН"":""7700000000"",""ОГРН"":""1027700000000"",""Адрес"":""123456, г Москва, ул Тверская, 1""}]")
                context.Response.ContentType = "application/json; charset=utf-8"
                context.Response.OutputStream.Write(body, 0, body.Length)
                context.Response.Close()
            End Sub) With {.IsBackground = True}
        serve.Start()
        Dim appData = Environment.GetEnvironmentVariable("APPDATA")
        SchemaDatabase.WriteSettings(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N")), "none", extra:="<BaseEfrsbUrl>" & url & "efrsb</BaseEfrsbUrl>")
        Try
            Dim manager = New ManagerDS().Manager.NewManagerRow()
            manager.manager_id = Guid.NewGuid()
            manager.shortsro = ""
            manager.memberof = ""
            manager.sro_inn = ""
            manager.sro_ogrn = ""
            manager.member_no = ""
            manager.sro_address_json = ""
            manager.datamart_sro_email = ""
            manager.datamart_sro_has_access = "False"
            Using dialog As New SroPropsForms.SroPropsForm(manager)
                dialog.GetSroList()
                Dim kept = GetType(SroPropsForms.SroPropsForm).GetField("_sroList", BindingFlags.NonPublic Or BindingFlags.Instance)
                Assert.True(SpinWait.SpinUntil(Function() kept.GetValue(dialog) IsNot Nothing, 10000))

                Dim sro = DirectCast(kept.GetValue(dialog), IList(Of Interop.Mimelio.efrsb.СРО)).Single()
                Assert.Equal("СРО АУ", sro.Сокращённое_наименование)
                Assert.Equal("0042", sro.Регистрационный_номер)
                Assert.Equal("7700000000", sro.ИНН)
                Assert.Equal("123456, г Москва, ул Тверская, 1", sro.Адрес)
            End Using
        Finally
            Environment.SetEnvironmentVariable("APPDATA", appData)
            OBVEVO.Common.Settings.Instance.Reload()
            registry.Close()
        End Try
    End Sub

End Class
