namespace Microsoft.Office.Core { internal class Placeholder {} }
