[assembly: System.Runtime.CompilerServices.InternalsVisibleTo("GALRIRIX.SyncData.Tests")]
