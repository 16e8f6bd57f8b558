/*
 * Static entry points for building and sending special-account requests, bound to the
 * application's implementation. Each method forwards to the inherited overload of the same name,
 * passing a factory. Given a connection, that factory builds bind_ama.Методы with the bridge,
 * current procedure id, edition flag and optional owner window.
 */
using valvinia.mod.obledor.bind_ama;
using System;

namespace valvinia.mod.obledor.binded
{
    public class Module : valvinia.mod.obledor.Module
    {
        public static string Сформировать_заявку_на_открытие_спецсчетов(
            string connectionString,
            IModuleRosaBridge bridge,
            Guid curManprocId,
            bool isProEdition,
            System.Windows.Forms.IWin32Window owner = null
            )
        {
            // The factory is called with a connection rather than built here, so Методы is created
            // for whatever connection the inherited overload supplies.
            return Сформировать_заявку_на_открытие_спецсчетов(connectionString, (connection) =>
                    new valvinia.mod.obledor.bind_ama.Методы(connection, bridge, curManprocId, isProEdition, owner)
                );
        }

        /// <summary>
        /// Чтение архива и отправка на сервер электронного письма по заявкам на открытие спецсчетов
        /// </summary>
        /// <param name="path">Полный пурь к архиву в файловом хранилище (возвращается из IModuleRosaBridge.GetArchivePath)</param>
        public static void Прочитать_архив_и_отправить(
            string connectionString,
            string path,
            IModuleRosaBridge bridge,
            Guid curManprocId,
            bool isProEdition,
            System.Windows.Forms.IWin32Window owner = null
            )
        {
            // path is passed through unchanged; per the doc comment it is the archive path
            // returned by IModuleRosaBridge.GetArchivePath.
            Прочитать_архив_и_отправить(connectionString, path, (connection) =>
                    new valvinia.mod.obledor.bind_ama.Методы(connection, bridge, curManprocId, isProEdition, owner)
                );
        }
    }
}
