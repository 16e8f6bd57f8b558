/*
 * Builds a registry of column parsers once and caches it. GetRegistry creates one instance of each
 * type from GetModuleTypes, stores them as the registry's modules and then lets subclasses add to
 * the registry in Register. Registry2 indexes the modules and every group's rules by encoding char
 * on first lookup, throwing on a repeated char, and finds a parser by its Text. RuleGroup is a
 * plain name plus its array of rules.
 */
using System;
using System.Collections.Generic;
using App.Import2;
using App.Resources;

namespace PersonalPropertyReports;

public abstract class ModuleProvider
{
    private Registry2 registry;

    protected abstract Type[] GetModuleTypes();

    public abstract ITextDocument FindColumn(char key);

    public Registry2 GetRegistry()
    {
        if (registry == null)
        {
            registry = new Registry2();
            registry.Modules = CreateModules();
            // Register runs after Modules is set, so an override can read the modules while adding
            // groups.
            Register(registry);
        }

        return registry;
    }

    protected ITextDocument[] CreateModules()
    {
        List<ITextDocument> list = new List<ITextDocument>();
        // Each type needs a public parameterless constructor and must implement ITextDocument, or
        // Activator or the cast throws.
        foreach (Type type in GetModuleTypes()) list.Add((ITextDocument)Activator.CreateInstance(type));
        return list.ToArray();
    }

    protected virtual void Register(Registry2 target)
    {
    }
}

public class Registry2
{
    private Dictionary<char, ITextDocument> lookup;
    public ITextDocument[] Modules = new ITextDocument[0];
    public RuleGroup[] Groups = new RuleGroup[0];

    public Dictionary<char, ITextDocument> GetLookup()
    {
        // Built on the first call only; changes to Modules or Groups made afterwards are not
        // reflected in the lookup.
        if (lookup == null)
        {
            lookup = new Dictionary<char, ITextDocument>();
            AddAll(lookup, Modules);
            if (Groups != null)
                foreach (RuleGroup group in Groups)
                    AddAll(lookup, group.GetRules());
        }

        return lookup;
    }

    private void AddAll(Dictionary<char, ITextDocument> target, ITextDocument[] documents)
    {
        if (documents != null)
            foreach (ITextDocument d in documents)
            {
                // For example, a module and a rule both keyed 'G' make the lookup build throw with
                // the string-table duplicate message.
                if (target.ContainsKey(d.Encoding())) throw new Exception(StringTable.DuplicateKeyMessage());
                target.Add(d.Encoding(), d);
            }
    }

    public ITextDocument Find(string name)
    {
        ITextDocument d = Find(name, System.Linq.Enumerable.ToArray(GetLookup().Values));
        if (d != null) return d;
        return null;
    }

    public ITextDocument Find(string name, ITextDocument[] documents)
    {
        // Returns the first parser whose Text equals name by ordinal comparison, or null when none
        // matches; the search order follows the dictionary's enumeration.
        return System.Linq.Enumerable.FirstOrDefault(documents, d => d.Text() == name);
    }
}

public class RuleGroup
{
    private string name;
    private ITextDocument[] rules;

    public RuleGroup(string name, ITextDocument[] rules)
    {
        SetName(name);
        SetRules(rules);
    }

    public string GetName()
    {
        return name;
    }

    public void SetName(string value)
    {
        name = value;
    }

    public ITextDocument[] GetRules()
    {
        return rules;
    }

    public void SetRules(ITextDocument[] value)
    {
        rules = value;
    }
}
