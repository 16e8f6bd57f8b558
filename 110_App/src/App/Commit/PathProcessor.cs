/*
 * Gives path-based processors a start message made of the id in angle brackets and the document
 * path, shown in full or as the file name only. ValueProcessor just keeps a source string for its
 * subclasses.
 */
using App.Core2;
using App.Processing;
using PersonalPropertyReports;

namespace App.Commit;

public abstract class PathProcessor : ProcessorBase
{
    protected string path;
    /// <summary>
    /// Defaults to true, so the two-argument constructor shows the full path.
    /// </summary>
    public bool KeepFullPath = true;

    public abstract override void Execute();

    public PathProcessor(IAccessorSource transactionElement, string contentOidRow) : base(transactionElement)
    {
        path = contentOidRow;
    }

    public PathProcessor(IAccessorSource transactionElement, string contentOidRow, bool keepFullPath) : base(transactionElement)
    {
        path = contentOidRow;
        KeepFullPath = keepFullPath;
    }

    protected override INamedValue CreateNumberMessage(long id)
    {
        return new PathMessage(id, path, KeepFullPath);
    }

    private class PathMessage : INamedValue
    {
        private readonly long _id;
        private readonly string _location;
        private readonly bool _fileName;

        public PathMessage(long id, string location, bool fullPath)
        {
            _id = id;
            _location = location;
            _fileName = fullPath;
        }

        public string GetName()
        {
            // With _fileName false only Path.GetFileName's last segment is shown, e.g. a location
            // ending in "dir/report.xml" shows "report.xml".
            var name = _fileName ? _location : System.IO.Path.GetFileName(_location);
            return $"<{_id}> Документ: {name}";
        }
    }
}

public abstract class ValueProcessor : ProcessorBase
{
    protected string source;

    public abstract override void Execute();

    public ValueProcessor(IAccessorSource transactionElement, string value) : base(transactionElement)
    {
        source = value;
    }
}
