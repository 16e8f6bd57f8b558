using System;
using System.IO;
using System.Security.Cryptography;
using System.Security.Cryptography.Pkcs;
using System.Security.Cryptography.X509Certificates;
using CertifiateNativeLib;
using Xunit;

public class SignTests
{
    static X509Certificate2 MakeCert()
    {
        var pfx = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "signer.pfx");
        return new X509Certificate2(pfx, "p", X509KeyStorageFlags.Exportable);
    }

    [Fact]
    public void SignBy_writes_a_detached_signature_that_verifies_against_the_document()
    {
        var dir = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))).FullName;
        var doc = Path.Combine(dir, "report.docx");
        File.WriteAllBytes(doc, new byte[] { 1, 2, 3, 4, 5 });
        var cert = MakeCert();

        new Certificate(cert).Sign(doc, doc + ".sig");

        var cms = new SignedCms(new ContentInfo(File.ReadAllBytes(doc)), true);
        cms.Decode(File.ReadAllBytes(doc + ".sig"));
        cms.CheckSignature(true);
        Assert.Equal(cert.Thumbprint, cms.SignerInfos[0].Certificate.Thumbprint);

        File.WriteAllBytes(doc, new byte[] { 9, 9 });
        var tampered = new SignedCms(new ContentInfo(File.ReadAllBytes(doc)), true);
        tampered.Decode(File.ReadAllBytes(doc + ".sig"));
        Assert.ThrowsAny<CryptographicException>(() => tampered.CheckSignature(true));
    }
}
