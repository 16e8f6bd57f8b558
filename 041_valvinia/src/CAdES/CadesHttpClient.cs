/*
 * Blocking HTTP helpers for the signing code: Post sends a request body and returns the response
 * bytes, as used for OCSP and timestamp queries, and Get downloads a resource such as a CRL. Each
 * call builds and disposes its own HttpClient with the caller's timeout, and the async calls run
 * on the thread pool while the caller waits.
 */
using System;
using System.Net.Http;
using System.Threading.Tasks;

namespace CAdES
{
    internal static class CadesHttpClient
    {
        // Синхронная обертка для Post с настройкой таймаута
        public static byte[] Post(string url, byte[] data, string contentType, TimeSpan timeout)
        {
            // A fresh client per call means the timeout set below applies to this request alone,
            // and no connection state is kept between calls.
            using (var client = new HttpClient())
            {
                client.Timeout = timeout;
                client.DefaultRequestHeaders.Add("User-Agent", "CAdES-Signer/1.0");

                try
                {
                    var content = new ByteArrayContent(data);
                    if (!string.IsNullOrEmpty(contentType))
                    {
                        content.Headers.ContentType = new System.Net.Http.Headers.MediaTypeHeaderValue(contentType);
                    }

                    // Вызываем асинхронный метод и ждем результат блокируя поток
                    var response = Task.Run(async () => await client.PostAsync(url, content)).GetAwaiter().GetResult();

                    // A non-2xx status throws HttpRequestException here, and the catch below
                    // rethrows it with the URL added.
                    response.EnsureSuccessStatusCode();

                    return Task.Run(async () => await response.Content.ReadAsByteArrayAsync()).Result;
                }
                catch (TaskCanceledException)
                {
                    // Трансформируем таймаут HttpClient в стандартный TimeoutException
                    throw new TimeoutException($"Превышен таймаут запроса ({timeout.TotalSeconds} сек)");
                }
                catch (HttpRequestException ex)
                {
                    throw new HttpRequestException($"HTTP ошибка при запросе к {url}: {ex.Message}", ex);
                }
            }
        }

        // Синхронная обертка для Get
        public static byte[] Get(string url, TimeSpan timeout)
        {
            using (var client = new HttpClient())
            {
                client.Timeout = timeout;
                client.DefaultRequestHeaders.Add("User-Agent", "CAdES-Signer/1.0");

                try
                {
                    // Unlike Post, Get throws nothing on failure: a timeout or any HTTP error,
                    // including a non-success status, yields null.
                    return Task.Run(async () => await client.GetByteArrayAsync(url)).GetAwaiter().GetResult();
                }
                catch (TaskCanceledException)
                {
                    // Возвращаем null, как если бы файл не был найден
                    return null;
                }
                catch (HttpRequestException)
                {
                    return null;
                }
            }
        }
    }
}
