/*
 * Carries a document's code, name, region, key and description as plain settable properties, with
 * no logic, defaults or validation of its own.
 */
using Ionic.Zlib;
using Newtonsoft.Json;
using System;
using System.ComponentModel;
using System.IO.Compression;
using System.Security.Cryptography;

namespace App.Dialogs2
{
    public class DocumentRecord
	{
        public string Code { get; set; }

        public string Name { get; set; }

        public string Region { get; set; }

        public Guid Key { get; set; }

        public string Description { get; set; }
    }
}
