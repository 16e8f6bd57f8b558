/*
 * Wraps a late-bound COM automation server in typed wrapper classes whose members mostly forward
 * to Invoke, GetProperty or SetProperty, with the member name taken from StringTable.
 * ComSessionBase creates the server object from a ProgID, and ComApplication and ComConnection
 * specialise how a session is checked and how COM methods are reached. ComConnection hands out
 * NamedConnection or CatalogBridge handles per object name; these resolve a catalog wrapper that
 * is cached as a child under a key formatted from that name. CatalogBridge first tries to build
 * and run a query for four supported names, and falls back to the plain invoke when any step
 * throws. ComClientBase drives one application session: GetProcessedCount opens it, Close releases
 * it on a separate thread, and isOpen guards the order of those calls.
 */
using System;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Runtime.Serialization;
using System.Text;
using System.Threading;
using log4net;
using App.Commit;
using App.Core2;
using App.Csv;
using App.Import2;
using App.Items;
using App.Processing;
using App.Resources;
using Contracts;

namespace App.Items
{
    /// <summary>
    /// NamedConnection variant whose catalog lookup tries a query path first; ActiveObject and
    /// IsFallback record which path the uncached lookup took.
    /// </summary>
    [ComVisible(true)]
    public class CatalogBridge : NamedConnection
    {
        public const string CounterpartiesName = "Контрагенты";
        public const string ContactPersonsName = "КонтактныеЛица";
        public const string IndividualsName = "ФизическиеЛица";
        public const string UsersName = "Пользователи";
        public const string OrganizationsName = "Организации";
        /// <summary>
        /// Holds the query result object, is then replaced by one of that object's properties, and
        /// is set to null when the fallback path is taken.
        /// </summary>
        public object ActiveObject;
        /// <summary>
        /// Starts true, so the bridge reports the fallback path until a query-based lookup has
        /// fully succeeded.
        /// </summary>
        public bool IsFallback = true;

        public CatalogBridge(string ParName, object ParIV8) : base(ParName, ParIV8)
        {

        }
        /// <summary>
        /// On a cache hit the stored wrapper is returned without running the query again, so
        /// ActiveObject and IsFallback reflect only the lookup that created the wrapper. The key is
        /// built exactly as in NamedConnection.GetCatalog, so both classes find the same cached
        /// child for the same name.
        /// </summary>
        public override ComWrapperBase GetCatalog()
        {
            string ia = String.Format(StringTable.GetString24183(), ObjectName);
            ComWrapperBase a = FindChild(ia) as ComWrapperBase;
            if (a == null)
            {
                a = new ComWrapperBase(ia, this);

                try
                {
                    // CreateQuery throws NotSupportedException for any name outside the four query
                    // builders. The catch below turns that into the fallback, so unsupported names
                    // still get a catalog.
                    ConnectionInfo b = CreateQuery();
                    ActiveObject = b.Payload();
                    // The order matters: ActiveObject must still be the payload when the method is
                    // called on it, and only afterwards is it overwritten with the payload's
                    // property. Swapping these two lines would call the method on the property
                    // object instead.
                    a.Attach(ComConnection.CallMethod(this.ActiveObject, StringTable.GetString6119()));
                    this.ActiveObject = ComConnection.GetPropertyValue(this.ActiveObject, StringTable.GetString24297());
                    // Reached only when all COM calls above succeed; an exception at any step
                    // skips this line and goes to the catch.
                    this.IsFallback = false;
                }
                catch (System.Exception ex)
                {
                    // The exception is logged at Info level and swallowed, so callers never see
                    // why the query path failed.
                    Log.Info(ex.Message, ex);
                    this.IsFallback = (true);
                    this.ActiveObject = null;
                    // Uses the same invoke as the base GetCatalog, attached to the wrapper already
                    // created above, so either path returns a wrapper under the same key.
                    a.Attach(this.Invoke(StringTable.GetString24184()));
                    return a;
                }

            }
            return a;
        }

        /// <summary>
        /// Parent2 must be a ComConnection. Otherwise the as cast yields null, the call throws, and
        /// GetCatalog catches it and falls back. The parameter values are set with Handle before
        /// Topic receives the query text.
        /// </summary>
        private ConnectionInfo CreateQuery()
        {

            string a = GetQueryText();
            // An empty result means ObjectName matched none of the four builders; the exception
            // message is the StringTable format filled with that name.
            if (a == string.Empty)
            {
                throw new NotSupportedException(String.Format(StringTable.GetString24298(), ObjectName));
            }
            ConnectionInfo query = new ConnectionInfo(this.Parent2);
            query.Attach((this.Parent2 as ComConnection).InvokeComMethod(StringTable.GetString24222()));
            // Each parameter value is read from the settings object through a chain of two
            // property reads, then passed under its own parameter name.
            object settings = this.Parent2.GetProperty(StringTable.GetString24299());

            object b = ComConnection.GetPropertyValue(settings, StringTable.GetString24300());
            b = ComConnection.GetPropertyValue(b, StringTable.GetString5663());
            object c = ComConnection.GetPropertyValue(settings, StringTable.GetString24301());
            c = ComConnection.GetPropertyValue(c, StringTable.GetString24302());
            query.Handle(StringTable.GetString24303(), b);
            query.Handle(StringTable.GetString24304(), c);

            // Assigning Topic writes the text into the COM query object; GetCatalog later runs it
            // through Payload.
            query.Topic = a;

            return query;
        }

        /// <summary>
        /// Compares ObjectName by exact string equality against four StringTable entries in order
        /// and picks the matching builder. Any other name, including an empty one, yields
        /// string.Empty, which CreateQuery rejects.
        /// </summary>
        private string GetQueryText()
        {
            string name = this.ObjectName;
            if (name == StringTable.GetString4944())
                return BuildIndividualsQuery();
            if (name == StringTable.GetString24305())
                return BuildUsersQuery();
            if (name == StringTable.GetString24306())
                return BuildContactPersonsQuery();
            if (name == StringTable.GetString24308())
                return BuildCounterpartiesQuery();
            return string.Empty;
        }

        /// <summary>
        /// Joins 30 fragments in a fixed order with no separators added, so any spacing or line
        /// breaks must already be inside the fragments.
        /// </summary>
        private string BuildIndividualsQuery()
        {
            StringBuilder bnb = new StringBuilder();
            bnb.Append(StringTable.GetString24309());
            bnb.Append(StringTable.GetString24310());
            bnb.Append(StringTable.GetString24311());
            bnb.Append(StringTable.GetString24312());
            bnb.Append(StringTable.GetString24313());
            bnb.Append(StringTable.GetString24314());
            bnb.Append(StringTable.GetString24315());
            bnb.Append(StringTable.GetString24316());
            bnb.Append(StringTable.GetString24317());
            bnb.Append(StringTable.GetString24318());
            bnb.Append(StringTable.GetString24319());
            bnb.Append(StringTable.GetString24320());
            bnb.Append(StringTable.GetString24321());
            bnb.Append(StringTable.GetString24322());
            bnb.Append(StringTable.GetString24323());
            bnb.Append(StringTable.GetString24324());
            bnb.Append(StringTable.GetString24325());
            bnb.Append(StringTable.GetString24326());
            bnb.Append(StringTable.GetString24327());
            bnb.Append(StringTable.GetString24328());
            bnb.Append(StringTable.GetString24329());
            bnb.Append(StringTable.GetString24330());
            bnb.Append(StringTable.GetString24331());
            bnb.Append(StringTable.GetString24332());
            bnb.Append(StringTable.GetString24333());
            bnb.Append(StringTable.GetString24334());
            bnb.Append(StringTable.GetString24335());
            bnb.Append(StringTable.GetString24336());
            bnb.Append(StringTable.GetString24337());
            bnb.Append(StringTable.GetString24338());

            return bnb.ToString();
        }

        /// <summary>
        /// Joins 21 fragments. The first, third and fourth-from-last up to second-from-last entries
        /// are shared with the counterparty and user builders, so editing a shared StringTable
        /// entry changes all three queries.
        /// </summary>
        private string BuildContactPersonsQuery()
        {
            StringBuilder b = new StringBuilder();
            b.Append(StringTable.GetString24339());
            b.Append(StringTable.GetString24340());
            b.Append(StringTable.GetString24341());
            b.Append(StringTable.GetString24342());
            b.Append(StringTable.GetString24343());
            b.Append(StringTable.GetString24344());
            b.Append(StringTable.GetString24345());
            b.Append(StringTable.GetString24346());
            b.Append(StringTable.GetString24347());
            b.Append(StringTable.GetString24348());
            b.Append(StringTable.GetString24349());
            b.Append(StringTable.GetString24350());
            b.Append(StringTable.GetString24351());
            b.Append(StringTable.GetString24352());
            b.Append(StringTable.GetString24353());
            b.Append(StringTable.GetString24354());
            b.Append(StringTable.GetString24355());
            b.Append(StringTable.GetString24356());
            b.Append(StringTable.GetString24357());
            b.Append(StringTable.GetString24358());
            b.Append(StringTable.GetString24359());
            return b.ToString();
        }

        /// <summary>
        /// Joins 29 fragments. It has the same head, the same shared tail block and the same middle
        /// markers as the contact-person builder, with its own fragments in between and its own
        /// final fragment.
        /// </summary>
        private string BuildCounterpartiesQuery()
        {
            StringBuilder b = new StringBuilder();
            b.Append(StringTable.GetString24339());
            b.Append(StringTable.GetString24360());
            b.Append(StringTable.GetString24341());
            b.Append(StringTable.GetString24361());
            b.Append(StringTable.GetString24362());
            b.Append(StringTable.GetString24363());
            b.Append(StringTable.GetString24364());
            b.Append(StringTable.GetString24365());
            b.Append(StringTable.GetString24366());
            b.Append(StringTable.GetString24367());
            b.Append(StringTable.GetString24368());
            b.Append(StringTable.GetString24369());
            b.Append(StringTable.GetString24370());
            b.Append(StringTable.GetString24371());
            b.Append(StringTable.GetString24372());
            b.Append(StringTable.GetString24346());
            b.Append(StringTable.GetString24373());
            b.Append(StringTable.GetString24348());
            b.Append(StringTable.GetString24349());
            b.Append(StringTable.GetString24350());
            b.Append(StringTable.GetString24351());
            b.Append(StringTable.GetString24352());
            b.Append(StringTable.GetString24353());
            b.Append(StringTable.GetString24354());
            b.Append(StringTable.GetString24355());
            b.Append(StringTable.GetString24356());
            b.Append(StringTable.GetString24357());
            b.Append(StringTable.GetString24358());
            b.Append(StringTable.GetString24374());
            return b.ToString();
        }

        /// <summary>
        /// Joins 23 fragments and reuses the shared head and tail entries of the contact-person and
        /// counterparty builders.
        /// </summary>
        private string BuildUsersQuery()
        {
            StringBuilder b = new StringBuilder();
            b.Append(StringTable.GetString24339());
            b.Append(StringTable.GetString24375());
            b.Append(StringTable.GetString24376());
            b.Append(StringTable.GetString24377());
            b.Append(StringTable.GetString24378());
            b.Append(StringTable.GetString24341());
            b.Append(StringTable.GetString24379());
            b.Append(StringTable.GetString24380());
            b.Append(StringTable.GetString24381());
            b.Append(StringTable.GetString24346());
            b.Append(StringTable.GetString24382());
            b.Append(StringTable.GetString24348());
            b.Append(StringTable.GetString24349());
            b.Append(StringTable.GetString24350());
            b.Append(StringTable.GetString24351());
            b.Append(StringTable.GetString24352());
            b.Append(StringTable.GetString24353());
            b.Append(StringTable.GetString24354());
            b.Append(StringTable.GetString24355());
            b.Append(StringTable.GetString24356());
            b.Append(StringTable.GetString24357());
            b.Append(StringTable.GetString24358());
            b.Append(StringTable.GetString24383());
            return b.ToString();
        }
    }
}

namespace App.Processing
{
    /// <summary>
    /// Wraps a COM query object. Handle passes a name and value pair, Topic maps to one COM
    /// property, and Payload runs a parameterless method and returns its raw, unwrapped result.
    /// </summary>
    [ComVisible(true)]
    public class ConnectionInfo : ComWrapperBase, IEventSink
    {
        public ConnectionInfo(object ParObject) : base(ParObject) { }

        /// <summary>
        /// The explicit array makes the name and the value arrive as two separate arguments of one
        /// COM call.
        /// </summary>
        public void Handle(string ParVnd, object ParValue) { Invoke(StringTable.GetString23372(), new object[] { ParVnd, ParValue }); }

        public string Topic
        {
            get { return (string)GetProperty(StringTable.GetString23373()); }
            set { SetProperty(StringTable.GetString23373(), value); }
        }

        public object Payload()
        {
            return Invoke(StringTable.GetString23374());
        }
    }

    /// <summary>
    /// Each member is a single COM call. Boolean results are read through
    /// ComBoolConverter.IsComTrue. Enable3 and the three-argument Set pass their bool unchanged,
    /// while Enable, Enable2, Enable4, Lock, Toggle, Round, the two-argument Merge and the
    /// four-argument Set first convert it with ToComBool.
    /// </summary>
    [ComVisible(true)]
    public class ObjectHandle : ComWrapperBase, ITextSettings
    {
        /// <summary>
        /// Lazily created once per instance and re-attached to a freshly read COM property on every
        /// Header or Footer access.
        /// </summary>
        private ObjectHandle headerHandle;
        private ObjectHandle footerHandle;

        public ObjectHandle(object ParObject) : base(ParObject) { }

        public string Text
        {
            get { return (string)GetProperty(StringTable.GetString23279()); }
            set { SetProperty(StringTable.GetString23279(), value); }
        }

        public string Tag
        {
            get { return (string)GetProperty(StringTable.GetString9374()); }
            set { SetProperty(StringTable.GetString9374(), value); }
        }

        public ITextSettings Header
        {
            get
            {
                if (this.headerHandle == null) this.headerHandle = new ObjectHandle(this);
                return (ITextSettings)this.headerHandle.Attach(GetProperty(StringTable.GetString23306()));
            }
        }

        public ITextSettings Footer
        {
            get
            {
                if (this.footerHandle == null) this.footerHandle = new ObjectHandle(this);
                return (ITextSettings)this.footerHandle.Attach(GetProperty(StringTable.GetString23375()));
            }
        }

        /// <summary>
        /// A call whose first argument is statically a string binds to the bool-returning
        /// Format(string, params object[]) overload as the better match. This string-returning
        /// overload is reached only for other first arguments.
        /// </summary>
        public string Format(params object[] ParArr)
        {
            return (string)Invoke(StringTable.GetString23290(), ParArr);
        }

        public string Alignment()
        {
            return (string)Invoke(StringTable.GetString23291());
        }

        public int Indent()
        {
            return (int)Invoke(StringTable.GetString23294());
        }

        public bool IsBold()
        {
            return ComBoolConverter.IsComTrue(Invoke(StringTable.GetString23293()));
        }
        /// <summary>
        /// The argument must also implement ISessionInfo, because its Data() result is what gets
        /// sent; any other ITextSettings throws InvalidCastException. Compare and the two-argument
        /// Merge follow the same rule.
        /// </summary>
        public bool Merge(ITextSettings ab)
        {
            return ComBoolConverter.IsComTrue(Invoke(StringTable.GetString23297(), ((ISessionInfo)ab).Data()));
        }
        public bool Apply(params object[] ad)
        {
            return ComBoolConverter.IsComTrue(Invoke(StringTable.GetString23286(), ad));
        }

        public string Apply2(params object[] ParArr)
        {
            return (string)Invoke(StringTable.GetString23376(), ParArr);
        }

        public bool Enable3(bool aa)
        {
            return ComBoolConverter.IsComTrue(this.Invoke(StringTable.GetString23377(), aa));
        }
        /// <summary>
        /// Clone, Parent and the two-argument Merge build a new ObjectHandle parented to this on
        /// each call, unlike Header and Footer, which reuse one cached wrapper.
        /// </summary>
        public ITextSettings Clone()
        {
            return (ITextSettings)new ObjectHandle(this).Attach(Invoke(StringTable.GetString23378()));
        }
        public string FontName()
        {
            return (string)Invoke(StringTable.GetString23379());
        }
        public string Prefix()
        {
            return (string)Invoke(StringTable.GetString23380());
        }
        public bool Compare(ITextSettings ab)
        {
            return ComBoolConverter.IsComTrue(Invoke(StringTable.GetString23381(), ((ISessionInfo)ab).Data()));
        }

        public bool Truncate(string ad, int ae)
        {
            return ComBoolConverter.IsComTrue(Invoke(StringTable.GetString23287(), ad, ae));
        }

        public bool Format(string ad, params object[] af)
        {
            return ComBoolConverter.IsComTrue(Invoke(StringTable.GetString23382(), ad, af));
        }
        public bool Set(string ad, object ae, bool af)
        {
            return ComBoolConverter.IsComTrue(Invoke(StringTable.GetString23383(), ad, ae, af));
        }
        /// <summary>
        /// Delegates to the virtual Enable. On a NamedConnection this returns whether GetCatalog
        /// yields a wrapper and makes no call of its own.
        /// </summary>
        public bool IsItalic()
        {
            return this.Enable(true);
        }
        /// <summary>
        /// Overridden by NamedConnection, which ignores the flag and tests for a catalog instead.
        /// </summary>
        public virtual bool Enable(bool af)
        {
            return ComBoolConverter.IsComTrue(Invoke(StringTable.GetString23384(), ComBoolConverter.ToComBool(af)));
        }
        /// <summary>
        /// Routes through Update rather than the COM member used by the three-argument Set,
        /// converting both flags first; the result is the array of name, value and two converted
        /// flags.
        /// </summary>
        public bool Set(string ad, object ae, bool af, bool ag)
        {
            return this.Update(new Object[] { ad, ae, ComBoolConverter.ToComBool(af), ComBoolConverter.ToComBool(ag) });
        }

        public bool Update(params object[] ah)
        {
            return ComBoolConverter.IsComTrue(Invoke(StringTable.GetString23385(), ah));
        }

        public bool Enable4(bool af)
        {
            return ComBoolConverter.IsComTrue(Invoke(StringTable.GetString23386(), ComBoolConverter.ToComBool(af)));
        }
        /// <summary>
        /// Releases the child wrappers before the call. The NamedConnection override skips this
        /// step.
        /// </summary>
        public virtual bool Enable2(bool af)
        {
            ReleaseChildren();
            return ComBoolConverter.IsComTrue(Invoke(StringTable.GetString23387(), ComBoolConverter.ToComBool(af)));
        }

        public DateTime Round(DateTime ai, bool af)
        {
            return (DateTime)Invoke(StringTable.GetString23304(), ai, ComBoolConverter.ToComBool(af));
        }

        /// <summary>
        /// Uses the same StringTable member as Enable2, passing the other handle's Data() and the
        /// converted flag, and wraps the result in a new ObjectHandle.
        /// </summary>
        public ITextSettings Merge(ITextSettings aj, bool af)
        {
            return (ITextSettings)new ObjectHandle(this).Attach(Invoke(StringTable.GetString23387(), ((ISessionInfo)aj).Data(), ComBoolConverter.ToComBool(af)));
        }

        public ITextSettings Parent()
        {
            return (ITextSettings)new ObjectHandle(this).Attach(Invoke(StringTable.GetString23307()));
        }

        public int Toggle(bool af)
        {
            return (int)Invoke(StringTable.GetString23388(), ComBoolConverter.ToComBool(af));
        }
        public void Reset()
        {
            Invoke(StringTable.GetString23389());
        }
        public void Clear()
        {
            Invoke(StringTable.GetString23390());
        }
        public void Append(string ak)
        {
            Invoke(StringTable.GetString23391(), ak);
        }
        public void Flush()
        {
            Invoke(StringTable.GetString23392());
        }
        public string Pad(string ak)
        {
            return (string)Invoke(StringTable.GetString23393(), ak);
        }
        public void Insert(string ak)
        {
            Invoke(StringTable.GetString23394(), ak);
        }

        public void Apply3(params object[] ParArr)
        {
            Invoke(StringTable.GetString23310(), ParArr);
        }
        public void Close()
        {
            Invoke(StringTable.GetString5777());
        }
        public void Open()
        {
            Invoke(StringTable.GetString23311());
        }
        public void Rebuild()
        {
            Invoke(StringTable.GetString19968());
        }
        public bool Lock(bool af)
        {
            return ComBoolConverter.IsComTrue(Invoke(StringTable.GetString23309(), ComBoolConverter.ToComBool(af)));
        }
        public bool IsLocked()
        {
            return ComBoolConverter.IsComTrue(Invoke(StringTable.GetString23296()));
        }
        public void Validate()
        {
            Invoke(StringTable.GetString23312());
        }
        /// <summary>
        /// NamedConnection overrides this to read the property named by the argument from its
        /// catalog wrapper.
        /// </summary>
        public virtual object Label(string an)
        {
            return Invoke(StringTable.GetString23336(), new object[] { an });
        }

        /// <summary>
        /// Stamp and Snapshot invoke the same COM member, with and without a date argument.
        /// </summary>
        public object Stamp(System.DateTime Aa)
        {
            return Invoke(StringTable.GetString23395(), Aa);
        }
        public object Snapshot()
        {
            return Invoke(StringTable.GetString23395());
        }
        /// <summary>
        /// The direct cast unboxes, so the COM member must return a boxed double; any other type
        /// throws InvalidCastException. Indent, Toggle and Round depend on the same rule for int
        /// and DateTime.
        /// </summary>
        public double Ratio()
        {
            return (double)Invoke(StringTable.GetString23342());
        }

    }
}
namespace App.Commit
{
    /// <summary>
    /// An ObjectHandle bound to one named object; Enable, Enable2 and Label are answered from the
    /// catalog wrapper that GetCatalog resolves.
    /// </summary>
    [ComVisible(true)]
    public class NamedConnection : ObjectHandle
    {
        public NamedConnection(string aa, object ab) : base(ab)
        {
            this.ObjectName = aa;
        }

        /// <summary>
        /// The flag is ignored; the result is true whenever GetCatalog returns a wrapper.
        /// </summary>
        public override bool Enable(bool aa)
        {
            return GetCatalog() != null;
        }
        public override bool Enable2(bool aa)
        {
            // Ignores its flag, does not release children, and converts the COM result with
            // Convert.ToBoolean rather than ComBoolConverter.
            return Convert.ToBoolean(GetCatalog().Invoke(StringTable.GetString24182()));
        }

        public override object Label(string aa)
        {
            return GetCatalog().GetProperty(aa);
        }

        /// <summary>
        /// The cache key is the StringTable format with ObjectName filled in, so two handles with
        /// different names get different keys. On a miss the new wrapper is named with that key,
        /// parented to this, and attached to the invoke result; a hit returns the existing wrapper
        /// unchanged.
        /// </summary>
        public virtual ComWrapperBase GetCatalog()
        {
            string ia = String.Format(StringTable.GetString24183(), ObjectName);
            ComWrapperBase a = FindChild(ia) as ComWrapperBase;
            if (a == null)
            {
                a = new ComWrapperBase(ia, this);
                a.Attach(this.Invoke(StringTable.GetString24184()));
            }
            return a;
        }
    }

    /// <summary>
    /// The public constructor creates the server from a StringTable ProgID; the protected one goes
    /// to the base constructor that creates nothing.
    /// </summary>
    [ComVisible(true)]
    public class ComApplication : ComSessionBase
    {
        protected ComApplication(object leo) : base(leo)
        {
        }

        public ComApplication() : base(StringTable.GetString24185())
        {
        }

        /// <summary>
        /// Builds one text from als, when it is non-empty, followed by an extra fragment when ah is
        /// true; for example, als null and ah true give just that fragment. The COM call gets the
        /// inner COM object, that text, and one of two strings chosen by af. Its result must unbox
        /// as bool. On false the COM object is released, a collection is forced and finalization of
        /// this wrapper is suppressed.
        /// </summary>
        public override bool CheckAndRelease(bool af, bool ah, string als)
        {
            StringBuilder b = new StringBuilder();
            if (als != null && als.Length > 0) b.Append(als);
            if (ah) b.Append(StringTable.GetString24186());

            bool a = (bool)Invoke(StringTable.GetString24187(), new object[] { this.GetComObject(), b.ToString(), af ? StringTable.LocalText81() : StringTable.GetString24188() });
            if (!a)
            {
                Marshal.ReleaseComObject(this.ComObject2);
                GC.Collect();
                GC.SuppressFinalize(this);
            }
            return a;
        }

        /// <summary>
        /// Builds a new NamedChildWrapper on every call, whereas ComConnection.Formats caches its
        /// wrapper.
        /// </summary>
        public override IFieldValues Formats()
        {
            return (IFieldValues)new NamedChildWrapper(this).Attach(this.Value(StringTable.GetString24189()));
        }

        /// <summary>
        /// The same StringTable member is invoked by the base Created and Modified, each with its
        /// own fixed name.
        /// </summary>
        public override object Value(string ad)
        {
            return Invoke(StringTable.GetString23404(), ad);
        }

        /// <summary>
        /// Routes through the wrapper's own Invoke with the name as argument; ComConnection instead
        /// calls InvokeMember on ComType2 directly.
        /// </summary>
        internal override object InvokeComMethod(string ad)
        {
            return Invoke(StringTable.GetString24190(), ad);
        }

        public override ITextSettings Range(string ad)
        {
            return (ITextSettings)new ObjectHandle(this).Attach(InvokeComMethod(ad));
        }
    }
}

namespace App.Processing
{
    /// <summary>
    /// Base for session wrappers. Several members depend on the virtual InvokeComMethod,
    /// CheckAndRelease, Range, Formats and Value, which return null or false here until a subclass
    /// overrides them.
    /// </summary>
    [ComVisible(true)]
    public class ComSessionBase : ComWrapperBase, IRangeSource, IDisposable
    {
        /// <summary>
        /// ленивая инициализация
        /// </summary>
        private ListHandle cellsList;

        /// <summary>
        /// Ignores its argument and does not call CreateComObject, leaving creation of the server
        /// object to the subclass.
        /// </summary>
        protected ComSessionBase(object lop) : base((object)null)
        {
        }

        /// <summary>
        /// Type.GetTypeFromProgID returns null for a ProgID that is not registered, so the
        /// ApplicationException is thrown before any COM object is created.
        /// </summary>
        public ComSessionBase(string connectionstring) : base((object)null)
        {
            this.ComType2 = Type.GetTypeFromProgID(connectionstring);
            if (this.ComType2 == null) throw new System.ApplicationException(StringTable.GetString23396());
            CreateComObject();
            this.Log.Info(StringTable.GetString23397());
        }

        /// <summary>
        /// ComApplication.CheckAndRelease passes this property value as the first argument of its
        /// COM call.
        /// </summary>
        protected object GetComObject()
        {
            return GetProperty(StringTable.GetString23398());
        }

        /// <summary>
        /// The ListHandle is cached, but each read re-attaches it to a fresh property value.
        /// GetObjectName instead builds a new ListHandle through InvokeComMethod with the same
        /// StringTable name.
        /// </summary>
        public IRangeCollection Cells
        {
            get
            {
                if (this.cellsList == null)
                {
                    this.cellsList = new ListHandle(this);
                }
                return (IRangeCollection)this.cellsList.Attach(GetProperty(StringTable.GetString23399()));
            }
        }

        public IFieldSet Sheet(string adp)
        {
            return (IFieldSet)new ObjectWrapper(this).Attach(Invoke(StringTable.GetString23400(), adp));
        }
        /// <summary>
        /// Visible, CheckConnectionState and Find all call CheckAndRelease. CheckConnectionState
        /// ignores its ah and always passes true, and Find passes af as false. On this base class
        /// all three return false.
        /// </summary>
        public virtual bool Visible(bool af)
        {
            return CheckAndRelease(af, true, null);
        }

        public bool CheckConnectionState(bool af, bool ah)
        {
            return CheckAndRelease(af, true, null);
        }

        public bool Find(string als)
        {
            return CheckAndRelease(false, true, als);
        }
        public virtual bool CheckAndRelease(bool af, bool ah, string als)
        {
            return false;
        }
        /// <summary>
        /// Returns null here, so Workbook, Worksheets, Sheet2, Hyperlinks, Ranges and GetObjectName
        /// attach null unless a subclass overrides this.
        /// </summary>
        internal virtual object InvokeComMethod(string ad)
        {
            return null;
        }
        public IWorksheetHost Workbook()
        {
            return (IWorksheetHost)new ComProxy(this).Attach(InvokeComMethod(StringTable.LocalText2051()));
        }
        public IWorksheetView Worksheets()
        {
            return (IWorksheetView)new SpreadsheetWrapper(this).Attach(InvokeComMethod(StringTable.GetString23401()));
        }

        public IFieldSet Sheet2(string ad)
        {
            return (IFieldSet)new ObjectWrapper(this).Attach(InvokeComMethod(ad));
        }

        public IChartSettings Hyperlinks()
        {
            return (IChartSettings)new WorkbookWrapper(this).Attach(InvokeComMethod(StringTable.GetString23331()));
        }

        public ITextSettings Ranges()
        {
            return (ITextSettings)new ObjectHandle(this).Attach(InvokeComMethod(StringTable.GetString23402()));
        }

        public virtual ITextSettings Range(string ad)
        {
            return null;
        }

        public IRangeCollection GetObjectName()
        {
            return (IRangeCollection)new ListHandle(this).Attach(InvokeComMethod(StringTable.GetString23399()));
        }

        /// <summary>
        /// The result must unbox as bool, or the cast throws.
        /// </summary>
        public bool Contains(string ip)
        {
            return (bool)Invoke(StringTable.GetString23403(), ip);
        }

        public System.DateTime Created()
        {
            return (System.DateTime)Invoke(StringTable.GetString23404(), StringTable.GetString23405());
        }

        public System.DateTime Modified()
        {
            return (System.DateTime)Invoke(StringTable.GetString23404(), StringTable.GetString23406());
        }

        /// <summary>
        /// Owner, Copy and Format invoke the same COM member with either no argument or the one
        /// given.
        /// </summary>
        public object Owner()
        {
            return Invoke(StringTable.GetString23407());
        }

        public object Copy(object source)
        {
            return Invoke(StringTable.GetString23407(), source);
        }

        public object Format(string adwdq)
        {
            return (Invoke(StringTable.GetString23407(), adwdq));
        }

        /// <summary>
        /// The base disposal runs before the log line, so the message is written after the wrapper
        /// is disposed.
        /// </summary>
        public override void Dispose()
        {
            base.Dispose();
            this.Log.Info(StringTable.GetString23408());
        }

        public virtual IFieldValues Formats()
        {
            return null;
        }

        public virtual object Value(string adp)
        {
            return null;
        }
    }
}
namespace App.Commit
{
    [ComVisible(true)]
    public class ComConnection : ComSessionBase
    {
        public const string MetadataName = "Метаданные";
        public const string DirectoriesName = "Справочники";
        public const string AttributesName = "Реквизиты";
        /// <summary>
        /// The default constructor uses one StringTable ProgID; the internal one lets
        /// DefaultComConnection supply another.
        /// </summary>
        public ComConnection() : base(StringTable.GetString24191()) { }

        internal ComConnection(string par) : base(par)
        {
        }

        /// <summary>
        /// af and ah are ignored and only als is sent. The returned object replaces ComObject2,
        /// which InvokeComMethod later targets, and success means that object is non-null. On
        /// failure a collection is forced and finalization of this wrapper is suppressed.
        /// </summary>
        public override bool CheckAndRelease(bool af, bool ah, string als)
        {
            this.ComObject2 = Invoke(StringTable.GetString24192(), new Object[] { als });
            bool chk = this.ComObject2 != null;
            if (!chk)
            {
                if (this.ComObject2 != null) Marshal.ReleaseComObject(this.ComObject2);
                GC.Collect();
                GC.SuppressFinalize(this);
            }
            return chk;
        }

        /// <summary>
        /// The same StringTable name serves as the child cache key and as the property read, so the
        /// wrapper is fetched once and reused on later calls.
        /// </summary>
        public override IFieldValues Formats()
        {
            NamedChildWrapper r = FindChild(StringTable.GetString24180()) as NamedChildWrapper;
            if (r == null)
            {
                r = new NamedChildWrapper(StringTable.GetString24180(), this);
                r.Attach(GetProperty(StringTable.GetString24180()));
            }
            return r;
        }

        /// <summary>
        /// Cached the same way as Formats; Range and GetItemOrCatalog read named entries from this
        /// collection.
        /// </summary>
        private NamedWrapper GetCatalogs()
        {
            NamedWrapper t = FindChild(StringTable.GetString24181()) as NamedWrapper;
            if (t == null)
            {
                t = new NamedWrapper(StringTable.GetString24181(), this);
                t.Attach(GetProperty(StringTable.GetString24181()));
            }
            return t;
        }

        /// <summary>
        /// Creates a new, uncached NamedConnection named ad and attached to the collection's
        /// property of that name.
        /// </summary>
        public override ITextSettings Range(string ad)
        {
            return (ITextSettings)new NamedConnection(ad, this).Attach(GetCatalogs().GetProperty(ad));
        }

        /// <summary>
        /// With af true the handle is a CatalogBridge, which tries the query path; with af false it
        /// is a plain NamedConnection from Range. Both attach the same collection property.
        /// </summary>
        public ITextSettings GetItemOrCatalog(string ad, bool af)
        {
            if (af)
            {
                return (ITextSettings)new CatalogBridge(ad, this).Attach(GetCatalogs().GetProperty(ad));
            }
            return Range(ad);
        }

        /// <summary>
        /// Late-bound call on ComObject2 with ad as the only argument. It needs ComType2 from the
        /// constructor and ComObject2 as set by CheckAndRelease.
        /// </summary>
        internal override object InvokeComMethod(string ad)
        {
            return ComType2.InvokeMember(StringTable.GetString24193(), BindingFlags.InvokeMethod, null, this.ComObject2, new object[] { ad });
        }

        /// <summary>
        /// These helpers call Type.InvokeMember on the runtime type of par, which for a COM object
        /// dispatches by member name. A null par throws from GetType, and errors from the COM
        /// member surface as exceptions that CatalogBridge.GetCatalog catches.
        /// </summary>
        public static object GetPropertyValue(object par, string index)
        {
            return InvokeComMember(par, index, BindingFlags.GetProperty, new object[0]);
        }

        public static object CallMethod(object par, string index)
        {
            return CallMethodWithArgs(par, index, new object[0]);
        }

        public static object CallMethodWithArgs(object par, string index, object[] v8)
        {
            return InvokeComMember(par, index, BindingFlags.InvokeMethod, v8);
        }
        private static object InvokeComMember(object par, string index, BindingFlags caseSensitive, object[] v8)
        {
            return par.GetType().InvokeMember(index, caseSensitive, null, par, v8);
        }

        /// <summary>
        /// v8 carries the value or values to assign; the return value is whatever InvokeMember
        /// yields for the set.
        /// </summary>
        public static object SetPropertyValue(object par, string index, object[] v8)
        {
            return par.GetType().InvokeMember(index, BindingFlags.SetProperty, null, par, v8);
        }
    }
}
namespace App.Items
{
    /// <summary>
    /// Identical to ComConnection except for the ProgID passed to the base constructor.
    /// </summary>
    [ComVisible(true)]
    public class DefaultComConnection : ComConnection
    {
        public DefaultComConnection() : base(StringTable.GetString24384()){}
    }
}
namespace App.Processing
{
    /// <summary>
    /// Read-only wrapper. Kind and Location read the same StringTable properties as
    /// ObjectHandle.Tag and Text, and IsEmpty3 invokes the same member as ObjectHandle.IsBold.
    /// </summary>
    internal class MetadataObject : ComWrapperBase, IContentInfo
    {
        public MetadataObject(object par) :base(par)
        {
        }

        public string Kind
        {
            get { return (string)GetProperty(StringTable.GetString9374()); }
        }

        public string Location
        {
            get { return (string)this.GetProperty(StringTable.GetString23279()); }
        }

        public bool IsEmpty3()
        {
            return ComBoolConverter.IsComTrue(Invoke(StringTable.GetString23293()));
        }
    }
}
namespace App.Processing
{
    /// <summary>
    /// Element type returned by ListHandle.Range; each accessor is one COM call, and Level must
    /// unbox as int.
    /// </summary>
    internal class RecordSet : ComWrapperBase, ICellStyle
    {
        public RecordSet(object par) :base(par)
        {
        }

        public bool IsBold()
        {
            return ComBoolConverter.IsComTrue(Invoke(StringTable.GetString23342()));
        }

        public int Level()
        {
            return (int)Invoke(StringTable.GetString7800());
        }

        public string Label()
        {
            return (string)Invoke(StringTable.GetString23409());
        }

        public string Code()
        {
            return (string)Invoke(StringTable.GetString23341());
        }
    }
}
namespace App.Processing
{
    /// <summary>
    /// Range(int) and Range(string) invoke different COM members, and each call wraps its result in
    /// a new RecordSet parented to this list.
    /// </summary>
    [ComVisible(true)]
    public class ListHandle : ComWrapperBase, IRangeCollection
    {
        public ListHandle(object par) :base(par)
        {
        }

        public int Count()
        {
            return (int)Invoke(StringTable.GetString7557());
        }

        public ICellStyle Range(int index)
        {
            return (ICellStyle)(new RecordSet(this).Attach(Invoke(StringTable.GetString23340(), index)));
        }
        public ICellStyle Range(string adp)
        {
            return (ICellStyle)(new RecordSet(this).Attach(Invoke(StringTable.GetString23410(), adp)));
        }
    }
}
namespace App.Processing
{
    /// <summary>
    /// Shared accessors for object wrappers; all are virtual, so subclasses may redirect them.
    /// </summary>
    [ComVisible(true)]
    public abstract class ObjectBase : ComWrapperBase
    {
        protected ObjectBase(object par) : base(par)
        {
        }

        public virtual string Address()
        {
            return (string)this.GetProperty(StringTable.GetString23341());
        }

        public virtual string Target()
        {
            return (string)this.GetProperty(StringTable.GetString9374());
        }
        public virtual string Display()
        {
            return (string)this.Invoke(StringTable.GetString23411());
        }
    }
}
namespace App.Commit
{
    [ComVisible(true)]
    public class TypedObject : ObjectBase, IColumnInfo
    {
        public TypedObject(object par) :base(par)
        {
        }

        /// <summary>
        /// Width and both Format overloads invoke the same COM member, with no argument or with
        /// one. Width's result must unbox as double.
        /// </summary>
        public string Letter()
        {
            return (string)Invoke(StringTable.GetString24194());
        }

        public double Width()
        {
            return (double)Invoke(StringTable.LocalText2133());
        }
        public object Format(string adp)
        {
            return Invoke(StringTable.LocalText2133(), adp);
        }

        public object Format(int index)
        {
            return (Invoke(StringTable.LocalText2133(), index));
        }
    }
}
namespace App.Commit
{
    [ComVisible(true)]
    public class ExtendedObject : ObjectBase, ILinkInfo
    {
        /// <summary>
        /// Adds no members; it exposes the inherited ObjectBase accessors through ILinkInfo.
        /// </summary>
        public ExtendedObject(object par) :base(par)
        {
        }
    }
}

namespace App.Csv
{
    [ComVisible(true)]
    public abstract class ComClientBase : ReportWorker
    {
        private const string AlreadyOpenMessage = "1C уже открыто.";
        private const string InitFailedMessage = "Не удалось инициализировать объект 1С.Предприятие";
        private const string AlreadyClosedMessage = "1C уже закрыто.";
        /// <summary>
        /// One logger for the type, shared by all log calls in this class.
        /// </summary>
        private ILog log = LogManager.GetLogger(typeof(ComClientBase));
        /// <summary>
        /// Null until GetProcessedCount succeeds; set back to null by Release or by a failed
        /// connection check.
        /// </summary>
        private ComApplication application;
        private string objectName = string.Empty;
        /// <summary>
        /// Guards call order: GetProcessedCount requires it false and Close requires it true.
        /// </summary>
        private bool isOpen;

        protected ComClientBase()
        {
            // Only creates the worker thread over Run; nothing here starts it.
            WorkThread = new Thread(new ThreadStart(Run));
        }

        /// <summary>
        /// Steps run in order: reject an already open session, create the application, then check
        /// the connection. isOpen is set only after all three pass.
        /// </summary>
        protected virtual void GetProcessedCount()
        {
            if (isOpen)
            {
                log.Info(StringTable.GetString20285());
                throw new ProcessingException(StringTable.GetString7559());
            }
            try
            {
                // A ProgID that cannot be resolved makes the ComSessionBase constructor throw;
                // that is logged here and rethrown as ProcessingException without the original as
                // inner exception.
                application = new ComApplication();
            }
            catch (System.Exception ex)
            {
                log.Error(ex.Message, ex);
                throw new ProcessingException(StringTable.GetString7560());
            }
            log.Debug(StringTable.GetString20284());
            // Traced: CheckConnectionState(false, false) reaches
            // ComApplication.CheckAndRelease(false, true, null), because the base forces ah to
            // true. On failure the session is disposed and nulled, so a later attempt starts over,
            // and isOpen stays false.
            if (!application.CheckConnectionState(false, false))
            {
                log.Info(StringTable.GetString20286());
                application.Dispose();
                application = null;
                throw new ProcessingException(StringTable.GetString7560());
            }
            log.Debug(StringTable.GetString20287());
            isOpen = true;
        }

        /// <summary>
        /// Throws when no session is open. When application is already null it returns early, and
        /// isOpen keeps its value.
        /// </summary>
        protected virtual void Close()
        {
            if (!isOpen)
                throw new System.ApplicationException(StringTable.GetString7561());
            if (application == null)return;
            // Release runs on a new thread, and Join blocks the caller until it finishes, so
            // Dispose happens off the calling thread. isOpen is cleared only after Join returns.
            System.Threading.Thread a = new System.Threading.Thread(new System.Threading.ThreadStart(Release));
            a.Start();
            a.Join();
            this.isOpen = false;
        }

        /// <summary>
        /// Assumes application is non-null; Close checks that before starting this on its own
        /// thread.
        /// </summary>
        protected void Release()
        {
            this.application.Dispose();
            this.application = null;
        }

        /// <summary>
        /// Exposes the open session as IRangeSource; it is null before opening and after release.
        /// </summary>
        protected IRangeSource Session
        {
            get { return this.application; }
        }

        /// <summary>
        /// IsEnterprise and IsServer each test for one fixed priority level, so both are false for
        /// any other level.
        /// </summary>
        protected bool IsEnterprise
        {
            get { return Progress.GetPriority() == Priority.Level4; }
        }

        protected bool IsServer
        {
            get { return Progress.GetPriority() == Priority.Level1; }
        }

        protected bool IsOpen
        {
            get { return this.isOpen; }
        }

        /// <summary>
        /// Body of WorkThread, supplied by each subclass.
        /// </summary>
        protected abstract void Run();

        public string ReadLastSequence
        {
            // Returns objectName, which starts as an empty string.
            get { return objectName; }
        }
    }
}
namespace Contracts
{
    /// <summary>
    /// Provides the standard four constructors, including the serialization constructor used when
    /// an exception is rebuilt from SerializationInfo.
    /// </summary>
    [ComVisible(true)]
    public class ConnectionException : ApplicationException
    {
        public ConnectionException() { }
        public ConnectionException(string i) : base(i) { }
        public ConnectionException(string i, Exception j) : base(i, j) { }
        public ConnectionException(SerializationInfo i, StreamingContext j) : base(i, j) { }
    }

    /// <summary>
    /// Has the message and inner-exception constructors but no serialization constructor.
    /// </summary>
    [ComVisible(true)]
    public class ComInvocationException : ApplicationException
    {
        public ComInvocationException() { }
        public ComInvocationException(string message) : base(message) { }
        public ComInvocationException(string message, Exception exception) : base(message, exception) { }
    }
}
