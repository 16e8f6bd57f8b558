using System;
using System.IO;
using Xunit;

/// <summary>The pages the packet request windows open (program folder/html/Forms, PathHelper.FormsPath) ship in the build output.</summary>
public class PacketRequestPagesTests
{
    [Fact]
    public void The_packet_request_pages_are_in_the_build_output()
    {
        foreach (var page in new[] { "unionPacketRequest.index.html", "bankPacketRequest.index.html", "packetRequest.js",
            "packetRequestKind.index.html", "requestSettings.index.html" })
        {
            Assert.True(File.Exists(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "html", "Forms", page)), page);
        }
    }
}
