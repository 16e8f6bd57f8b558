using GARTARO.WebView2Adapter;
using App.Efrsb.CreditorReport;
using App.Resources;
using System;
using System.Threading.Tasks;


namespace App.Calendar2
{
    /// <summary>Класс статических вспомогательных методов для команд</summary>
    public static class WebViewLoader
    {
        /***********
         *
         * "Смежные" методы
         *
         ***********/

        /// <summary>Метод проверки готовности первой цели</summary>
        public static async Task<Notification> EnsureRuntimeReady(UCWebView2Container container)
        {
            // Условие ветвления
            if (!await WebViewScripts.WaitForTarget(container, RuntimeTarget))
                // Выходим из метода
                return Notification.CreateSuccess(StringTable.dro());

            // Условие ветвления
            if (!await WebViewScripts.WaitForTargetEnabled(container, RuntimeTarget))
                // Выходим из метода
                return Notification.CreateCritical(StringTable.drP());

            // Метод возвращает результат выполнения
            return Notification.CreateInfo(StringTable.drp());
        }


        /// <summary>Метод проверки готовности второй цели</summary>
        public static async Task<Notification> EnsureEdgeReady(UCWebView2Container container)
        {
            // Условие ветвления
            if (!await WebViewScripts.WaitForTarget(container, EdgeTarget))
                // Выходим из метода
                return Notification.CreateSuccess(StringTable.drQ());

            // Условие ветвления
            if (!await WebViewScripts.WaitForTargetEnabled(container, EdgeTarget))
                // Выходим из метода
                return Notification.CreateCritical(StringTable.drq());

            // Метод возвращает результат выполнения
            return Notification.CreateInfo(StringTable.drR());
        }


        /// <summary>Метод указания пути браузера</summary>
        public static async Task<Notification> LocateBrowserPath(UCWebView2Container container, String browserPath)
        {
            // Условие ветвления
            if (!await WebViewScripts.WaitForTarget(container, BrowserPathTarget))
                // Выходим из метода
                return Notification.CreateSuccess(StringTable.drr());

            // Фиксируем доступность
            String error = await WebViewScripts.LocateTarget(container, BrowserPathTarget);
            // LocateTarget reports failure as text rather than a flag: any non-blank string counts
            // as an error and is appended to the message, while null, empty or whitespace-only
            // counts as success and lets the click go ahead.
            if (!String.IsNullOrWhiteSpace(error))
                // Выходим из метода
                return Notification.CreateError(StringTable.drS() + error);

            // Условие ветвления
            if (!await WebViewScripts.ClickTarget(container, BrowserPathTarget, browserPath, true))
                // Выходим из метода
                return Notification.CreateCritical(StringTable.drs());

            // Метод возвращает результат выполнения
            return Notification.CreateInfo(StringTable.drT() + browserPath);
        }


        /// <summary>Метод указания каталога данных пользователя</summary>
        public static async Task<Notification> LocateUserDataPath(UCWebView2Container container, String dataFolder)
        {
            // Условие ветвления
            if (!await WebViewScripts.WaitForTarget(container, UserDataPathTarget))
                // Выходим из метода
                return Notification.CreateSuccess(StringTable.drt());

            // Фиксируем доступность
            String error = await WebViewScripts.LocateTarget(container, UserDataPathTarget);
            // Same rule as for the browser path: only a non-blank error string stops the step, and
            // its text is appended to the message prefix.
            if (!String.IsNullOrWhiteSpace(error))
                // Выходим из метода
                return Notification.CreateError(StringTable.drU() + error);

            // Условие ветвления
            if (!await WebViewScripts.ClickTarget(container, UserDataPathTarget, dataFolder, true))
                // Выходим из метода
                return Notification.CreateCritical(StringTable.dru());

            // Метод возвращает результат выполнения
            return Notification.CreateInfo(StringTable.drV() + dataFolder);
        }


        /// <summary>Метод тестирования взаимодействия</summary>
        public static async Task<Notification> RunScenario(UCWebView2Container container, String url, String profile)
        {
            // Тестируем выполнение
            return await WebViewScripts.InvokeOrFail(async () =>
            {
                // Условие ветвления
                if (!await WebViewScripts.WaitForMarkers(container, new String[] { StringTable.GetString23557(), StringTable.BKU() }))
                    // Выходим из метода
                    return Notification.CreateNotice(StringTable.GetString23558());

                // Пишем результаты проверок
                Console.WriteLine((await EnsureRuntimeReady(container)).BuildMessage(StringTable.GetString23559()));
                // Both readiness checks only print their outcome; neither result feeds the
                // combined verdict, which rests solely on the two path steps below.
                Console.WriteLine((await EnsureEdgeReady(container)).BuildMessage(StringTable.GetString23561()));
                // The fixed one-second pause sits between the readiness checks and the path steps,
                // so the path steps never start sooner than a second after the second readiness
                // check returns.
                await Task.Delay(1000);

                // Фиксируем ответ
                Notification first = await LocateBrowserPath(container, url);

                // Пишем ответ
                Console.WriteLine(first.BuildMessage(StringTable.BCx()));

                // Фиксируем ответ
                Notification second = await LocateUserDataPath(container, profile);

                // Пишем ответ
                Console.WriteLine(second.BuildMessage(StringTable.BrH()));

                // Корректно
                if (first.IsHidden() && second.IsHidden())
                    // Метод возвращает результат выполнения
                    return Notification.CreateInfo(StringTable.GetString23562());

                // Метод возвращает результат выполнения
                return Notification.CreateCritical(StringTable.GetString23560());
            });
        }


        /// <summary>
        /// These four targets are built once at type load; BrowserPathTarget and RuntimeTarget
        /// share the same title string, as do UserDataPathTarget and EdgeTarget, so each pair is
        /// told apart only by the subtitle and columns.
        /// </summary>
        private static readonly ReportBuilder BrowserPathTarget = ReportBuilder.CreateWithTitleAndColumns(StringTable.BKU(), new String[] { StringTable.bDI(), StringTable.bDi() });
        private static readonly ReportBuilder UserDataPathTarget = ReportBuilder.CreateWithTitleAndColumns(StringTable.bDJ(), new String[] { StringTable.bDj(), StringTable.bDK() });
        private static readonly ReportBuilder RuntimeTarget = ReportBuilder.CreateWithTitleSubtitleAndColumns(StringTable.BKU(), StringTable.bDk(), new String[] { StringTable.bDL() });
        private static readonly ReportBuilder EdgeTarget = ReportBuilder.CreateWithTitleSubtitleAndColumns(StringTable.bDJ(), StringTable.bDk(), new String[] { StringTable.bDl() });
    }
}
